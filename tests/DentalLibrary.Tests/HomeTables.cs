using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DentalLibrary;

// Base of the order, procedure, lookup and menu tests: a fresh Drarolio.sql database per test
// with three orders on the home tables, a ConnectionInit to it, and a closer for the message
// boxes CurrentException shows (so a failing call reports its text instead of hanging).
public abstract class HomeTables : IDisposable
{
    // Orders 1 and 2 are in 北区 at 仁爱医院, order 3 in 南区 at 康复医院. Order 1 has an open
    // step in 瓷粉部, where 小王 (and 小李) did 上瓷 on its 烤瓷牙; 修形 is still to do.
    const string Seed = @"
insert into hospital (Name, CusKind) values ('仁爱医院', '诊所'), ('康复医院', '医院'), ('空医院', '')
insert into mechanic (FactureNo, customnum, area, HName, DName, PName, sendman, boxno, Remark, prokind, mquality,
  AcceptDate, DeliverDate, finished, NeedSend, TryState, ReDoKind, IsFree, ispersonal, sub, priced) values
 ('A001', 'C1', '北区', '仁爱医院', '王医生', '张三', '李四', '12', '加急', '正常', '试戴', '2024-03-01', '2024-03-05', 0, 0, 1, NULL, 0, 0, 320, 300),
 ('A002', 'C2', '北区', '仁爱医院', '赵医生', '李五', '李四', '9', '', '返工', '', '2024-03-02', '2024-03-06', 5, 2, 0, 0, 1, 1, 150, 140),
 ('A003', 'C3', '南区', '康复医院', '钱医生', '王六', '孙七', '', '', '正常', '', '2024-03-03', '2024-03-07', 4, 0, 3, 1, 0, 0, 90, 90)
insert into mdetail (MID, ToothKind, TPosition, color, price) values
 (1, '烤瓷牙', '11', 'A2', 100), (1, '烤瓷牙', '12', 'A2', 100), (1, '全冠', '36', 'A3', 120),
 (2, '全冠', '46', 'B1', 150), (3, '烤瓷牙', '21', 'A1', 90)
insert into BridgeAndLost (mid, kind, proname, start) values (1, 1, '全冠', 35), (1, 1, '全冠', 37), (1, 0, '烤瓷牙', 1)
insert into countryp (pname, cname, fname) values ('全冠', 'en', 'Full crown')
insert into mfinance (mid, fdate) values (2, '2024-04-01')
insert into BInMaterial (MID, proname, mname, MCount) values (1, '全冠', '金合金', 2.5)
insert into mprocedure (mid, isfinished, dname, Dprocedure, Accepter) values (1, 0, '瓷粉部', '瓷粉部', '老张'), (2, 1, '瓷粉部', '瓷粉部', '老张')
insert into mddetail (mdid, mid, mpid, dept, EName, proname, eprocedure) values
 (1, 1, 1, '瓷粉部', '小王', '烤瓷牙', '上瓷'), (1, 1, 1, '瓷粉部', '小李', '烤瓷牙', '上瓷')
insert into dept (name) values ('瓷粉部')
insert into dproduct (pname, did) values ('烤瓷牙', 1)
insert into depttoothproduce (dept, deptprocedure, product) values ('瓷粉部', '上瓷', '烤瓷牙'), ('瓷粉部', '修形', '烤瓷牙')
insert into employ (name, othername) values ('007', '小王')
insert into employproduce (produce, eid) values ('上瓷', 1)
insert into systemset (Kind, Value1) values ('CompanyName', '明华义齿')";

    protected readonly string Db;
    protected readonly ConnectionInit Conn;
    protected readonly DialogCloser Boxes = new DialogCloser();

    protected HomeTables(string name)
    {
        Db = TestDatabase.Create(name);
        TestDatabase.Execute(Db, Seed);
        Conn = new ConnectionInit(TestDatabase.Server, Db, TestDatabase.User, TestDatabase.Password, "SqlServer");
    }

    public void Dispose()
    {
        Boxes.Dispose();
    }

    protected object Scalar(string sql)
    {
        using (SqlConnection con = new SqlConnection(TestDatabase.ConnectionString(Db)))
        {
            con.Open();
            return new SqlCommand(sql, con).ExecuteScalar();
        }
    }

    /// <summary>A '/' list with its parts sorted, for lists whose order the query leaves open.</summary>
    protected static string Sorted(string list)
    {
        return string.Join("/", list.Split('/').OrderBy(s => s, StringComparer.Ordinal));
    }
}

/// <summary>Closes every modal form as it opens and keeps its text (a message box's message).</summary>
public sealed class DialogCloser : IDisposable
{
    public readonly List<string> Messages = new List<string>();
    readonly Timer ticker = new Timer { Interval = 50 };

    public DialogCloser()
    {
        ticker.Tick += delegate
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                if (f.Modal)
                {
                    FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    Messages.Add(text == null ? f.Name : (string)text.GetValue(f));
                    f.Close();
                }
        };
        ticker.Start();
    }

    public void Dispose()
    {
        ticker.Dispose();
    }
}
