/*
 * Checks CurrentDB's lookups for the search fields against the HomeTables seed: three orders,
 * their hospitals and staff. Each lookup returns distinct values with empty ones left out, sorted
 * in pinyin order. The order-number lookup returns an id, or an empty string when nothing matches.
 * No lookup may open a message box.
 */
using System.Data;
using DentalLibrary.current;
using Xunit;

// CurrentDB's lookups for the search fields: distinct non-empty values in pinyin order.
public class CurrentDBTests : HomeTables
{
    /// <summary>
    /// The base class creates and seeds its own database named currentdb and supplies Conn for it.
    /// </summary>
    public CurrentDBTests() : base("currentdb") { }

    [Fact]
    public void LookupsListDistinctValues()
    {
        var current = new CurrentDB(Conn);
        // 北区 (bei) sorts before 南区 (nan).
        Assert.Equal(new object[] { "北区", "南区" }, current.getAreas().ToArray());
        Assert.Equal(new object[] { "仁爱医院" }, current.getHospitals("北区").ToArray());
        Assert.Equal(new object[] { "王医生", "赵医生" }, current.getDoctors("北区", "仁爱医院").ToArray());
        Assert.Equal(new object[] { "瓷粉部" }, current.getDepts().ToArray());
        Assert.Equal(new object[] { "李四", "孙七" }, current.getSalesmans().ToArray());
        // Box numbers sort as text, so "12" comes before "9". Order 3's empty box number is left
        // out.
        Assert.Equal(new object[] { "12", "9" }, current.getBoxNos().ToArray());
        // 空医院 has an empty CusKind and gives no entry.
        Assert.Equal(new object[] { "医院", "诊所" }, current.getCustomerType().ToArray());
        // A002 is the second order inserted, so its id is 2.
        Assert.Equal("2", current.getMaxOrderIDByOrderNO("A002"));
        Assert.Equal("", current.getMaxOrderIDByOrderNO("B999"));
        DataTable company = current.getCompanyInfo("SELECT Value1 FROM systemset WHERE Kind = 'CompanyName'");
        Assert.Equal("明华义齿", company.Rows[0][0]);
        Assert.Empty(Boxes.Messages);
    }
}
