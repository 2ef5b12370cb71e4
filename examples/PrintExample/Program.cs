// Example caller of DentalLibrary's card printing: prints an order through ClassAddControl on the
// template 打印示例 (demo-card.sql) into card-1.png, card-2.png … and draws the order's tooth chart
// (ToothPosition) into teeth.png, in the current folder.
// Usage: PrintExample [server] [database] [user] [password] [order id]
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using DentalLibrary;
using DentalLibrary.print;

static class Program
{
    const int Scale = 4; // pixels a millimetre in the PNG

    static void Main(string[] args)
    {
        // ClassSQL and ClassAddControl.my() connect with the settings in regedit.xml beside the program.
        string file = Path.Combine(Application.StartupPath, "regedit.xml");
        var settings = new XmlDocument();
        settings.Load(file);
        string[] names = { "SName", "DBName", "DBUser", "DBPass" }, defaults = { "127.0.0.1,1433", "heng9", "sa", "123" };
        for (int i = 0; i < names.Length; i++)
            settings.DocumentElement[names[i]].InnerText = args.Length > i ? args[i] : defaults[i];
        settings.Save(file);

        var sql = new ClassSQL();
        ClassAddControl.MBid = Convert.ToInt32(sql.GetFirst("select mbid from tb_mb where mbname = '打印示例'"));
        string mid = args.Length > 4 ? args[4] : sql.GetFirst("select min(id) from mechanic");
        string paper = " from v_dy where mbid = " + ClassAddControl.MBid;
        float width = Convert.ToSingle(sql.GetFirst("select top 1 zsizew" + paper)), height = Convert.ToSingle(sql.GetFirst("select top 1 zsizeh" + paper));

        var card = new ClassAddControl { ishaveprice = 1 };
        card.MidList.Add(mid);
        card.MidListCopy.Add(mid);
        card.my();
        // PrintDocument.Print() would hand PrintPage the printer's page; this hands it a bitmap of the
        // paper. At 25.4 dpi a millimetre is a pixel before scaling, so text lands where the template
        // puts it also where libgdiplus ignores PageUnit in DrawString (see the README).
        bool more = true;
        for (int n = 1; more; n++)
            using (var page = new Bitmap((int)(width * Scale), (int)(height * Scale)))
            {
                page.SetResolution(25.4f, 25.4f);
                using (Graphics g = Graphics.FromImage(page))
                {
                    g.Clear(Color.White);
                    g.ScaleTransform(Scale, Scale);
                    g.InterpolationMode = InterpolationMode.NearestNeighbor; // sharp bars and modules
                    var e = new PrintPageEventArgs(g, Rectangle.Empty, Rectangle.Empty, card.MyPrintD.DefaultPageSettings);
                    card.MyPrintD_PrintPage(card.MyPrintD, e);
                    more = e.HasMorePages;
                }
                page.Save("card-" + n + ".png", ImageFormat.Png);
                Console.WriteLine("card-" + n + ".png: order " + mid + " on template " + ClassAddControl.MBid);
            }

        // Tooth codes joined by '/'; lost teeth, in red, must be among them (as the card merges them).
        string lost = sql.GetFirst("select start from BridgeAndLost where kind = 1 and mid = " + mid, 1);
        lost = lost == "0" ? "" : lost.Replace(',', '/');
        string teeth = string.Join("/", sql.GetFirst("select TPosition from mdetail where mid = " + mid, 1).Split(',')
            .Concat(lost.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries)).Distinct().OrderBy(t => t));
        using (var chart = new Bitmap(180 * Scale, 30 * Scale))
        {
            using (Graphics g = Graphics.FromImage(chart))
            {
                g.Clear(Color.White);
                new ToothPosition().drawToothPosition(teeth, lost, 0, 0, Scale, g);
            }
            chart.Save("teeth.png", ImageFormat.Png);
        }
        Console.WriteLine("teeth.png: " + teeth + (lost == "" ? "" : ", lost " + lost));
    }
}
