/*
 * Tests GetFormwork.OrderDirect by printing through it and checking the picture it makes. Each
 * test builds a database holding paper, a template (tb_mb) and its items (tb_xmys), then lets
 * Page.Draw hand a Graphics to OrderDirect. The result is compared, region by region, with a
 * bitmap drawn directly with DrawString at the spots the items name, or its barcode is decoded.
 * Which model field an item prints is fixed by its xmid, so the tests pin that mapping down.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DentalLibrary;
using Xunit;
using ZXing;

// GetFormwork.OrderDirect with a PrintInternalModel (the internal-redo slip) or a PrintRedoModel
// (the rework card), drawn from the models (not the order tables) on the template's items.
public class InternalRedoTests
{
    [Fact]
    public void SlipPrintsOrderPayCompanyBatchAndRedoFields()
    {
        string db = TestDatabase.Create("internal_slip");
        // Items at (top, left) mm on a 400 x 300 mm card; the barcode is 200 x 40 px (width in
        // xmsizeh, height in xmsizew, as the designer stores it); 内返原因 wraps in 140 x 20 mm.
        var items = new (int, float, float, string)[] {
            (30, 60, 5, "月结"), (31, 60, 150, "GS01"), (32, 80, 5, "P-0099"), (45, 80, 150, "钱七"),
            (47, 100, 5, "崩瓷"), (51, 120, 5, "全冠"), (53, 120, 150, "3") };
        // The barcode item (xmid -2, 'Code 128' in the font column) sits at top 5, left 5. Its 200
        // x 40 px bars therefore fall inside the 0..210 x 0..50 region read back below.
        string sql = "insert into tb_paper (zzname, zsizew, zsizeh) values ('卡>300*400', 400, 300)\n" +
            "insert into tb_mb (mbname, zzid) values ('内返', 2)\n" +
            "insert into tb_xmys (xmid, ztid, x, y, mbid, xmsizeh, xmsizew) values (-2, 'Code 128', 5, 5, 1, 200, 40)\n";
        // Every text item gets the same font, size and box, so xmid and position are the only
        // things that differ between them.
        foreach (var i in items)
            sql += $"insert into tb_xmys (xmid, ztid, size, x, y, mbid, xmsizeh, xmsizew) values ({i.Item1}, '宋体', 9, {i.Item2}, {i.Item3}, 1, 20, 140)\n";
        TestDatabase.Execute(db, sql);

        // Each value matches one item's expected text: PayKind to 30, CompanyNo to 31, OrderNo to
        // 32, the product's name to 51 and its count to 53. OrderId has no text item and appears
        // only in the barcode.
        var order = new PrintOrderModel { MID = 1, OrderId = "F24050601", PayKind = "月结", CompanyNo = "GS01", OrderNo = "P-0099",
            Product = new List<Product> { new Product { ProductName = "全冠", ProNum = "3", ProSPrice = "100", Material = "" } } };
        // InternalReason feeds item 47 and InternalReasonPerson feeds item 45. InternalDateTime
        // has no item on this template.
        var redo = new PrintInternalModel { InternalReason = "崩瓷", InternalReasonPerson = "钱七", InternalDateTime = "2024-05-10" };
        var slip = Page.Draw(g => new GetFormwork().OrderDirect(new GetMBModel { Mbid = 1, gpi = g }, order, redo), 400, 300);

        Assert.Equal("F24050601", Page.Read(slip, 0, 0, 210, 50, BarcodeFormat.CODE_128));
        var expected = Page.Draw(g =>
        {
            // Only the reason (47) is drawn into a rectangle, so it wraps the way the slip's does;
            // the other items are drawn at a point.
            var f = new Font("宋体", 9);
            foreach (var i in items)
                if (i.Item1 == 47) g.DrawString(i.Item4, f, Brushes.Black, new RectangleF(i.Item3, i.Item2, 140, 20));
                else g.DrawString(i.Item4, f, Brushes.Black, i.Item3, i.Item2);
        }, 400, 300);
        // The tuple holds (top, left), so each 140 x 20 region starts at (Item3, Item2).
        foreach (var i in items)
            Assert.True(Page.Same(slip, expected, i.Item3, i.Item2, 140, 20), "item " + i.Item1);
    }

    [Fact]
    public void CompanyItemsGiveBackTheirConnection()
    {
        string db = TestDatabase.Create("company_slip");
        // Two connections at most, waited for 2 s (regedit.xml's password ends the connection string).
        string regedit = Path.Combine(Application.StartupPath, "regedit.xml");
        // Writing the pool size and timeout into the password puts them in the connection string.
        // With a pool of two, three prints that each kept their connection would leave the third
        // waiting out the 2 s timeout.
        File.WriteAllText(regedit, File.ReadAllText(regedit).Replace("<DBPass>123<", "<DBPass>123;Max Pool Size=2;Connect Timeout=2<"));
        // No paper row is added here; the only item is 40, which prints the CapName setting stored
        // in systemset.
        TestDatabase.Execute(db, "insert into tb_mb (mbname, zzid) values ('单', 1)\n" +
            "insert into systemset (Kind, Value1) values ('CapName', '华齿科技')\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (40, '宋体', 9, 5, 5, 1)");
        var expected = Page.Draw(g => g.DrawString("华齿科技", new Font("宋体", 9), Brushes.Black, 5, 5), 100, 50);
        for (int i = 0; i < 3; i++)
        {
            // The empty product list and empty internal model leave the company item as the only
            // thing with text to print.
            var slip = Page.Draw(g => new GetFormwork().OrderDirect(new GetMBModel { Mbid = 1, gpi = g },
                new PrintOrderModel { MID = 1, Product = new List<Product>() }, new PrintInternalModel()), 100, 50);
            Assert.True(Page.Same(slip, expected, 5, 5, 40, 10), "print " + i);
        }
    }

    [Fact]
    public void CardPrintsTheDesignersDateFormatExactSubtotalAndSortedChart()
    {
        string db = TestDatabase.Create("card_formats");
        // The template's timelx gives the date format. Item 6 (date) is at top 20, left 5; item 37
        // (subtotal) is at top 20, left 150; item 38 (tooth chart, size 14) is at top 80, left
        // 100.
        TestDatabase.Execute(db, "insert into tb_paper (zzname, zsizew, zsizeh) values ('卡>300*400', 400, 300)\n" +
            "insert into tb_mb (mbname, zzid, timelx) values ('卡', 2, 'YYYY年MM月DD日')\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (6, '宋体', 9, 20, 5, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (37, '宋体', 9, 20, 150, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (38, '宋体', 14, 80, 100, 1)");
        // Only the tooth positions change between calls; tooth 22 is always lost.
        Func<string[], Bitmap> card = teeth => Page.Draw(g => new GetFormwork().OrderDirect(new GetMBModel { Mbid = 1, gpi = g },
            new PrintOrderModel { AcceptDate = "2024-05-06 09:00", Product = new List<Product> { new Product {
                ProductName = "全冠", ProNum = "3", ProSPrice = "120.1", Material = "", TPosition = teeth, Lost = new[] { "22" } } } },
            new PrintInternalModel()), 400, 300);
        var page = card(new[] { "21", "23" });
        var expected = Page.Draw(g =>
        {
            var f = new Font("宋体", 9);
            // From AcceptDate "2024-05-06 09:00" the format must give 2024年5月6日, with no leading
            // zeros on month or day.
            g.DrawString("2024年5月6日", f, Brushes.Black, 5, 20);
            // 3 x 120.1 must print as 360.3, with no trailing binary fraction.
            g.DrawString("360.3", f, Brushes.Black, 150, 20);
        }, 400, 300);
        Assert.True(Page.Same(page, expected, 5, 20, 100, 10), "date");
        Assert.True(Page.Same(page, expected, 150, 20, 100, 10), "subtotal");
        // Quadrant 2 reads 1 2 3 whatever order the positions come in, the lost tooth in its place.
        Assert.True(Page.Same(page, card(new[] { "23", "21", "22" }), 50, 70, 200, 40), "chart");
    }

    [Fact]
    public void OrdersAndReworksFilledSideBySidePrintTheirOwnValues()
    {
        string db = TestDatabase.Create("side_by_side");
        // Items 3, 71 and 33 sit at tops 20, 40 and 60, all at left 5. They are expected to print
        // the hospital, the rework kind and the product name.
        TestDatabase.Execute(db, "insert into tb_paper (zzname, zsizew, zsizeh) values ('卡>300*400', 400, 300)\n" +
            "insert into tb_mb (mbname, zzid) values ('外返', 2)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (3, '宋体', 9, 20, 5, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (71, '宋体', 9, 40, 5, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (33, '宋体', 9, 60, 5, 1)");
        // Product is added to rather than assigned, so the test needs PrintOrderModel to start
        // with a list of its own for each instance.
        Func<string, string, PrintOrderModel> order = (hospital, product) =>
        {
            var o = new PrintOrderModel { Hospital = hospital };
            o.Product.Add(new Product { ProductName = product, ProNum = "1", ProSPrice = "100", Material = "" });
            return o;
        };
        // The second order and rework are filled before the first is printed.
        var first = order("甲医院", "全冠");
        var firstRedo = new PrintRedoModel { RedoKind = "重做" };
        var second = order("乙医院", "贴面");
        var secondRedo = new PrintRedoModel { RedoKind = "返修" };
        Func<PrintOrderModel, PrintRedoModel, Bitmap> card = (o, r) =>
            Page.Draw(g => new GetFormwork().OrderDirect(new GetMBModel { Mbid = 1, gpi = g }, o, r), 400, 300);
        foreach (var c in new[] { (card(first, firstRedo), new[] { "甲医院", "重做", "全冠" }), (card(second, secondRedo), new[] { "乙医院", "返修", "贴面" }) })
        {
            // 医院名称, 外返类别 and the one product's name, 20 mm apart; nothing more below them.
            var expected = Page.Draw(g =>
            {
                var f = new Font("宋体", 9);
                for (int i = 0; i < 3; i++) g.DrawString(c.Item2[i], f, Brushes.Black, 5, 20 + 20 * i);
            }, 400, 300);
            // The 100 x 60 region covers the three rows at tops 20 to 80, so another order's
            // values or extra lines would show up as a mismatch.
            Assert.True(Page.Same(c.Item1, expected, 5, 20, 100, 60), c.Item2[0]);
        }
    }
}
