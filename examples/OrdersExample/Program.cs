// Example caller of DentalLibrary: connects to a database with the home tables, lists the first
// page of orders not yet delivered, shows the first order's steps in one department and marks
// that order finished. Usage: OrdersExample [server] [database] [user] [password]
using System;
using System.Linq;
using DentalLibrary;
using DentalLibrary.current;
using DentalLibrary.order;
using DentalLibrary.process;

static class Program
{
    // The department and employee whose steps are shown (those of demo-data.sql).
    const string Department = "瓷粉部", Employee = "小王";

    static void Main(string[] args)
    {
        string server = args.Length > 0 ? args[0] : "127.0.0.1,1433";
        string database = args.Length > 1 ? args[1] : "heng9";
        string user = args.Length > 2 ? args[2] : "sa";
        string password = args.Length > 3 ? args[3] : "123";
        var conn = new ConnectionInit(server, database, user, password, "SqlServer");

        // A condition is a T-SQL fragment on the aliases e (mechanic), mp (open step) and h (hospital).
        const string notDelivered = " AND e.finished NOT IN (1, 5)";
        var orders = new OrderDB(conn);
        Console.WriteLine("Orders not delivered: " + orders.getOrderCount(notDelivered) + "; page 1:");
        var page = orders.selectOrdersInfoList(1, 10, notDelivered, "").Cast<OrderDetail>().ToList();
        var columns = new OrderColumns();
        foreach (OrderDetail od in page)
        {
            string[] row = columns.orderDetail(od);
            Console.WriteLine(string.Join("  ", new[] { 0, 1, 3, 4, 5, 7, 13 }.Select(i => OrderColumns.columnInfo(i) + ":" + row[i])));
            foreach (ProductDetail pd in od.getOrderProductArr())
                Console.WriteLine("    " + pd.getTName() + " " + pd.getTNo() + " x" + pd.getPostCount() + " = " + pd.getTAmount());
        }
        if (page.Count == 0) return;

        string id = page[0].getOrderId();
        Console.WriteLine("Steps of order " + id + " in " + Department + " for " + Employee + ":");
        foreach (OrderProcedureDetail steps in new ProcedureDB(conn).selectOrdersProcedureInfoList(Employee, Department, id, "", ""))
        {
            foreach (ProductProcedureDetail p in steps.getProductProcedureDetailArr())
                Console.WriteLine("    " + p.getProductName() + ": steps " + p.getDepartmentProcedureName() + ", done " + p.getDepartmentFinished()
                    + "; " + Employee + "'s " + p.getEmployeeProcedureName() + ", done " + p.getEmployeeFinished());
            Console.WriteLine("    " + (steps.canInsert() ? "can take it" : string.Join(", ", steps.cannotInsertReasons().ToArray())));
        }

        new RightButtonMenu(conn).setOrderFinishedOrNot(id, true);
        Console.WriteLine("Order " + id + " is now " + orders.selectOrderInfo(" AND e.id = " + id + " ", "").getOrderFinished());
    }
}
