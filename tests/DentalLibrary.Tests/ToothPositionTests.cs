using DentalLibrary.print;
using Xunit;

public class ToothPositionTests
{
    readonly ToothPosition tp = new ToothPosition();

    [Fact]
    public void TeethLandInTheirQuadrantsAndJawCodesAddLabels()
    {
        // Plain chart, 120x30 at zoom 1: cross at x 60 / y 15, jaw labels from x 120.
        var b = tp.getToothPositionBmp("11/21/31/41");
        Assert.True(Pixels.Any(b, 0, 58, 0, 13, Pixels.Dark));    // 11 upper right of the patient
        Assert.True(Pixels.Any(b, 62, 119, 0, 13, Pixels.Dark));  // 21
        Assert.True(Pixels.Any(b, 62, 119, 17, 29, Pixels.Dark)); // 31
        Assert.True(Pixels.Any(b, 0, 58, 17, 29, Pixels.Dark));   // 41
        Assert.False(Pixels.Any(b, 120, 179, 0, 29, Pixels.Ink));
        Assert.False(Pixels.Any(b, Pixels.Red));

        b = tp.getToothPositionBmp("11/5x/6x");
        Assert.True(Pixels.Any(b, 120, 179, 0, 14, Pixels.Dark));  // 上颌
        Assert.True(Pixels.Any(b, 120, 179, 16, 29, Pixels.Dark)); // 下颌
    }

    [Fact]
    public void LostTeethAreRedOnlyWhereLost()
    {
        // Lost/bridge layouts are 150 wide with the cross at x 75; 21 sits upper right of it.
        foreach (var b in new[] { tp.getToothPositionBmp("11/21", "21"), tp.getToothPositionBmp("11/21", "21", "") })
        {
            Assert.True(Pixels.Any(b, 76, 120, 0, 14, Pixels.Red));
            Assert.False(Pixels.Any(b, 0, 74, 0, 29, Pixels.Red));
            Assert.False(Pixels.Any(b, 76, 179, 16, 29, Pixels.Red));
        }
        Assert.False(Pixels.Any(tp.getToothPositionBmp("11/21", ""), Pixels.Red));
        Assert.False(Pixels.Any(tp.getToothPositionBmp("11/21", "", ""), Pixels.Red));

        // An order naming only the lower jaw still shows its lost teeth (31, lower right).
        var jaw = tp.getToothPositionBmp("6x", "31");
        Assert.True(Pixels.Any(jaw, 76, 120, 16, 29, Pixels.Red));
        // So does an order with no teeth listed at all.
        Assert.True(Pixels.Any(tp.getToothPositionBmp("", "31"), 76, 120, 16, 29, Pixels.Red));
    }

    [Fact]
    public void BridgeMarkRunsOverEveryBridgedToothUpToTheLast()
    {
        // Upper-right teeth close up from the cross: tooth n takes x 73-8n .. 81-8n, and the
        // bridge line runs above them at y 1. Tooth 14, the last one listed, is at x 41..49.
        var plain = tp.getToothPositionBmp("11/12/13/14", "", "");
        var bridged = tp.getToothPositionBmp("11/12/13/14", "", "1114");
        Assert.False(Pixels.Any(plain, 0, 149, 0, 1, Pixels.Ink));
        Assert.True(Pixels.Any(bridged, 42, 48, 3, 13, Pixels.Dark)); // digit 4 drawn
        Assert.True(Pixels.Any(bridged, 42, 48, 0, 1, Pixels.Ink));   // bridge reaches it
        Assert.True(Pixels.Any(bridged, 66, 72, 0, 1, Pixels.Ink));   // and starts at 11
    }
}
