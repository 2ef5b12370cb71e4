/*
 * Exercises ClassSQL's query helpers on a freshly created test database, which a ClassSQL built
 * without arguments reaches. The first test covers single values, joined lists, data sets, readers
 * and combo-box filling, and it cross-checks a count through SqlHelper with a parameter. The
 * second test checks that the static shared connection MY_con is closed after each helper returns.
 */
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using DentalLibrary;
using SQLServer;
using Xunit;

// ClassSQL's helpers against the SQL Server stand-in, connected through regedit.xml.
public class ClassSQLTests
{
    [Fact]
    public void HelpersReadAndWriteThroughRegedit()
    {
        string db = TestDatabase.Create("classsql");
        ClassSQL sql = new ClassSQL();
        sql.getsqlcom("insert into tb_paper (zzname, zsizew, zsizeh) values ('A4>297*210', 210, 297)");
        sql.getsqlcom("insert into mdetail (MID, ToothKind, TPosition) values (7, '烤瓷牙', '12')");
        sql.getsqlcom("insert into mdetail (MID, ToothKind, TPosition) values (7, '烤瓷牙', '11')");
        sql.getsqlcom("insert into mdetail (MID, ToothKind, TPosition) values (7, '全冠', '34')");
        sql.getsqlcom("insert into BridgeAndLost (mid, kind, proname, start) values (7, 1, '全冠', 35)");

        Assert.Equal("A4>297*210", sql.GetFirst("select zzname from tb_paper where zsizew=210"));
        // A query that finds no row gives an empty string, not null.
        Assert.Equal("", sql.GetFirst("select zzname from tb_paper where zsizew=1"));
        // With the second argument 1, the first column of every row is joined with commas in query
        // order. The next line shows that no rows give "0".
        Assert.Equal("11,12,34", sql.GetFirst("select TPosition from mdetail order by TPosition", 1));
        Assert.Equal("0", sql.GetFirst("select TPosition from mdetail where MID=8", 1));
        // Two rows: the paper row that a new database already holds plus the one inserted above.
        Assert.Equal(2, sql.getDataSet("select * from tb_paper", "tb_paper").Tables["tb_paper"].Rows.Count);
        Assert.Equal(3, sql.getDt("select * from mdetail").Rows.Count);
        // A new database has no templates, so the reader is empty; disposing it releases its
        // connection.
        using (SqlDataReader reader = sql.gettable("select mbid from tb_mb"))
            Assert.False(reader.HasRows);
        // Positions of the chosen products with their lost teeth, by product (pinyin order) then
        // position: the lost tooth 35 (an int) and the text 34 sort as numbers.
        Assert.Equal("11,12,34,35", sql.GetSumPos(7, "'全冠','烤瓷牙'"));

        ComboBox papers = new ComboBox();
        sql.cmbAdd(papers, "tb_paper", 2);
        // The paper row that comes with the database is listed before the inserted one.
        Assert.Equal(new object[] { "订单卡>100*150", "A4>297*210" }, new object[] { papers.Items[0], papers.Items[1] });

        // MID is passed as the string "7" against an int column, and the count is still 3.
        using (SqlDataReader reader = SqlHelper.ExecuteReader(TestDatabase.ConnectionString(db), CommandType.Text,
            "select count(*) from mdetail where MID = @mid", new SqlParameter("@mid", "7")))
        {
            Assert.True(reader.Read());
            Assert.Equal(3, reader.GetInt32(0));
        }
    }

    // Each helper closes the connection it opened; GetSumPos with no products finds no positions.
    [Fact]
    public void HelpersCloseTheirConnection()
    {
        TestDatabase.Create("classsql_close");
        ClassSQL sql = new ClassSQL();
        Assert.Equal(1, sql.getDt("select * from tb_paper").Rows.Count);
        // MY_con is shared and static, so the state checked after each call shows whether that
        // helper closed it.
        Assert.Equal(ConnectionState.Closed, ClassSQL.MY_con.State);
        Assert.Equal("0", sql.GetFirst("select zsizew from tb_paper where zsizew=1", 1));
        Assert.Equal(ConnectionState.Closed, ClassSQL.MY_con.State);
        Assert.Equal("", sql.GetSumPos(7, "'全冠'"));
        Assert.Equal(ConnectionState.Closed, ClassSQL.MY_con.State);
        // A product list of only a space gives an empty result.
        Assert.Equal("", sql.GetSumPos(7, " "));
        sql.cmbAdd(new ComboBox(), "tb_paper", 2);
        Assert.Equal(ConnectionState.Closed, ClassSQL.MY_con.State);
    }
}
