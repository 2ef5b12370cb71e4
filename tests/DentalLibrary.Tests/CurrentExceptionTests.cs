using System.Collections;
using DentalLibrary.current;
using DentalLibrary.order;
using Xunit;

// A failing call shows its error in a message box (closed here) and returns its empty result.
public class CurrentExceptionTests : HomeTables
{
    public CurrentExceptionTests() : base("errors") { }

    [Fact]
    public void FailuresReachTheUserAsMessages()
    {
        Assert.Equal(0, new OrderDB(Conn).getOrderCount(" AND e.nosuch = 1"));
        TestDatabase.Execute(Db, "drop table mechanic");
        Assert.False(new RightButtonMenu(Conn).setOrderFinishedOrNot("1", true));
        Assert.Equal(2, Boxes.Messages.Count);
        Assert.StartsWith("查询错误！", Boxes.Messages[0]);
        Assert.Contains("nosuch", Boxes.Messages[0]);
        Assert.StartsWith("更新失败！", Boxes.Messages[1]);
        Assert.Contains("mechanic", Boxes.Messages[1]);
    }
}
