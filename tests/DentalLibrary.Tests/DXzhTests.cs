/*
 * Checks that DXzh.NumGetStr writes amounts as capital-numeral money text, covering inner zeros,
 * jiao and fen fractions, and a missing amount.
 */
using System;
using DentalLibrary;
using Xunit;

public class DXzhTests
{
    [Theory]
    [InlineData("100", "壹佰元整")]
    [InlineData("1234.56", "壹仟贰佰叁拾肆元伍角陆分")]
    [InlineData("0.5", "伍角")]
    [InlineData("1001.05", "壹仟零壹元零伍分")]
    [InlineData("100010", "壹拾万零壹拾元整")]
    [InlineData("20000000.3", "贰仟万元叁角")]
    public void AmountInCapitals(string allCount, string expected)
    {
        // GetFormwork prints 大写金额 as DXzh.NumGetStr(Convert.ToDouble(POrder.AllCount)).
        Assert.Equal(expected, DXzh.NumGetStr(Convert.ToDouble(allCount)));
    }

    [Fact]
    public void NoAmountIsZeroYuan()
    {
        string allCount = null;
        Assert.Equal("零元整", DXzh.NumGetStr(Convert.ToDouble(allCount)));
    }
}
