using System.Collections;
using System.Linq;
using DentalLibrary.process;
using Xunit;

// ProcedureDB's step tracking for 小王 in 瓷粉部 on the home tables (no table prefix).
public class ProcedureDBTests : HomeTables
{
    public ProcedureDBTests() : base("procedure") { }

    [Fact]
    public void StepsOfEachOrderForOneEmployeeInOneDepartment()
    {
        ArrayList list = new ProcedureDB(Conn).selectOrdersProcedureInfoList("小王", "瓷粉部", "1, 2, 3", "", "");
        var opds = list.Cast<OrderProcedureDetail>().ToList();
        // Order 2 has no 瓷粉部 product; order 3 has no open step in the department.
        Assert.Equal(new[] { "1:1:0:老张", "3:0:-1:" },
            opds.Select(o => o.getOrderID() + ":" + o.getProcedureID() + ":" + o.getIsFinished() + ":" + o.getAccepterName()));

        var done = (ProductProcedureDetail)opds[0].getProductProcedureDetailArr().Cast<ProductProcedureDetail>().Single();
        // Repeated steps (two employees did 上瓷) are listed once.
        Assert.Equal(new object[] { "烤瓷牙", 2, "上瓷/修形", "上瓷", "上瓷", "上瓷" },
            new object[] { done.getProductName(), done.getProductsCount(), Sorted(done.getDepartmentProcedureName()),
                done.getEmployeeProcedureName(), done.getDepartmentFinished(), done.getEmployeeFinished() });
        // 小王 did all of his steps on order 1; nothing is done yet on order 3.
        Assert.Equal(new object[] { "该员工已经加工了所有工序" }, opds[0].cannotInsertReasons().ToArray());
        Assert.True(opds[1].canInsert());

        // The caller's filter on the product lines keeps only the upper teeth below 20.
        ArrayList upper = new ProcedureDB(Conn).selectOrdersProcedureInfoList("小王", "瓷粉部", "1, 3", " AND tposition < '20'", "");
        Assert.Equal(new[] { 1 }, upper.Cast<OrderProcedureDetail>().Select(o => o.getOrderID()));
        Assert.Empty(Boxes.Messages);
    }

    [Fact]
    public void ProductsWithoutDepartmentOrEmployeeStepsDoNotEndTheCheck()
    {
        var opd = new OrderProcedureDetail();
        // A product with no step in the department, then one with open steps for both.
        opd.setProductProcedureDetailArr(new ArrayList { Product("", "", "", ""), Product("上瓷/修形", "", "上瓷", "") });
        Assert.Empty(opd.cannotInsertReasons());
        // A finished product with no step of the employee's, then one the department has still open.
        opd.setProductProcedureDetailArr(new ArrayList { Product("上瓷", "上瓷", "", ""), Product("上瓷/修形", "上瓷", "修形", "") });
        Assert.Empty(opd.cannotInsertReasons());
    }

    static ProductProcedureDetail Product(string dept, string deptDone, string employee, string employeeDone)
    {
        var p = new ProductProcedureDetail();
        p.setDepartmentProcedureName(dept);
        p.setDepartmentFinished(deptDone);
        p.setEmployeeProcedureName(employee);
        p.setEmployeeFinished(employeeDone);
        return p;
    }

    [Fact]
    public void StepsByOrderIdAndProductName()
    {
        Hashtable byOrder = new ProcedureDB(Conn).selectOrdersProcedureInfoHashtable("小王", "瓷粉部", "1, 3");
        Assert.Equal(new[] { 1, 3 }, byOrder.Keys.Cast<int>().OrderBy(k => k));
        var one = (OrderProcedureDetail)byOrder[1];
        var crowns = (ProductProcedureDetail)one.getProductProcedureDetailHash()["烤瓷牙"];
        Assert.Equal(new object[] { 1, "上瓷/修形", "上瓷" },
            new object[] { one.getProcedureID(), Sorted(crowns.getDepartmentProcedureName()), crowns.getDepartmentFinished() });
        Assert.Equal(-1, ((OrderProcedureDetail)byOrder[3]).getIsFinished());
        Assert.Empty(Boxes.Messages);
    }
}
