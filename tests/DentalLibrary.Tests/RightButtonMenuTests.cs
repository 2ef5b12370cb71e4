/*
 * Tests RightButtonMenu's order actions against the shared home tables. It checks which menu items
 * are offered for an order, setting and clearing finished, cancelled and personal, moving the
 * finance date by a month, lookups by id, and deleting orders with their detail rows. Results are
 * read back with direct SQL through Scalar and the Order helper.
 */
using System;
using System.Collections;
using DentalLibrary.current;
using Xunit;

// RightButtonMenu's order actions and the menu mask they are offered by.
public class RightButtonMenuTests : HomeTables
{
    public RightButtonMenuTests() : base("menu") { }

    /// <summary>
    /// Returns finished/isCancel followed by d or - for a finish date and c or - for a cancel time,
    /// e.g. "4/1/-c".
    /// </summary>
    string Order(int id)
    {
        return Convert.ToString(Scalar("select cast(finished as varchar) + '/' + cast(isCancel as varchar) + '/' + " +
            "case when finishdate is null then '-' else 'd' end + case when canceltime is null then '-' else 'c' end from mechanic where id = " + id));
    }

    // Mask: personal, company, next month, last month, finish, unfinish, cancel, uncancel, delete.
    [Fact]
    public void FinishedAndCancelBranchesAndTheMenuMask()
    {
        var menu = new RightButtonMenu(Conn);
        // Read against the mask: order 1 offers finish but not unfinish, and order 2 offers
        // unfinish but not finish.
        Assert.Equal("011110101", menu.menuItemVisableState("1"));
        Assert.Equal("101101101", menu.menuItemVisableState("2"));

        // Set finished: 1 below 4, 5 from 4 on, with today's finish date; unset: 0 and 4, no date.
        Assert.True(menu.setOrderFinishedOrNot("1", true));
        Assert.True(menu.setOrderFinishedOrNot("3", true));
        Assert.True(menu.setOrderFinishedOrNot("2", false));
        Assert.Equal(new[] { "1/0/d-", "4/0/--", "5/0/d-" }, new[] { Order(1), Order(2), Order(3) });
        // Once finished, order 1's finish and unfinish flags swap: 011110101 becomes 011101101.
        Assert.Equal("011101101", menu.menuItemVisableState("1"));
        Assert.True(menu.setOrderFinishedOrNot("1", false));
        Assert.Equal("0/0/--", Order(1));

        Assert.True(menu.setOrderCancelOrNot("2", true));
        Assert.Equal("4/1/-c", Order(2));
        // The cancelled order 2 now offers uncancel instead of cancel. It also offers finish,
        // since its code 4 counts as not finished.
        Assert.Equal("101110011", menu.menuItemVisableState("2"));
        Assert.True(menu.setOrderCancelOrNot("2", false));
        Assert.Equal("4/0/--", Order(2));
        Assert.Empty(Boxes.Messages);
    }

    [Fact]
    public void PersonalFlagFinanceMonthAndLookupsById()
    {
        var menu = new RightButtonMenu(Conn);
        // Ids may be ints or strings. Passing false leaves three rows with ispersonal 1, and
        // passing true sets order 2 to 0.
        Assert.True(menu.setOrderIsPersonalOrNot(new ArrayList { 1, 3 }, false));
        Assert.Equal(3, Scalar("select count(*) from mechanic where ispersonal = 1"));
        Assert.True(menu.setOrderIsPersonalOrNot(new ArrayList { "2" }, true));
        Assert.Equal(0, Scalar("select ispersonal from mechanic where id = 2"));

        // A month on from the finance date, or from today where there is none; any negative state goes back one.
        TestDatabase.Execute(Db, "update mechanic set countdate = '2024-03-15' where id = 1");
        // Order 1 goes from 2024-03-15 to 2024-04-15; order 3 has no countdate and gets today plus
        // one month.
        Assert.True(menu.setFinanceOnLastOrNextMonth(new ArrayList { 1, 3 }, 1));
        Assert.Equal(new DateTime(2024, 4, 15), Scalar("select countdate from mechanic where id = 1"));
        Assert.Equal(DateTime.Today.AddMonths(1), ((DateTime)Scalar("select countdate from mechanic where id = 3")).Date);
        // -3 moves back by one month only, not three.
        Assert.True(menu.setFinanceOnLastOrNextMonth(new ArrayList { 1 }, -3));
        Assert.Equal(new DateTime(2024, 3, 15), Scalar("select countdate from mechanic where id = 1"));

        Assert.Equal("A002", menu.getOrderNoById("2"));
        Assert.Equal("康复医院", menu.getHospitalNameByOrderId("3"));
        Assert.Empty(Boxes.Messages);
    }

    [Fact]
    public void FinanceMonthWorksAgainAfterAFailedCall()
    {
        var menu = new RightButtonMenu(Conn);
        TestDatabase.Execute(Db, "update mechanic set countdate = '2024-03-15' where id = 1");
        // An empty id list returns false and records one message; the next call must still
        // succeed.
        Assert.False(menu.setFinanceOnLastOrNextMonth(new ArrayList(), 1));
        Assert.True(menu.setFinanceOnLastOrNextMonth(new ArrayList { 1 }, 1));
        Assert.Equal(new DateTime(2024, 4, 15), Scalar("select countdate from mechanic where id = 1"));
        Assert.Single(Boxes.Messages);
    }

    [Fact]
    public void DeleteRemovesOrdersWithTheirDetails()
    {
        // Every item is quoted, numbers included, and embedded single quotes are doubled: o'k
        // becomes 'o''k'.
        Assert.Equal("'1', 'o''k'", RightButtonMenu.arrToSqlString(new ArrayList { 1, "o'k" }));
        Assert.True(new RightButtonMenu(Conn).deleteOrderInfo(new ArrayList { "1", "3" }));
        // Deleting orders 1 and 3 leaves one order, one mdetail row (order 2's) and no mddetail
        // rows.
        Assert.Equal("1/1/0", Scalar("select cast((select count(*) from mechanic) as varchar) + '/' + " +
            "cast((select count(*) from mdetail) as varchar) + '/' + cast((select count(*) from mddetail) as varchar)"));
        Assert.Equal(2, Scalar("select mid from mdetail"));
        Assert.Empty(Boxes.Messages);
    }
}
