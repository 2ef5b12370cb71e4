/*
 * Each test drives SydeDex's designer window, or one of its print engines, against a freshly
 * created database. The window tests build a Designer with seed rows, set controls or call
 * handlers by reflection, and then check three things: the window's controls, the message-box
 * texts the helper collected, and the rows in tb_mb, tb_xmys and tb_paper. The print tests call
 * the page code directly on bitmaps drawn in millimetres and compare pixels or page settings.
 * Several tests touch process-wide state: ClassAddControl's static lists and MBid, regedit.xml
 * beside the runner, and the working directory. A test that depends on any of these sets it first,
 * and some restore it in finally.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

// SydeDex's designer window: papers, templates and their items, on a Drarolio.sql database; and
// its two print engines (ClassAddControl's card, GetFormwork's slips) on such templates.
public class DesignerTests
{
    /// <summary>
    /// Single throws when no item, or more than one, has the text. An assertion that wraps it is
    /// really checking that the menu holds the field exactly once; OfType never yields null.
    /// </summary>
    static ToolStripMenuItem Item(ToolStripMenuItem menu, string text) =>
        menu.DropDownItems.OfType<ToolStripMenuItem>().Single(i => i.Text == text);

    [Fact]
    public void WindowOpensWithPapersTemplatesAndFieldMenus()
    {
        // The seeded template is the only tb_mb row, so cmb_mb lists just it.
        using (var d = new Designer("open", "insert into tb_mb (mbname) values ('旧模板')"))
        {
            // The helper's timer records every modal form it answers, so an empty list means no
            // box opened while the window loaded.
            Assert.Empty(d.Messages);
            Assert.Equal(new object[] { "订单卡>100*150" }, d.Get<ComboBox>("cmd_zz").Items.Cast<object>());
            Assert.Equal(new object[] { "旧模板" }, d.Get<ComboBox>("cmb_mb").Items.Cast<object>());
            Assert.NotNull(Item(d.Get<ToolStripMenuItem>("QRDitem"), "订单编号"));
            Assert.NotNull(Item(d.Get<ToolStripMenuItem>("Hospitalitem"), "业务员"));
            Assert.NotNull(Item(d.Get<ToolStripMenuItem>("REDOitem"), "内返原因"));
            Assert.NotNull(Item(d.Get<ToolStripMenuItem>("WFDitem"), "外返备注"));
            Assert.NotNull(Item(d.Get<ToolStripMenuItem>("companyitem"), "公司名称"));
            // PapersComeFromTheListATypedSizeAndThePaperFile shows that a click on lab_dr imports
            // the paper file and hides it.
            Assert.True(d.Get<Label>("lab_dr").Visible);
        }
    }

    /// <summary>The canvas items (not PickBox's handles) by their text; barcode and rectangle by kind.</summary>
    static Dictionary<string, Control> Items(Designer d) =>
        d.Canvas.Controls.Cast<Control>().Where(c => c.Size != new Size(4, 4))
            .ToDictionary(c => c.Text.StartsWith("llII") ? "条形码" : c.Text == "" ? "矩形" : c.Text);

    /// <summary>Equal within tolerance, after scaling a by zoom.</summary>
    static bool Near(Rectangle a, Rectangle b, double zoom, int tolerance) =>
        new[] { a.X * zoom - b.X, a.Y * zoom - b.Y, a.Width * zoom - b.Width, a.Height * zoom - b.Height }.All(v => Math.Abs(v) <= tolerance);

    [Fact]
    public void TemplateWithEveryKindOfItemIsSavedReopenedAndDeleted()
    {
        using (var d = new Designer("save", "insert into tb_mb (mbname) values ('旧模板')"))
        {
            // Return in the name box runs the name check; lab_secssed shows its verdict. The
            // sender is passed as null because the handler is called directly.
            d.Get<TextBox>("txb_mbName").Text = "发货单";
            d.Call("txb_mbName_KeyDown", null, new KeyEventArgs(Keys.Return));
            Assert.Equal("模板名有效", d.Get<Label>("lab_secssed").Text);
            d.Get<ComboBox>("cmd_zz").SelectedItem = "订单卡>100*150";
            // The order of these adds fixes the indices used below. items[0] to items[2] are the
            // three fields, followed by the line, the rectangle (4), the barcode, the QR code and
            // the custom item (7).
            foreach (string field in new[] { "订单编号", "备注", "收模日期" })
                Item(d.Get<ToolStripMenuItem>("QRDitem"), field).PerformClick();
            foreach (string menu in new[] { "添加水平直线", "添加矩形", "条形码", "二维码", "自定义项目" })
                d.Get<ToolStripMenuItem>(menu + "ToolStripMenuItem").PerformClick();
            var items = d.Canvas.Controls.Cast<Control>().ToList();
            // Item i is moved by 19(i+1), 38(i+1) pixels, so the distances differ: item 0 by 19,
            // 38 and item 7 by 152, 304.
            for (int i = 0; i < items.Count; i++)
                Designer.Drag(items[i], 19 * i + 19, 38 * i + 38);
            // Resize drags the real PickBox corner, so the new size is the old one plus the
            // offset. 100 by 23 plus 10, 5 gives 110 by 28, and 100 by 50 plus 10, 10 gives 110 by
            // 60.
            Designer.Resize(items[1], 10, 5);           // 备注, 100 by 23
            Designer.Resize(items[4], 10, 10);          // the rectangle, 100 by 50
            Assert.Equal(new Size(110, 28), items[1].Size);
            Assert.Equal(new Size(110, 60), items[4].Size);
            d.Get<TextBox>("txb_crossH").Text = "15";   // barcode height and width in mm
            d.Get<TextBox>("txb_crossW").Text = "40";
            // Font, size, bold and the display name apply to the item picked last, so each Pick
            // must come before its settings.
            Designer.Pick(items[0]);                     // 订单编号: 黑体 8 pt bold, printed as 单号
            d.Get<ComboBox>("cmb_zt").SelectedItem = "黑体";
            d.Get<ComboBox>("cmb_ztsize").SelectedItem = "8";
            d.Get<CheckBox>("ckb_jc").Checked = true;
            d.Get<TextBox>("txb_othername").Text = "单号";
            // Enter sends '\r' to the key handler, as pressing Return in the box would.
            d.Enter("txb_othername", "txb_name_KeyPress");
            Designer.Pick(items[1]);                     // 备注 wraps, 收模日期 gets a format
            d.Get<ComboBox>("cmb_zt").SelectedItem = "宋体";
            d.Get<CheckBox>("chkIsNewLine").Checked = true;
            Designer.Pick(items[2]);
            d.Get<ComboBox>("cmb_timeLX").SelectedItem = "YYYY年MM月DD日";
            Designer.Pick(items[1]);                     // and 备注 picked again keeps its wrap
            Designer.Pick(items[7]);                     // the custom item's text
            d.Get<TextBox>("txb_othername").Text = "加急";
            d.Enter("txb_othername", "txb_name_KeyPress");
            // This snapshot is taken at 100% zoom. Items keys the controls by text, so two items
            // with the same key would make ToDictionary throw.
            var saved = Items(d).ToDictionary(p => p.Key, p => new { p.Value.Tag, p.Value.Bounds });
            d.Get<ComboBox>("cmb_bl").SelectedItem = "150%";
            // At 150% every checked item must be its saved bounds times 1.5, within 2 pixels; for
            // example, the 110 by 60 rectangle must become about 165 by 90.
            foreach (string kind in new[] { "备注", "line", "矩形", "条形码" })
                Assert.True(Near(saved[kind].Bounds, Items(d)[kind].Bounds, 1.5, 2), kind + Items(d)[kind].Bounds);
            // The save's confirmation is the last box answered.
            d.Click("btn_save");
            Assert.Equal("保存成功", d.Messages.Last());
            // Saved again after reopening, all but the custom item's placeholder size stay (a field's
            // display name goes back to 元素, the reopened label's kind mark; no printer reads it).
            const string rows = "select xmid, ztid, size, underline, x, y, bold, xmsizeh, xmsizew, isnewline, timeLX from tb_xmys where xmid <> -1 order by xmid";
            // This is the first save's rows, compared after the template is reopened and saved
            // again.
            string[] first = d.Rows(rows);
            // The rows show which xmid each field was saved under: 2 carries the display name 单号,
            // 6 the date format, and 8 the wrap flag.
            Assert.Equal(new[] { "2|单号|0|", "6|元素|0|YYYY年MM月DD日", "8|元素|1|" },
                d.Rows("select xmid, othername, isnewline, timeLX from tb_xmys where xmid in (2, 6, 8) order by xmid"));

            // Choosing the template in cmb_mb rebuilds the canvas from tb_xmys.
            d.Get<ComboBox>("cmb_mb").SelectedItem = "发货单";
            var reopened = Items(d);
            Assert.Equal(saved.Keys.OrderBy(k => k), reopened.Keys.OrderBy(k => k));
            foreach (var p in saved)
            {
                // Positions are kept in whole millimetres: up to 2 pixels of rounding.
                Assert.Equal(p.Value.Tag, reopened[p.Key].Tag);
                // The comparison uses zoom 1, so the reopened items must come back at their saved
                // 100% bounds although cmb_bl was left at 150%.
                Assert.True(Near(p.Value.Bounds, reopened[p.Key].Bounds, 1, 2), p.Key + reopened[p.Key].Bounds);
            }
            Assert.True(reopened["订单编号"].Font.Bold);
            // Picking the reopened item must load its saved font back into cmb_zt.
            Designer.Pick(reopened["订单编号"]);
            Assert.Equal("黑体", d.Get<ComboBox>("cmb_zt").SelectedItem);
            Assert.Contains("加急", reopened.Keys);
            // A second save must write the same rows as the first, so opening and saving loses
            // nothing in these columns.
            d.Click("btn_save");
            Assert.Equal(first, d.Rows(rows));

            d.Get<ComboBox>("cmb_mb").SelectedItem = "发货单";
            // The delete removes the template's items and leaves only the other template in the
            // list.
            d.Click("btnDEL");
            Assert.Empty(d.Rows("select * from tb_xmys"));
            Assert.Equal(new object[] { "旧模板" }, d.Get<ComboBox>("cmb_mb").Items.Cast<object>());
        }
    }

    [Fact]
    public void RenameReachesTheSelectedItemWhenAnotherControlIsFirst()
    {
        using (var d = new Designer("rename"))
        {
            d.Get<TextBox>("txb_mbName").Text = "发货单";
            d.Call("txb_mbName_KeyDown", null, new KeyEventArgs(Keys.Return));
            d.Get<ComboBox>("cmd_zz").SelectedItem = "订单卡>100*150";
            d.Get<ToolStripMenuItem>("自定义项目ToolStripMenuItem").PerformClick();
            d.Get<ToolStripMenuItem>("添加矩形ToolStripMenuItem").PerformClick();
            // The custom item is found by its placeholder text before it is renamed.
            Control custom = d.Canvas.Controls.OfType<Label>().Single(l => l.Text == "请在文本框中输入");
            Designer.Pick(custom);
            Designer.Pick(d.Canvas.Controls.OfType<PictureBox>().Single());   // its handles come first
            // After the two picks, Return in the name box must rename the custom label.
            d.Get<TextBox>("txb_othername").Text = "加急";
            d.Enter("txb_othername", "txb_name_KeyPress");
            Assert.Equal("加急", custom.Text);
            // No canvas control may take the new name as its AccessibleName.
            Assert.DoesNotContain(d.Canvas.Controls.Cast<Control>(), c => c.AccessibleName == "加急");
        }
    }

    [Fact]
    public void DeletingTheLastTemplateKeepsTheRulerAndAFailedDeleteIsShown()
    {
        // The seeded template's zzid points at the paper row, so opening it sizes the canvas
        // inside the ruler.
        using (var d = new Designer("delete", "insert into tb_mb (mbname, zzid) values ('工单', 1)"))
        {
            d.Get<ComboBox>("cmb_mb").SelectedItem = "工单";
            Panel ruler = d.Get<Panel>("pl_sz");
            Assert.Contains(d.Canvas, ruler.Controls.Cast<Control>());
            // The confirmation is answered with its default button. The list must hold exactly
            // that one text, so the delete shows no other box.
            d.Click("btnDEL");
            Assert.Equal(new[] { "是否确定删除？" }, d.Messages);
            Assert.Empty(d.Get<ComboBox>("cmb_mb").Items);
            Assert.Equal("", d.Get<TextBox>("txb_mbName").Text);
            // After the delete the ruler holds only its own three controls; the canvas is gone
            // from it.
            Assert.Equal(new[] { "btnLeft", "btnRight", "msp" }, ruler.Controls.Cast<Control>().Select(c => c.Name).OrderBy(n => n));

            // cmb_mb is empty now, so the typed name is the only thing naming the template to
            // delete.
            TestDatabase.Execute(d.Db, "insert into tb_mb (mbname, zzid) values ('新单', 1)");
            d.Get<TextBox>("txb_mbName").Text = "新单";
            // Dropping tb_xmys makes the delete fail. The box must name the table, and the typed
            // name must stay.
            TestDatabase.Execute(d.Db, "drop table tb_xmys");
            d.Click("btnDEL");
            Assert.Contains("tb_xmys", d.Messages.Last());
            Assert.Equal("新单", d.Get<TextBox>("txb_mbName").Text);
        }
    }

    [Fact]
    public void OpeningATemplateTypingAPaperAndImportingGiveTheirConnectionsBack()
    {
        using (var d = new Designer("connections",
            "insert into tb_mb (mbname, zzid, printcross, rowpicth) values ('工单', 1, 1, 1.5)",
            "insert into tb_xmys (xmid, ztid, size, underline, x, y, bold, mbid, xmsizeh, xmsizew, othername) values (2, '宋体', 12, 1, 10, 20, 1, 1, 0, 0, '单号')"))
        {
            string file = Path.GetTempFileName();
            // The import file is a paper line, then "////", a template line, "////" again, and
            // item lines. The item fields follow tb_xmys's columns in the seed insert without
            // mbid: xmid 2, ztid 宋体, size 12, underline 1, x 10, y 20, bold 1, xmsizeh 0, xmsizew
            // 0, othername 单号.
            File.WriteAllText(file, "订单卡>100*150\r\n////\r\n导入|1|1.5|||0|0\r\n////\r\n2|宋体|12|1|10|20|1|0|0|单号\r\n");
            var steps = new Dictionary<string, Action>
            {
                ["open"] = () => { d.Get<ComboBox>("cmb_mb").SelectedIndex = -1; d.Get<ComboBox>("cmb_mb").SelectedItem = "工单"; },
                ["paper"] = () => { d.Get<TextBox>("txb_zz").Text = "订单卡>100*150"; d.Enter("txb_zz", "txb_zz_KeyPress"); },
                ["import"] = () => d.Form.DRMB(file),
            };
            foreach (var step in steps)
            {
                // The count is taken only after one run, so connections the pool opens once are
                // not blamed on the step.
                step.Value();   // the first run may add connections to the pool
                int open = Designer.OpenConnections();
                step.Value();
                step.Value();
                // Two more runs must leave the count unchanged; a connection kept in use would add
                // one per run.
                Assert.True(open == Designer.OpenConnections(), step.Key + ": " + open + " open before, " + Designer.OpenConnections() + " after");
            }
            // Three runs of the import give three templates whose names end in 导入.
            Assert.Equal(3, d.Rows("select * from tb_mb where mbname like '%导入'").Length);
            // The only boxes allowed are the paper-size confirmations that the paper step raises.
            Assert.DoesNotContain(d.Messages, m => !m.StartsWith("确定设置纸张大小?"));
        }
    }

    [Fact]
    public void RulerMarkerFollowsTheMouseOnlyWhilePressed()
    {
        using (var d = new Designer("marker"))
        {
            Button right = d.Get<Button>("btnRight");
            // This is the handler count before any press, whatever the window joined at start.
            int wired = Designer.Handlers(right, "MouseMove");
            // Moves without a press must not add handlers.
            for (int i = 0; i < 3; i++)
                Designer.Raise(right, "OnMouseMove", Designer.At(i, 1));
            Designer.Raise(right, "OnMouseDown", Designer.At(3, 1));
            // A press adds one MouseMove handler, and the release takes it away again.
            Assert.Equal(wired + 1, Designer.Handlers(right, "MouseMove"));
            Designer.Raise(right, "OnMouseUp", Designer.At(3, 1));
            Assert.Equal(wired, Designer.Handlers(right, "MouseMove"));
            // There must be exactly one MouseDown handler, so no extra one was joined.
            Assert.Equal(1, Designer.Handlers(right, "MouseDown"));
        }
    }

    [Fact]
    public void PrintingGivesEachOrderItsOwnPageInOneJob()
    {
        // The page handler looks the order numbers up in heng9, the program's database.
        TestDatabase.Execute("heng9", "create table Mechanic (id int identity(1,1) primary key, FactureNo nvarchar(50))");
        // This is a new table, so these rows get ids 1 and 2, the ids placed in MidList below.
        TestDatabase.Execute("heng9", "insert into Mechanic (FactureNo) values ('A1')");
        TestDatabase.Execute("heng9", "insert into Mechanic (FactureNo) values ('A2')");
        using (var d = new Designer("print"))
        {
            PrintDocument doc = d.Form.PrintD;
            int jobs = 0, open = 0;
            var pages = new List<string>();
            // PreviewPrintController renders pages to images, so no printer is needed.
            doc.PrintController = new PreviewPrintController();
            doc.BeginPrint += (s, e) =>
            {
                jobs++;
                // A job begun while one is still open means the page handler started a print of
                // its own.
                if (open > 0) throw new InvalidOperationException("a print job started inside another");
                open++;
            };
            doc.EndPrint += (s, e) => open--;
            // Handlers run in the order they were added. This one is added after those the window
            // joined, so it reads the orderID set for the page just printed.
            doc.PrintPage += (s, e) => pages.Add(SydeDex.ClassAddControl.orderID);
            SydeDex.ClassAddControl.MidList.AddRange(new[] { "1", "2" });
            try
            {
                doc.Print();
            }
            finally
            {
                // MidList is static; clearing it keeps these ids from reaching later tests.
                SydeDex.ClassAddControl.MidList.Clear();
            }
            Assert.Empty(d.Messages);
            Assert.Equal(1, jobs);
            Assert.Equal(new[] { "A1", "A2" }, pages);
        }
    }

    [Fact]
    public void SettingsWrittenByWriteXmlAreReadBack()
    {
        // XMLRead is reached by name and reflection, so its fields and methods are used as they
        // stand.
        Type xml = typeof(SydeDex.FrmPrint).Assembly.GetType("SydeDex.XMLRead");
        string file = Path.GetTempFileName();
        File.WriteAllText(file, "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<item>\n  <isRemember /><username /><uPwd />\n" +
            "  <SName>old</SName>\n  <DBName>old</DBName>\n  <DBUser>old</DBUser>\n  <DBPass>old</DBPass>\n</item>\n");
        // These statics are the values writeXML is expected to write into the file.
        foreach (var v in new Dictionary<string, string> { ["isRemember"] = "true", ["server"] = "127.0.0.1,1433", ["database"] = "lab", ["Suid"] = "sa", ["Spwd"] = "123" })
            xml.GetField(v.Key).SetValue(null, v.Value);
        xml.GetMethod("writeXML").Invoke(Activator.CreateInstance(xml), new object[] { file });
        // isRemember is cleared, so the check below proves it was read back from the file and not
        // left in memory.
        xml.GetField("isRemember").SetValue(null, "");

        xml.GetMethod("xmlWAndR").Invoke(Activator.CreateInstance(xml), new object[] { file });
        // xmlWAndR builds SQLconn_str from the server, database, user and password it reads.
        Assert.Equal("server=127.0.0.1,1433;database=lab;uid=sa;pwd=123;", xml.GetField("SQLconn_str").GetValue(null));
        Assert.Equal("true", xml.GetField("isRemember").GetValue(null));
    }

    [Fact]
    public void ExportedTemplateImportsBesideTheOriginal()
    {
        using (var d = new Designer("export",
            "insert into tb_mb (mbname, zzid, printcross, rowpicth) values ('工单', 1, 1, 1.5)",
            "insert into tb_xmys (xmid, ztid, size, underline, x, y, bold, mbid, xmsizeh, xmsizew, othername) values (2, '宋体', 12, 1, 10, 20, 1, 1, 0, 0, '单号')",
            "insert into tb_xmys (xmid, x, y, mbid, xmsizeh, xmsizew) values (0, 30, 5, 1, 1.5, 80)",
            "insert into tb_xmys (xmid, ztid, x, y, mbid, xmsizeh, xmsizew) values (-2, 'Code 128', 40, 5, 1, 40, 15)"))
        {
            string file = Path.GetTempFileName();
            d.Get<ComboBox>("cmb_mb").SelectedItem = "工单";
            // The FileOk handlers are called directly with FileName set, so no dialog opens.
            d.Get<SaveFileDialog>("saveFileDialog1").FileName = file;
            d.Call("saveFileDialog1_FileOk", null, null);
            Assert.Equal("订单卡>100*150", File.ReadLines(file).First());
            // A file written where PrintCross is a bit column says True; the import takes both.
            File.WriteAllText(file + "2", File.ReadAllText(file).Replace("工单|1|", "工单|True|"));
            // DRMB imports without a box: the one message below comes from the dialog's handler.
            d.Form.DRMB(file + "2");
            d.Get<OpenFileDialog>("openFileDialog1").FileName = file;
            d.Call("openFileDialog1_FileOk", null, null);
            Assert.Equal("导入成功，请重新进入窗体", d.Messages.Single());
            // The dialog's import closes the window after its message.
            Assert.True(d.Form.IsDisposed);
            const string columns = "xmid, ztid, size, underline, x, y, bold, xmsizeh, xmsizew, othername";
            var rows = d.Query("select mbname, " + columns + " from tb_xmys ys join tb_mb mb on ys.mbid = mb.mbid order by mb.mbid, xmid")
                .Rows.Cast<System.Data.DataRow>().GroupBy(r => r[0], r => string.Join("|", r.ItemArray.Skip(1))).ToList();
            // Each import of 工单 prefixes x_ to the name: the first gives x_工单, and the second,
            // finding that taken, gives x_x_工单.
            Assert.Equal(new object[] { "工单", "x_工单", "x_x_工单" }, rows.Select(g => g.Key));
            // Every copy must hold the same item rows as the original.
            Assert.All(rows, g => Assert.Equal(rows[0], g.AsEnumerable()));
            // Both files yield printcross 1, so True was read as 1, and the row pitch and paper
            // carried over.
            Assert.Equal(3, d.Rows("select * from tb_mb where printcross = 1 and rowpicth = 1.5 and zzid = 1").Length);
        }
    }

    [Fact]
    public void PapersComeFromTheListATypedSizeAndThePaperFile()
    {
        string cwd = Environment.CurrentDirectory;
        // lab_dr reads 纸张.txt from the working directory, so the test writes it into a new empty
        // directory and restores the old one in finally.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "sydedex" + DateTime.Now.Ticks)).FullName;
        try
        {
            using (var d = new Designer("paper"))
            {
                d.Get<TextBox>("txb_mbName").Text = "卡片";
                d.Get<TextBox>("txb_zz").Text = "小卡>50*80";
                d.Enter("txb_zz", "txb_zz_KeyPress");
                Assert.Equal(new[] { "确定设置纸张大小?\n小卡>50*80" }, d.Messages);
                // The first number after > goes to the height and the second to the width: 50*80
                // is stored as width 80, height 50.
                Assert.Equal(new[] { "80|50" }, d.Rows("select zsizew, zsizeh from tb_paper where zzname = '小卡>50*80'"));
                Assert.Contains("小卡>50*80", d.Get<ComboBox>("cmd_zz").Items.Cast<string>());
                Size canvas = d.Canvas.Size;
                // The canvas keeps the paper's shape: 80 / 50 = 1.6, checked to one decimal place.
                Assert.Equal(1.6, (double)canvas.Width / canvas.Height, 1);

                File.WriteAllText("纸张.txt", "TEST>10*10\r\nA5>210*148\r\n");
                d.Click("lab_dr");
                Assert.False(d.Get<Label>("lab_dr").Visible);
                // Four rows: the listed paper, the one typed above, and the two from the file.
                Assert.Equal(4, d.Rows("select * from tb_paper").Length);
                // A5>210*148 gives height 210 and width 148, the same split as above.
                Assert.Equal(new[] { "148|210" }, d.Rows("select zsizew, zsizeh from tb_paper where zzname = 'A5>210*148'"));
            }
        }
        finally
        {
            Environment.CurrentDirectory = cwd;
        }
    }

    /// <summary>A white page drawn on in millimetres, a millimetre a pixel (25.4 dpi).</summary>
    static Bitmap Page(Action<Graphics> draw, int w, int h)
    {
        var b = new Bitmap(w, h);
        // At 25.4 dpi one pixel is one millimetre, so with PageUnit in millimetres a w by h page
        // is w by h pixels.
        b.SetResolution(25.4f, 25.4f);
        using (var g = Graphics.FromImage(b))
        {
            g.Clear(Color.White);
            g.PageUnit = GraphicsUnit.Millimeter;
            draw(g);
        }
        return b;
    }

    /// <summary>Same pixels in the box (mm), with some ink there.</summary>
    static bool Same(Bitmap a, Bitmap b, int x, int y, int w, int h)
    {
        bool ink = false;
        for (int i = x; i < x + w; i++)
            for (int j = y; j < y + h; j++)
            {
                if (a.GetPixel(i, j) != b.GetPixel(i, j)) return false;
                ink |= a.GetPixel(i, j).ToArgb() != Color.White.ToArgb();
            }
        // This is true only if every pixel matches and at least one is not white, so two blank
        // boxes never pass.
        return ink;
    }

    /// <summary>Two connections at most, waited for 2 s (regedit.xml's password ends the connection string).</summary>
    static void TwoConnections()
    {
        string regedit = Path.Combine(Application.StartupPath, "regedit.xml");
        // The extra keys are appended after the password, which ends the connection string. The
        // pool then holds two connections, and an open beyond them fails after two seconds. This
        // must run after TestDatabase.Create, which rewrites regedit.xml.
        File.WriteAllText(regedit, File.ReadAllText(regedit).Replace("<DBPass>123<", "<DBPass>123;Max Pool Size=2;Connect Timeout=2<"));
    }

    [Fact]
    public void CardSizesItsPaperPrintsTheLogoAndTimeAndPrintsAgain()
    {
        // Create comes before TwoConnections so that the pool limit is not written over.
        string db = TestDatabase.Create("card");
        TwoConnections();
        // 订单卡 (150 by 100 mm) with the logo at top 10, left 20, the print time below it, and an
        // order field, a product field, its chart and the company's name.
        TestDatabase.Execute(db, "insert into mechanic (FactureNo, HName) values ('F1', '和平医院')\n" +
            "insert into mdetail (MID, ToothKind, TPosition) values (1, '全冠', '21')\n" +
            "insert into tb_mb (mbname, zzid, timelx) values ('卡', 1, 'YYYY-MM-DD 0:00:00')\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (43, '宋体', 9, 10, 20, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (13, '宋体', 9, 40, 5, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (3, '宋体', 9, 50, 5, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (33, '宋体', 9, 60, 5, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (38, '宋体', 9, 60, 80, 1)\n" +
            "insert into tb_xmys (xmid, ztid, size, x, y, mbid) values (40, '宋体', 9, 80, 5, 1)");
        using (var logo = new MemoryStream())
        using (var con = new SqlConnection(TestDatabase.ConnectionString(db)))
        {
            using (var black = new Bitmap(20, 20))
            {
                using (var g = Graphics.FromImage(black)) g.Clear(Color.Black);
                black.Save(logo, ImageFormat.Png);
            }
            con.Open();
            // The logo is a 20 by 20 black PNG stored with the CapName row.
            var insert = new SqlCommand("insert into systemset (Kind, Value1, value3) values ('CapName', '华齿科技', @logo)", con);
            insert.Parameters.Add("@logo", System.Data.SqlDbType.Image).Value = logo.ToArray();
            insert.ExecuteNonQuery();
        }
        // These statics choose the template and the order that the page handler prints.
        SydeDex.ClassAddControl.MBid = 1;
        SydeDex.ClassAddControl.MidList = new List<string> { "1" };
        SydeDex.ClassAddControl.MidListCopy = new List<string> { "1" };
        var card = new SydeDex.ClassAddControl();
        card.my();
        bool more = true;
        Func<Bitmap> job = () => Page(g =>
        {
            // A fresh event is built on the test's millimetre page for every run, and HasMorePages
            // is kept for the check.
            var e = new PrintPageEventArgs(g, Rectangle.Empty, Rectangle.Empty, card.MyPrintD.DefaultPageSettings);
            card.MyPrintD_PrintPage(card.MyPrintD, e);
            more = e.HasMorePages;
        }, 150, 100);
        // There are three runs against the two-connection pool. Each must be one page with the
        // logo at left 25, top 15, five millimetres into it from its corner at left 20, top 10,
        // and must leave MidListCopy as it was, ready to print again.
        for (int i = 0; i < 3; i++)
        {
            Bitmap page = job();
            Assert.False(more);
            Assert.Equal(Color.Black.ToArgb(), page.GetPixel(25, 15).ToArgb());
            Assert.Equal(new[] { "1" }, SydeDex.ClassAddControl.MidListCopy);
        }
        // Without a printer Mono's getter throws; the field holds what the page set: 150 by 100 mm
        // in hundredths of an inch.
        var paper = (PaperSize)typeof(PageSettings).GetField("paperSize", BindingFlags.NonPublic | BindingFlags.Instance)
            .GetValue(card.MyPrintD.DefaultPageSettings);
        // 150 mm is 5.906 inches and 100 mm is 3.937 inches, which round to 591 and 394
        // hundredths.
        Assert.Equal(new[] { 591, 394 }, new[] { paper.Width, paper.Height });
        string time = (string)typeof(SydeDex.ClassAddControl).GetMethod("timelx", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(card, null);
        // With timelx 'YYYY-MM-DD 0:00:00' the time must begin with today's short date and a
        // space.
        Assert.StartsWith(DateTime.Now.ToShortDateString() + " ", time);
    }

    [Fact]
    public void SlipsPrintFormattedDatesAndTheAmountInWordsAndGiveBackTheirConnections()
    {
        string db = TestDatabase.Create("slip");
        // As in the card test, TwoConnections must follow Create.
        TwoConnections();
        // 收模日期, 大写金额, 内返时间 and the company's name and phone in 宋体 9 at (top, left);
        // a box, a barcode and a QR code at the bottom.
        string sql = "insert into tb_mb (mbname, zzid, timelx) values ('单', 1, 'YYYY/MM/DD')\n" +
            "insert into systemset (Kind, Value1) values ('CapName', '华齿科技')\n" +
            "insert into systemset (Kind, Value1) values ('CapTel', '0755-1')\n" +
            "insert into tb_xmys (xmid, x, y, mbid, xmsizeh, xmsizew) values (1, 86, 5, 1, 10, 20)\n" +
            "insert into tb_xmys (xmid, ztid, x, y, mbid, xmsizeh, xmsizew) values (-2, 'Code 128', 86, 40, 1, 10, 40)\n" +
            "insert into tb_xmys (xmid, x, y, mbid) values (66, 86, 100, 1)\n";
        // Each pair is an xmid and a top. tb_xmys's x column holds the top and y the left, as the
        // expected page's DrawString at 5, 5 + 16 * i shows, so the five fields sit 16 mm apart at
        // left 5.
        foreach (var i in new[] { (6, 5), (16, 21), (50, 37), (40, 53), (41, 69) })
            sql += $"insert into tb_xmys (xmid, ztid, size, x, y, mbid) values ({i.Item1}, '宋体', 9, {i.Item2}, 5, 1)\n";
        TestDatabase.Execute(db, sql);
        var order = new SydeDex.PrintOrderModel();
        Func<Action<SydeDex.GetMBModel>, Bitmap> slip = print =>
        {
            // Dates not on the template may be empty, as for an order not yet finished.
            order.OrderId = "F24050601"; order.AcceptDate = "2024-05-06 09:00"; order.AllCount = "360";
            order.FinishDateTime = ""; order.PlanDateTime = ""; order.Sendtime = ""; order.DXprice = "";
            // The order fields are reset on every call, so both slips print from the same values.
            return Page(g => print(new SydeDex.GetMBModel { Mbid = 1, gpi = g }), 150, 100);
        };
        // The two slips differ only in the third model, which supplies the internal return date
        // only on the second slip.
        var direct = slip(m => new SydeDex.GetFormwork().OrderDirect(m, order, new DentalLibrary.PrintRedoModel()));
        var inside = slip(m => new SydeDex.GetFormwork().OrderDirect(m, order, new SydeDex.PrintInternalModel { InternalDateTime = "2024-05-10" }));
        var expected = Page(g =>
        {
            var f = new Font("宋体", 9);
            // These are the texts the template should produce, in order of top: the accept date in
            // the template's format, 360 in words, the internal date, the company's name and its
            // phone.
            string[] texts = { "2024/05/06", DentalLibrary.DXzh.NumGetStr(360), "2024/05/10", "华齿科技", "0755-1" };
            for (int i = 0; i < texts.Length; i++)
                g.DrawString(texts[i], f, Brushes.Black, 5, 5 + 16 * i);
        }, 150, 100);
        // Top 37 holds 内返时间, which is compared on the internal slip only.
        foreach (int top in new[] { 5, 21, 53, 69 })
        {
            Assert.True(Same(direct, expected, 5, top, 60, 14), "direct slip, top " + top);
            Assert.True(Same(inside, expected, 5, top, 60, 14), "internal slip, top " + top);
        }
        Assert.True(Same(inside, expected, 5, 37, 60, 14), "内返时间");
    }
}
