using DentalLibrary.print;
using Xunit;

public class OrderPrintTests
{
    [Theory]
    [InlineData(1, 2, true, true)]
    [InlineData(5, 0, true, false)]
    [InlineData(4, 2, false, true)]
    [InlineData(0, 1, false, false)]
    public void FinishedShowsBlue交AndSentShowsRed发(int finish, int send, bool finished, bool sent)
    {
        // 交 in a blue circle at x 5..25, 发 in an orange-red one at x 35..55, glyph in black.
        var b = new OrderPrint().getOrderStateBmp(finish, send);
        Assert.Equal(finished, Pixels.Any(b, 5, 25, 5, 25, Pixels.Blue));
        Assert.Equal(finished, Pixels.Any(b, 5, 25, 5, 25, Pixels.Dark));
        Assert.Equal(sent, Pixels.Any(b, 35, 55, 5, 25, Pixels.Red));
        Assert.Equal(sent, Pixels.Any(b, 35, 55, 5, 25, Pixels.Dark));
        Assert.False(Pixels.Any(b, 35, 59, 0, 29, Pixels.Blue));
        Assert.False(Pixels.Any(b, 0, 29, 0, 29, Pixels.Red));
    }
}
