/*
 * Tests OrderDB's queries against the shared tables set up by HomeTables and reached through Conn.
 * It covers paging and counts under an SQL condition, a single order, the export list, lost teeth
 * and per-product lookups, and product statistics by area, hospital and doctor. The rows are also
 * checked through OrderColumns, along with OrderDetail's mapping of status codes to text. Each
 * query test ends by requiring that Boxes.Messages stayed empty during the calls.
 */
using System;
using System.Collections;
using System.Linq;
using DentalLibrary.order;
using Xunit;

// OrderDB's queries on the home tables, shown through OrderColumns.
public class OrderDBTests : HomeTables
{
    public OrderDBTests() : base("orderdb") { }

    /// <summary>
    /// Single throws when the order has no product of that name or more than one, so lookups also
    /// check that names are unique within the order.
    /// </summary>
    static ProductDetail Product(OrderDetail od, string name)
    {
        return od.getOrderProductArr().Cast<ProductDetail>().Single(p => p.getTName() == name);
    }

    [Fact]
    public void PageOfOrdersWithItsProductsAndColumns()
    {
        var orders = new OrderDB(Conn);
        Assert.Equal(2, orders.getOrderCount(" AND h.cuskind = '诊所'"));

        // Page 1 of size 2 is asked for with "en", which fills the products' foreign names such as
        // Full crown.
        ArrayList page = orders.selectOrdersInfoList(1, 2, " AND h.cuskind = '诊所'", "en");
        Assert.Equal(new[] { "1", "2" }, page.Cast<OrderDetail>().Select(o => o.getOrderId()));
        OrderDetail od = (OrderDetail)page[0];
        Assert.Equal(300, od.getOrderPriced()); // the order's priced, not a product line's price
        // 320 matches the two product lines below, 200 + 120, and differs from the 300 priced.
        Assert.Equal(320, od.getOrderSub());
        Assert.Equal(new DateTime(2024, 3, 1), od.getOrderAcceptTime());
        Assert.Equal(new DateTime(1900, 1, 1), od.getOrderFinishDate()); // no finish date
        Assert.Equal("瓷粉部", od.getOrderDept());

        // Sorted is used on tooth numbers whose order the query does not fix.
        ProductDetail crowns = Product(od, "烤瓷牙"), full = Product(od, "全冠");
        // Price 100 x count 2 gives the line amount 200.
        Assert.Equal(new object[] { "11/12", "A2", 100.0, "2", 200.0 },
            new object[] { Sorted(crowns.getTNo()), crowns.getTColor(), crowns.getProductPrice(), crowns.getPostCount(), crowns.getTAmount() });
        Assert.Equal(new object[] { "36", "Full crown", "金合金", 2.5, "1", 120.0 },
            new object[] { full.getTNo(), full.getProductForeignName(), full.getTMaterialName(), full.getTMCount(), full.getPostCount(), full.getTAmount() });

        string[] row = new OrderColumns().orderDetailAll(od, full);
        Assert.Equal(OrderColumns.columnAll.Length, row.Length);
        // Only some of the 31 columns are checked. Finished (7) is 未完成, so the redo kind (21) is
        // still empty, and the line amount (29) is 120.
        Assert.Equal(new[] { "1", "A001", "未完成", "未付款", "试戴前", "否", "", "C1", "全冠", "120", "36" },
            new[] { 0, 1, 7, 12, 19, 20, 21, 22, 23, 29, 30 }.Select(i => row[i]));
        Assert.Equal("付款状态", OrderColumns.columnInfoAll(12).ToString());
        // orderDetail builds a row without a product and matches the shorter column list.
        Assert.Equal(OrderColumns.column.Length, new OrderColumns().orderDetail(od).Length);

        // The second page of one order each, within the condition.
        ArrayList second = orders.selectOrdersInfoList(2, 1, " AND e.area = '北区'", "");
        OrderDetail two = (OrderDetail)second.Cast<OrderDetail>().Single();
        // Order 2 is delivered and shows its redo kind 返修, consistent with the rule in the theory
        // below that redo text appears from finished 4 on.
        Assert.Equal(new object[] { "2", 140.0, "已交货", "已付款", "是", "返修" },
            new object[] { two.getOrderId(), two.getOrderPriced(), two.getOrderFinished(), two.getOrderPaidDay(), two.getOrderIsFree(), two.getOrderRedoKind() });
        Assert.Empty(Boxes.Messages);
    }

    [Fact]
    public void OneOrderAndTheExportList()
    {
        var orders = new OrderDB(Conn);
        // The condition text is appended to the query as it is, so here it selects order 3 by its
        // factory number.
        OrderDetail one = orders.selectOrderInfo(" AND e.factureno = 'A003' ", "");
        Assert.Equal(new object[] { "3", "康复医院", 90.0, "试戴返回", "重做" },
            new object[] { one.getOrderId(), one.getOrderHospital(), one.getOrderPriced(), one.getOrderTryInState(), one.getOrderRedoKind() });
        Assert.Equal("21", Product(one, "烤瓷牙").getTNo());

        // The export list is not paged; its orders carry all their products, two for order 1.
        ArrayList all = orders.selectExportOrdersInfoList(" AND e.sendman = '李四'", "en");
        Assert.Equal(new[] { "1", "2" }, all.Cast<OrderDetail>().Select(o => o.getOrderId()));
        Assert.Equal(new[] { 300.0, 140.0 }, all.Cast<OrderDetail>().Select(o => o.getOrderPriced()));
        Assert.Equal(2, ((OrderDetail)all[0]).getOrderProductArr().Count);

        // Lost teeth come back as one "/"-joined string, or "" when an order has none.
        Assert.Equal("35/37", orders.getLostTeethPositionByOrderId("1"));
        Assert.Equal("", orders.getLostTeethPositionByOrderId("2"));
        Assert.Equal("2", orders.getPostCount("1", "烤瓷牙"));
        Assert.Equal(200, double.Parse(orders.getOrderSub("1", "烤瓷牙")));
        Assert.Empty(Boxes.Messages);
    }

    [Fact]
    public void ProductCountsAndStatisticsByAreaHospitalAndDoctor()
    {
        var orders = new OrderDB(Conn);
        ArrayList products = orders.getProdutList("");
        Assert.Equal(new object[] { "烤瓷牙", "全冠" }, products.ToArray()); // pinyin order

        var counts = orders.getOrderProductsCount(products, "").Cast<OrderDetail>();
        // Each order's counts follow the order of the product list, e.g. "1:2,1" means order 1 has
        // two 烤瓷牙 and one 全冠.
        Assert.Equal(new[] { "1:2,1", "2:0,1", "3:1,0" },
            counts.Select(o => o.getOrderId() + ":" + string.Join(",", o.getProductsCount())));

        var byArea = orders.getOrderStatByArea(products, "").Cast<OrderStatDetail>();
        Assert.Equal(new[] { "北区:2,2:200,270", "南区:1,0:90,0" },
            byArea.Select(s => s.getArea() + ":" + string.Join(",", s.getProductsCount()) + ":" + string.Join(",", s.getProductsPrice())));

        // The condition drops order 2 (one 全冠), so 仁爱医院 falls from 2,2 to 2,1, while the doctor
        // totals below still include it.
        var byHospital = orders.getOrderStatByHospital(products, " AND e.finished < 5").Cast<OrderStatDetail>();
        Assert.Equal(new[] { "康复医院/南区:1,0", "仁爱医院/北区:2,1" },
            byHospital.Select(s => s.getHospital() + "/" + s.getArea() + ":" + string.Join(",", s.getProductsCount())));

        var byDoctor = orders.getOrderStatByDoctor(products, "").Cast<OrderStatDetail>();
        Assert.Equal(new[] { "王医生/仁爱医院:2,1", "赵医生/仁爱医院:0,1", "钱医生/康复医院:1,0" },
            byDoctor.Select(s => s.getDoctor() + "/" + s.getHospital() + ":" + string.Join(",", s.getProductsCount())));
        Assert.Empty(Boxes.Messages);
    }

    // OrderDetail's code-to-text rules: finished 1 and 5 are delivered, the redo kind shows from
    // finished 4 on, try-in codes 0-3, free 0/1, and any paid day but "" means paid.
    [Theory]
    [InlineData(1, "0", "0", "2", "2024-1-1", "已交货", "", "否", "试戴中", "已付款")]
    [InlineData(3, "1", "1", "3", "", "未完成", "", "是", "试戴返回", "未付款")]
    [InlineData(4, "1", "2", "0", "", "未完成", "重做", "", "无试戴", "未付款")]
    [InlineData(5, "0", "", "9", "x", "已交货", "返修", "", "", "已付款")]
    public void CodesShowAsText(int finished, string redo, string free, string tryIn, string paid,
        string finishedText, string redoText, string freeText, string tryInText, string paidText)
    {
        var od = new OrderDetail();
        od.setOrderFinished(finished);
        od.setOrderRedoKind(redo);
        od.setOrderIsFree(free);
        od.setOrderTryInState(tryIn);
        od.setOrderPaidDay(paid);
        // In the third row, finished 4 is still 未完成 yet already shows redo "1" as 重做. In the first
        // row, finished 1 hides its redo kind, and free "2" gives "".
        Assert.Equal(new[] { finishedText, redoText, freeText, tryInText, paidText },
            new[] { od.getOrderFinished(), od.getOrderRedoKind(), od.getOrderIsFree(), od.getOrderTryInState(), od.getOrderPaidDay() });
    }
}
