/*
 * Checks the card-printing engine ClassAddControl against a fresh test database, by the pages it
 * paints. Each test seeds the Order rows plus template items made by Item, builds an engine with
 * Engine, and renders pages through Page.Card, which calls the PrintPage handler on a white
 * bitmap. The expected output is drawn on a second bitmap set up the same way by Page.Draw.
 * Regions are then compared pixel for pixel with Page.Same, checked for any ink with Page.Ink, or
 * decoded as barcodes with ZXing. Engine sets the static MBid and NowOperator before it creates an
 * engine, so each test's template choice overwrites the previous one.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Reflection;
using DentalLibrary;
using Xunit;
using ZXing;

// Pages as the printer gets them: white bitmaps drawn on in millimetres, a millimetre being
// `scale` pixels (25.4 dpi, world scaled). libgdiplus (Pango) ignores PageUnit in DrawString,
// sizing text as 96-dpi pixels, and draws images a page unit a pixel: at 25.4 dpi text and codes
// still land where the template puts them, only larger than on paper. What a test expects is
// drawn the same way and compared.
static class Page
{
    /// <summary>
    /// Converts millimetres to a pixel index using the scale that Draw stored in the bitmap's Tag:
    /// with scale 4, 12.5 mm gives round(50) = 50 px. The bitmap must come from Draw, or the cast
    /// of Tag fails.
    /// </summary>
    static int Px(Bitmap b, float mm) => (int)Math.Round(mm * (int)b.Tag);

    public static Bitmap Draw(Action<Graphics> draw, float w, float h, int scale = 1)
    {
        var b = new Bitmap((int)(w * scale), (int)(h * scale)) { Tag = scale };
        // At 25.4 dpi one millimetre is one device pixel, so the ScaleTransform below makes one
        // millimetre exactly `scale` pixels.
        b.SetResolution(25.4f, 25.4f);
        using (var g = Graphics.FromImage(b))
        {
            g.Clear(Color.White);
            g.ScaleTransform(scale, scale);
            g.PageUnit = GraphicsUnit.Millimeter;
            draw(g);
        }
        return b;
    }

    // One card page through the PrintPage handler, as PrintDocument calls it. The engine shows a
    // failing item in a message box: closed and reported (HomeTables.cs's DialogCloser).
    public static Bitmap Card(ClassAddControl c, out bool more, float w, float h, int scale = 1)
    {
        // The handler runs inside the lambda, so HasMorePages is held in a local and copied to the
        // out parameter only after Draw returns.
        bool m = false;
        Bitmap b;
        using (var boxes = new DialogCloser())
        {
            b = Draw(g =>
            {
                var e = new PrintPageEventArgs(g, Rectangle.Empty, Rectangle.Empty, c.MyPrintD.DefaultPageSettings);
                c.MyPrintD_PrintPage(c.MyPrintD, e);
                m = e.HasMorePages;
            }, w, h, scale);
            // Any message box the engine opened while printing the page fails the test, and the
            // collected texts become the failure message.
            Assert.True(boxes.Messages.Count == 0, string.Join("\n", boxes.Messages));
        }
        more = m;
        return b;
    }

    // Same pixels in the box (mm), with some ink there.
    public static bool Same(Bitmap a, Bitmap b, float x, float y, float w, float h)
    {
        // Both loops stop before the far edge of the box. A box that is blank in both bitmaps is
        // not accepted, because the final Ink check requires some ink in `a`.
        for (int i = Px(a, x); i < Px(a, x + w); i++)
            for (int j = Px(a, y); j < Px(a, y + h); j++)
                if (a.GetPixel(i, j).ToArgb() != b.GetPixel(i, j).ToArgb()) return false;
        return Ink(a, x, y, w, h);
    }

    /// <summary>
    /// The far edges get -1 because they are passed to Pixels.Any as inclusive bounds, together
    /// with the Pixels.Ink predicate.
    /// </summary>
    public static bool Ink(Bitmap b, float x, float y, float w, float h) =>
        Pixels.Any(b, Px(b, x), Px(b, x + w) - 1, Px(b, y), Px(b, y + h) - 1, Pixels.Ink);

    public static string Read(Bitmap b, float x, float y, float w, float h, BarcodeFormat format)
    {
        // Only the cropped box is decoded, so other codes on the page cannot be read instead. The
        // call yields null when nothing of the given format is found.
        using (var part = b.Clone(new Rectangle(Px(b, x), Px(b, y), Px(b, w), Px(b, h)), b.PixelFormat))
            return new BarcodeReader { Options = { PossibleFormats = new[] { format }, TryHarder = true } }.Decode(part)?.Text;
    }
}

public class ClassAddControlTests
{
    // Order 1: three crowns (41-43 at 100, 100, 130) with a row in every table the items read;
    // paper 2 is 400 x 300 mm, template 1 uses it.
    const string Order = @"
insert into hospital (Name, Address, Remark, Tel, NameCode, CusKind) values ('和平医院', '长安街1号', '月底对账', '010-1234', 'H001', '月结')
insert into Doctor (HID, Name, Remark) values (1, '李医生', '喜欢偏白')
insert into mechanic (FactureNo, oldnum, customnum, area, HName, DName, PName, PAge, sendman, boxno, Remark, Instruction,
  prokind, mquality, ModelNum, AcceptDate, DeliverDate, FinishDate, sendtime, InputDate, ReDoKind, TryState, sub, Material)
  values ('F24050601', 'F24010101', 'C-77', '东区', '和平医院', '李医生', '王五', 36, '赵六', 'B12', '加急', '咬合偏紧',
  '新做', '初戴', 2, '2024-05-01 09:00', '2024-05-08', '2024-05-07', '2024-05-09', '2024-05-06 08:00', 1, 2, 330, '202301010001')
insert into mdetail (MID, ToothKind, TPosition, color, price) values (1, '全冠', '41', 'A2', 100)
insert into mdetail (MID, ToothKind, TPosition, color, price) values (1, '全冠', '42', 'A2', 100)
insert into mdetail (MID, ToothKind, TPosition, color, price) values (1, '全冠', '43', 'A2', 130)
insert into systemset (Kind, Value1) values ('CompanyNo', 'GS01')
insert into systemset (Kind, Value1) values ('CapName', '华齿科技')
insert into systemset (Kind, Value1) values ('CapTel', '0755-1')
insert into systemset (Kind, Value1) values ('CapAddress', '深圳')
insert into systemset (Kind, Value1) values ('CapQRCode', 'http://q.cn/?a=1')
insert into MAnnex (mid, Annex) values (1, '咬合记录')
insert into InterOuterReason (Reason) values ('崩瓷')
insert into InternalRedo (orderid, ReDoTime, RedoKind) values (1, '2024-05-10', '内部重做')
insert into InternalRedoReason (InternalRedoID, ReasonID, ReasonPerson, DeptName) values (1, 1, '钱七', '车瓷')
insert into InternalRedoDetail (internalredoid, EmployeeName, ProcessName, TeethName, TeethNum) values (1, '孙八', '上瓷', '全冠', 3)
insert into InternalRedoProduct (internalredoid, teethname, TeethPosition) values (1, '全冠', '41')
insert into redodetail (mid, remark, isdreason, isereason, isok, NextDept) values (1, '颜色不对', 1, 0, 0, '比色')
insert into reasonperson (rdmid, Ename, Dept) values (1, '周九', '质检')
insert into MReason (MID, OReasonID) values (1, 1)
insert into mddetail (mid, EName) values (1, '吴十')
insert into tb_paper (zzname, zsizew, zsizeh) values ('卡>300*400', 400, 300)
insert into tb_mb (mbname, zzid, ProductSet) values ('卡', 2, '1')";

    /// <summary>
    /// Builds one tb_xmys row: xmid selects what the item prints, `top` goes into column x and
    /// `left` into y, and sizeh and sizew become the box height and width. `other` must contain no
    /// single quote, because the values are interpolated straight into the SQL text.
    /// </summary>
    static string Item(int mb, int xmid, float top, float left, int size = 9, float sizeh = 20, float sizew = 78, string other = "") =>
        $"insert into tb_xmys (xmid, ztid, size, x, y, mbid, xmsizeh, xmsizew, othername) values ({xmid}, '宋体', {size}, {top}, {left}, {mb}, {sizeh}, {sizew}, '{other}')\n";

    static ClassAddControl Engine(int mbid, params string[] mids)
    {
        // MBid and NowOperator are static, so they are set before construction, and each Engine
        // call replaces what the previous one set.
        ClassAddControl.MBid = mbid;
        ClassAddControl.NowOperator = "小刘";
        var c = new ClassAddControl { ishaveprice = 1 };
        c.MidList.AddRange(mids);
        c.MidListCopy.AddRange(mids);
        // my() runs last, after both id lists are filled; the paper test shows that it sets the
        // page settings from the template.
        c.my();
        return c;
    }

    /// <summary>
    /// Formats a date in the current culture's short form, so the expected text follows the same
    /// culture the engine prints with.
    /// </summary>
    static string D(int y, int m, int d) => new DateTime(y, m, d).ToShortDateString();

    [Fact]
    public void PaperAndOrientationComeFromTheTemplate()
    {
        string db = TestDatabase.Create("card_paper");
        TestDatabase.Execute(db, Order + "\n" + Item(1, 3, 10, 10));
        // Without a printer Mono's getters throw; the fields hold what my() set.
        Func<PageSettings, string, object> field = (p, name) => typeof(PageSettings).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(p);
        var page = Engine(1).MyPrintD.DefaultPageSettings;
        var paper = (PaperSize)field(page, "paperSize");
        // Paper 2 is 400 wide and 300 high. The engine's size is 400 × 3.94 = 1576 and 300 × 3.94
        // = 1182, just above the exact 3.937 hundredths of an inch per millimetre.
        Assert.Equal(new[] { 1576, 1182 }, new[] { paper.Width, paper.Height }); // 400 x 300 mm in 1/100"
        Assert.False((bool)field(page, "landscape"));
        // A new engine is built after the update, because the landscape flag is read from the
        // template when my() runs.
        TestDatabase.Execute(db, "update tb_mb set PrintDirection = 1");
        Assert.True((bool)field(Engine(1).MyPrintD.DefaultPageSettings, "landscape"));
    }

    [Fact]
    public void EveryItemPrintsItsBoundValueWithBarcodeQrLineAndBox()
    {
        string db = TestDatabase.Create("card_items");
        string today = DateTime.Now.ToShortDateString();
        // (xmid, text the item shows, drawn into its box); charts and the logo are left to other tests.
        var items = new (int, string, bool)[] {
            (2, "F24050601", false), (3, "和平医院", false), (4, "李医生", false), (5, "王五", false), (6, D(2024, 5, 1), false),
            (7, D(2024, 5, 9), false), (8, "加急", true), (9, "东区", false), (10, "赵六", false), (11, "B12", false), (12, "C-77", false),
            (13, today, false), (14, "小刘", false), (15, "330.0000", false), (16, DXzh.NumGetStr(330), false), (17, D(2024, 5, 8), false),
            (18, D(2024, 5, 7), false), (19, "咬合记录", true), (20, "36", false), (21, "喜欢偏白", true), (22, "新做", false),
            (23, "初戴", false), (24, "长安街1号", false), (25, "010-1234", false), (26, "月底对账", true), (27, "咬合偏紧", true),
            (28, "H001", false), (29, "2", false), (30, "月结", false), (31, "GS01", false),
            (32, DateTime.Now.ToString("yyyyMMdd") + "0001", false), (33, "全冠", false), (34, "A2", false), (35, "3", false),
            (36, "110.00", false), (37, "330.00", false), (40, "华齿科技", false), (41, "0755-1", false), (42, "深圳", false),
            (44, "内部重做", false), (45, "钱七", false), (46, "车瓷", false), (47, "崩瓷", true), (48, "上瓷", false), (49, "孙八", false),
            (50, D(2024, 5, 10), false), (51, "全冠", false), (53, "3", false), (70, "比色", false), (71, "重做", false),
            (72, "周九", false), (73, "质检", false), (74, "颜色不对 医生 ", true), (75, "崩瓷", false), (76, "F24010101", false),
            (77, " 吴十 ", true), (78, "全冠", false), (-1, "自由文字", false) };
        // A 5 x 12 grid of 80 x 13 mm cells from 100 mm down (boxes 78 x 20); barcode 200 x 40 px
        // (width in xmsizeh, height in xmsizew, as the designer stores it), QR version 5 at 2 px a
        // module, a 100 x 40 mm box, a 1 mm line across at 95 mm.
        string sql = Order + "\n" + Item(1, -2, 5, 5, 9, 200, 40) + Item(1, 66, 5, 300, 9, 5, 2) + Item(1, 1, 50, 5, 9, 40, 100) + Item(1, 0, 95, 5, 9, 2, 280);
        // Item k goes to row k / 5 and column k % 5. For example, k = 7 lands at top 100 + 13 =
        // 113 and left 2 + 160 = 162.
        for (int k = 0; k < items.Length; k++)
            sql += Item(1, items[k].Item1, 100 + 13 * (k / 5), 2 + 80 * (k % 5), other: items[k].Item2);
        TestDatabase.Execute(db, sql);

        var c = Engine(1, "1");
        var card = Page.Card(c, out bool more, 400, 300);
        // With one order and no per-page limit on categories, the whole card fits on one page.
        Assert.False(more);
        Assert.Equal(new[] { "1" }, c.MidList);
        // The barcode item (xmid -2) sits at 5, 5. The read box of 210 × 48 mm covers it and
        // nothing else that could decode.
        Assert.Equal("F24050601", Page.Read(card, 0, 0, 210, 48, BarcodeFormat.CODE_128));
        // The QR item is placed at left 300, so the read box starts at 295. Its text must equal
        // what UrlEwm(1) builds.
        Assert.Equal(c.UrlEwm(1), Page.Read(card, 295, 0, 100, 99, BarcodeFormat.QR_CODE));
        // The box item (xmid 1) at 5, 50 measures 100 × 40 mm. Its edges at x = 5 and x = 104
        // carry ink, while its inside, inset by 2 mm, stays blank.
        Assert.True(Page.Ink(card, 5, 50, 1, 40) && Page.Ink(card, 104, 50, 1, 40) && !Page.Ink(card, 7, 52, 96, 36));
        // The line item (xmid 0) at top 95 starts at 5 and runs 280 mm. There is ink along it,
        // none 2 mm above it, and none past its end at 285.
        Assert.True(Page.Ink(card, 10, 95, 270, 1) && !Page.Ink(card, 10, 93, 270, 1) && !Page.Ink(card, 290, 95, 10, 1));

        var expected = Page.Draw(g =>
        {
            var f = new Font("宋体", 9);
            for (int k = 0; k < items.Length; k++)
            {
                float top = 100 + 13 * (k / 5), left = 2 + 80 * (k % 5);
                // Items flagged true are wrapped inside their 78 × 20 mm box, the same way the
                // engine draws them; the rest are drawn from a single point.
                if (items[k].Item3) g.DrawString(items[k].Item2, f, Brushes.Black, new RectangleF(left, top, 78, 20));
                else g.DrawString(items[k].Item2, f, Brushes.Black, left, top);
            }
        }, 400, 300);
        // Each item is compared only over its 13 mm grid row, not its 20 mm box height. The
        // failure message names the xmid.
        for (int k = 0; k < items.Length; k++)
            Assert.True(Page.Same(card, expected, 2 + 80 * (k % 5), 100 + 13 * (k / 5), 78, 13), "item " + items[k].Item1);
        // Printing the batch number stores it (FacturePH).
        Assert.Equal(DateTime.Now.ToString("yyyyMMdd") + "0001", new ClassSQL().GetFirst("select Material from mechanic where id = 1"));
    }

    [Fact]
    public void OrdersAndCategoriesSplitIntoPagesWithLostTeethStruckInPlace()
    {
        string db = TestDatabase.Create("card_chart");
        // Order 1: 41-45 (the lower row left of the cross) with 43 lost; order 2: two categories, a page each.
        TestDatabase.Execute(db, Order + @"
insert into mdetail (MID, ToothKind, TPosition) values (1, '全冠', '44')
insert into mdetail (MID, ToothKind, TPosition) values (1, '全冠', '45')
insert into BridgeAndLost (mid, kind, proname, start) values (1, 1, '全冠', 43)
insert into mechanic (FactureNo, HName, InputDate) values ('F2', '和平医院', '2024-05-06')
insert into mdetail (MID, ToothKind, TPosition) values (2, '全冠', '11')
insert into mdetail (MID, ToothKind, TPosition) values (2, '贴面', '21')
update tb_mb set howmanytoothkind = 1
" + Item(1, 38, 60, 60, 14));
        var c = Engine(1, "1", "2");
        // Scale 4 gives four pixels a millimetre, so the compared tooth chart is checked in finer
        // detail.
        var first = Page.Card(c, out bool more, 400, 300, 4);
        Assert.True(more);
        // The row is drawn right-aligned to the cross, then again with the lost tooth as '/'.
        var expected = Page.Draw(g =>
        {
            var f = new Font("宋体", 14);
            // Right-aligns the five characters to the cross at 60 mm, taking each character as
            // 0.48 of the line height, with a 1.5 mm gap. For a 5 mm line: 60 − 12 − 1.5 = 46.5.
            float x = 60 - 5 * f.GetHeight(g) * 0.48f - 1.5f;
            g.DrawString("54321", f, Brushes.Black, x, 60.5f);
            // The struck row is drawn over the full row, as the engine draws it, so the two
            // bitmaps must agree pixel for pixel.
            g.DrawString("54/21", f, Brushes.Black, x, 60.5f);
        }, 400, 300, 4);
        Assert.True(Page.Same(first, expected, 20, 20, 120, 80));
        // With howmanytoothkind = 1 each page takes one category. Order 2's two categories give
        // page 2 with more pages to follow and page 3 as the last.
        Assert.True(Page.Ink(Page.Card(c, out more, 400, 300), 20, 20, 120, 80) && more);
        Assert.True(Page.Ink(Page.Card(c, out more, 400, 300), 20, 20, 120, 80) && !more);
        Assert.Equal(new[] { "1", "2" }, c.MidList);
        // All of order 1's lines are one product kind, and HowManytooth(1) reports 1.
        Assert.Equal(1, c.HowManytooth(1));
    }

    [Fact]
    public void FirstBatchNumbersOfTheDayCountFrom0001()
    {
        string db = TestDatabase.Create("card_batch");
        // Order 1's Material is set to null, so neither order has a batch number before the run
        // and each print assigns the next one for the day.
        TestDatabase.Execute(db, Order.Replace("'202301010001'", "null") +
            "\ninsert into mechanic (FactureNo, HName, InputDate) values ('F2', '和平医院', '2024-05-06')\n" +
            "insert into mdetail (MID, ToothKind, TPosition) values (2, '全冠', '11')\n" + Item(1, 32, 20, 20));
        Page.Card(Engine(1, "1"), out _, 400, 300);
        // A separate engine still continues the count: the second order gets 0002.
        Page.Card(Engine(1, "2"), out _, 400, 300);
        string today = DateTime.Now.ToString("yyyyMMdd");
        Assert.Equal(new[] { today + "0001", today + "0002" }, new[] { 1, 2 }.Select(id => new ClassSQL().GetFirst("select Material from mechanic where id = " + id)));
    }

    [Fact]
    public void OrderWithoutCategoriesLeavesTheNextOrderPrinting()
    {
        string db = TestDatabase.Create("card_nocategory");
        // Order 2 has no products; the template sets no per-page limit.
        TestDatabase.Execute(db, Order + "\ninsert into mechanic (FactureNo, HName, InputDate) values ('F2', '和平医院', '2024-05-06')\n" + Item(1, 2, 20, 20));
        // Order 2 comes first and has no products. The first page still reports more pages, so
        // order 1 prints on the next page.
        var c = Engine(1, "2", "1");
        Page.Card(c, out bool more, 400, 300);
        Assert.True(more);
        var card = Page.Card(c, out more, 400, 300);
        Assert.False(more);
        Assert.True(Page.Same(card, Page.Draw(g => g.DrawString("F24050601", new Font("宋体", 9), Brushes.Black, 20, 20), 400, 300), 15, 15, 100, 25));
    }

    [Fact]
    public void UnitPriceUsesTheClinicPriceListOnlyWhereTheClinicHasOne()
    {
        string db = TestDatabase.Create("card_price");
        // PrintDefinPrice turns on clinic prices for the unit-price item (xmid 36).
        TestDatabase.Execute(db, Order + "\ninsert into systemset (Kind, Value1) values ('PrintDefinPrice', '1')\n" + Item(1, 36, 20, 20));
        Func<string, Bitmap> text = s => Page.Draw(g => g.DrawString(s, new Font("宋体", 9), Brushes.Black, 20, 20), 400, 300);
        // No price range for the clinic: the average of the order's lines.
        Assert.True(Page.Same(Page.Card(Engine(1, "1"), out _, 400, 300), text("110.0000"), 15, 15, 100, 25));
        // Once the clinic has a price range for this product, its price-list value of 150 replaces
        // the average.
        TestDatabase.Execute(db, "insert into HospitalPriceRange (hid, PName) values (1, '全冠')\ninsert into pvalue (HID, PName, Price) values (1, '全冠', 150)");
        Assert.True(Page.Same(Page.Card(Engine(1, "1"), out _, 400, 300), text("150.0000"), 15, 15, 100, 25));
    }

    [Fact]
    public void RulesTheCardRestsOn()
    {
        string db = TestDatabase.Create("card_rules");
        TestDatabase.Execute(db, Order + @"
insert into mechanic (FactureNo, IsFree) values ('F2', 1)
insert into mechanic (FactureNo) values ('F3')
insert into BInMaterial (MID, proname, mname, MSub, MCount) values (1, '全冠', '金', 90, 3)
insert into BInMaterial (MID, proname, mname, MSub, MCount) values (1, '全冠', '钯', 40, 0)");
        var c = new ClassAddControl();
        // GuiJin: unit price = sum / weight (weight 0 counts as 1), weight in grams, sum.
        Assert.Equal(new[] { "30.00", "3.00g", "90.0000" }, c.GuiJin(1, "全冠", "金"));
        Assert.Equal(new[] { "40.00", "0.00g", "40.0000" }, c.GuiJin(1, "全冠", "钯"));
        Assert.Equal(new string[3], c.GuiJin(1, "全冠", "银"));
        // QR text: CapQRCode + factory number + input time as Unix seconds, the time taken as UTC+8.
        Assert.Equal("http://q.cn/?a=1&MNO=F24050601&MTM=1714953600", c.UrlEwm(1));
        // Order 1 (ReDoKind 1, TryState 2) gives two states joined by a comma. IsFree = 1 alone
        // gives the free state, and an order with no flags gives an empty string.
        Assert.Equal("重做,试戴中", c.OrderState(1));
        Assert.Equal("免费", c.OrderState(2));
        Assert.Equal("", c.OrderState(3));
    }
}
