/*
 * Prints dental-lab order cards on a System.Drawing PrintDocument, laying out each page from a
 * template whose fields, positions and fonts come from the v_dy view and the tb_mb table for the
 * template number in MBid. my() loads the connection string from regedit.xml, sizes the paper and
 * attaches MyPrintD_PrintPage. Each PrintPage event takes the first order ID in MidList, splits
 * that order's product categories (toothkind) into slices of a template-set size and passes one
 * slice to print. print walks the template fields, resolves each Table.Column binding with its own
 * SQL query and draws text, barcodes, QR codes, boxes, lines or a tooth chart through Mdetail.
 * Instance fields such as prokind, allnum, time and the four lost-tooth lists carry state between
 * these calls, so the order in which fields and pages are drawn affects what is printed.
 */
using System;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Printing;
using System.Data;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using SydeDex;
using System.Drawing.Imaging;
namespace DentalLibrary
{
    /// <summary>
    /// All per-job state is kept in instance fields, so MidList, time, prokind, allnum and
    /// newPross-related choices are shared by every page this instance prints; the static fields
    /// (MBid, RowPicth, NowOperator, printername) are shared by all instances.
    /// </summary>
    public class ClassAddControl 
    {
        /// <summary>
        /// Database helper through which this class runs its queries (gettable, getDt, GetFirst,
        /// getsqlcom, GetSumPos); after reading a gettable reader the code here usually closes it
        /// and calls con_close before moving on.
        /// </summary>
        ClassSQL classsql = new ClassSQL();
        /// <summary>
        /// Template number that selects rows in tb_mb and v_dy. It is static, so every instance
        /// prints with the same template, and my() has to run again after it changes so that MBlx,
        /// sendTimeStyle and the paper size follow the new template.
        /// </summary>
        public static int MBid = 13;
        /// <summary>
        /// Line-spacing multiplier for multi-row fields: row j is drawn at P + (font height + 1.75)
        /// * RowPicth * j. PrintPage replaces it with tb_mb.rowpicth whenever that value is not
        /// blank. Example: a 4 mm font and RowPicth 1.5 put row 2 at P + (4 + 1.75) * 1.5 * 2 = P +
        /// 17.25.
        /// </summary>
        public static float RowPicth = 1.5f;
        /// <summary>
        /// Printed by the operator field and used as the othername key when an employ field is
        /// looked up.
        /// </summary>
        public static string NowOperator = "操作员";
        public static int MID = 1;
        /// <summary>
        /// When not empty, my() points MyPrintD at this printer name; an empty value leaves the
        /// document's default printer in place.
        /// </summary>
        public static string printername = "";
        /// <summary>
        /// Queue of order IDs held as strings. PrintPage works on MidList[0], and print and several
        /// helpers read that same element, so the first entry is the order being printed until all
        /// its cards are done and PrintPage removes it.
        /// </summary>
        public List<String> MidList = new List<string>();
        /// <summary>
        /// Snapshot used to refill MidList once the queue has been emptied, so the same document
        /// can be printed again without rebuilding the list.
        /// </summary>
        public List<String> MidListCopy = new List<string>();
        /// <summary>
        /// Barcode encoder reused for every barcode field; PrintPage sets it to CODE128 at the
        /// start of each page.
        /// </summary>
        BarcodeLib.Barcode bar = new BarcodeLib.Barcode();
        /// <summary>
        /// QR encoder reused for every QR field; print sets mode, error correction, version and
        /// scale right before each encode, so no setting carries over from an earlier field.
        /// </summary>
        ThoughtWorks.QRCode.Codec.QRCodeEncoder qrenCoder = new ThoughtWorks.QRCode.Codec.QRCodeEncoder();
        /// <summary>
        /// When MBlx is 1 and this list is not empty, PrintPage keeps only the categories named
        /// here.
        /// </summary>
        public List<string> HaveToothKind = new List<string>();
        /// <summary>
        /// Layout code from ProductSet, stored by the 产品名称 and Product.OtherName fields and read
        /// later by the 颜色 field. It starts empty; after a code such as "25" it holds the remainder
        /// "5", so the colour branch sees whatever the last such field left, possibly from an
        /// earlier card.
        /// </summary>
        private string prokind = "";
        public PrintDocument MyPrintD = new PrintDocument();
        //是否打印价格
        public int ISprice;
        /// <summary>
        /// Copied into ISprice at the start of each page when the template row is found; an ISprice
        /// of 1 lets the 单价, 小计, heji and dxprice fields print.
        /// </summary>
        public int ishaveprice;
        //模版类型 送模时间样式
        private int MBlx;
        /// <summary>
        /// Read by my(); when it is 1, a sendtime field on an order for which isFinised returns
        /// true prints the current time instead of the stored value.
        /// </summary>
        private int sendTimeStyle;
        //四个象限的缺失牙位
        private List<string> firstlost = new List<string>();
        private List<string> secondlost = new List<string>();
        private List<string> thirdlost = new List<string>();
        private List<string> fourthlost = new List<string>();
        private string toothnumber = "0";

        [DllImport("gdi32.dll")]
        public static extern int SetTextCharacterExtra(IntPtr hdc, int nCharExtra);

        //禁用关闭按钮
        private const int MF_BYPOSITION = 0X400;
        /// <summary>
        /// Combined with MF_BYPOSITION in DisableCloseButton so that RemoveMenu reads its position
        /// argument as a zero-based index into the menu.
        /// </summary>
        private const int MF_DISABLED = 0X2;
        [DllImport("user32")]
        private static extern int GetSystemMenu(int hwnd, int bRevert);
        [DllImport("User32")]
        private static extern int GetMenuItemCount(int hMenu);
        [DllImport("User32")]
        private static extern int RemoveMenu(int hMenu, int nPosition, int wFlags);
        [DllImport("User32")]
        private static extern int DrawMenuBar(int hwnd);

        //SQL文本值转义
        private static string SqlText(string value)
        {
            // Doubles each single quote so a value can sit inside a quoted SQL literal; null
            // becomes an empty string. Example: a'b becomes a''b.
            return value == null ? "" : value.Replace("'", "''");
        }

        #region 自定义打印时间显示
        /// <summary>
        /// Formats a date with the pattern stored in tb_mb.timelx for the current template. Callers
        /// pass one fixed far-future sentinel value when they want the current clock, and each
        /// pattern branch tests for it before formatting. With no template row the result is
        /// today's short date; a blank or unrecognised pattern leaves the single-space default.
        /// </summary>
        private string timelx(DateTime stime)
        {

            string ss = " ";
            string sql = "select timelx from tb_mb where mbid='" + MBid + "'";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                reader.Read();
                if (Convert.ToString(reader[0]).Trim() != "")
                {
                    switch (reader[0].ToString())
                    {
                        case "YYYY-MM-DD":
                            // The sentinel means print the current date; any other value is shown
                            // as its own date in the current culture's short format.
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.ToShortDateString();
                                break;
                            }
                            ss = stime.Date.ToShortDateString();
                            break;
                        case "YYYY-MM-DD 0:00:00":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString();
                                break;
                            }
                            // ToString uses the current culture's date and time layout, not the
                            // literal pattern text.
                            ss = stime.ToString();
                            break;
                        // Example: month 3 and day 7 give "03-07-" followed by the four-digit
                        // year.
                        case "MM-DD-YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Month.ToString()) + "-" + OneToTwo(DateTime.Now.Day.ToString()) + "-" + DateTime.Now.Year;
                                break;
                            }
                            ss = OneToTwo(stime.Month.ToString()) + "-" + OneToTwo(stime.Day.ToString()) + "-" + stime.Year;
                            break;
                        case "YYYY-MM":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.Year + "-" + OneToTwo(DateTime.Now.Month.ToString());
                                break;
                            }
                            ss = stime.Year + "-" + OneToTwo(stime.Month.ToString());
                            break;
                        case "MM-DD":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Month.ToString()) + "-" + OneToTwo(DateTime.Now.Day.ToString());
                                break;
                            }
                            ss = OneToTwo(stime.Month.ToString()) + "-" + OneToTwo(stime.Day.ToString());
                            break;
                        case "YYYY/MM/DD":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.Year + "/" + OneToTwo(DateTime.Now.Month.ToString()) + "/" + OneToTwo(DateTime.Now.Day.ToString());
                                break;
                            }
                            ss = stime.Year + "/" + OneToTwo(stime.Month.ToString()) + "/" + OneToTwo(stime.Day.ToString());
                            break;
                        // Unlike the other numeric patterns, month and day are not zero-padded
                        // here, so month 3 and day 7 print as 3月7日 after the year.
                        case "YYYY年MM月DD日":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.Year + "年" + DateTime.Now.Month + "月" + DateTime.Now.Day + "日";
                                break;
                            }
                            ss = stime.Year + "年" + stime.Month + "月" + stime.Day + "日";
                            break;
                        case "MM/DD/YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Month.ToString()) + "/" + OneToTwo(DateTime.Now.Day.ToString()) + "/" + DateTime.Now.Year;
                                break;
                            }
                            ss = OneToTwo(stime.Month.ToString()) + "/" + OneToTwo(stime.Day.ToString()) + "/" + stime.Year;
                            break;
                        case "DD/MM/YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Day.ToString()) + "/" + OneToTwo(DateTime.Now.Month.ToString()) + "/" + DateTime.Now.Year;
                                break;
                            }
                            ss = OneToTwo(stime.Day.ToString()) + "/" + OneToTwo(stime.Month.ToString()) + "/" + stime.Year;
                            break;
                        case "DD-MM-YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Day.ToString()) + "-" + OneToTwo(DateTime.Now.Month.ToString()) + "-" + DateTime.Now.Year;
                                break;
                            }
                            ss = OneToTwo(stime.Day.ToString()) + "-" + OneToTwo(stime.Month.ToString()) + "-" + stime.Year;
                            break;
                        // CtoEn supplies the English month abbreviation; for example month 9 gives
                        // Sept.
                        case "DD-英文月份-YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Day.ToString()) + "-" + CtoEn(DateTime.Now.Month) + "-" + DateTime.Now.Year;
                                break;
                            }
                            ss = OneToTwo(stime.Day.ToString()) + "-" + CtoEn(stime.Month) + "-" + stime.Year;
                            break;
                        case "DD/英文月份/YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = OneToTwo(DateTime.Now.Day.ToString()) + "/" + CtoEn(DateTime.Now.Month) + "/" + DateTime.Now.Year;
                                break;
                            }
                            ss = OneToTwo(stime.Day.ToString()) + "/" + CtoEn(stime.Month) + "/" + stime.Year;
                            break;
                        case "英文月份/DD/YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = CtoEn(DateTime.Now.Month) + "/" + OneToTwo(DateTime.Now.Day.ToString()) + "/" + DateTime.Now.Year;
                                break;
                            }
                            ss = CtoEn(stime.Month) + "/" + OneToTwo(stime.Day.ToString()) + "/" + stime.Year;
                            break;
                        case "英文月份-DD-YYYY":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = CtoEn(DateTime.Now.Month) + "-" + OneToTwo(DateTime.Now.Day.ToString()) + "-" + DateTime.Now.Year;
                                break;
                            }
                            ss = CtoEn(stime.Month) + "-" + OneToTwo(stime.Day.ToString()) + "-" + stime.Year;
                            break;
                        // Year is an int, but adding it to the padded strings concatenates text,
                        // so the result is the year followed by two-digit month and day.
                        case "YYYYMMDD":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.Year+OneToTwo(DateTime.Now.Month.ToString())+OneToTwo(DateTime.Now.Day.ToString());
                                break;
                            }
                            ss = stime.Year + OneToTwo(stime.Month.ToString()) + OneToTwo(stime.Day.ToString());
                            break;
                        // Substring(2) keeps the last two digits of a four-digit year.
                        case "YYMMDD":
                            if (stime == Convert.ToDateTime("9888-12-12 15:15:15"))
                            {
                                ss = DateTime.Now.Year.ToString().Substring(2) + OneToTwo(DateTime.Now.Month.ToString()) + OneToTwo(DateTime.Now.Day.ToString());
                                break;
                            }
                            ss = stime.Year.ToString().Substring(2) + OneToTwo(stime.Month.ToString()) + OneToTwo(stime.Day.ToString());
                            break;
                        default:
                            break;
                    }
                }

            }

            else
            {
                // No template row: falls back to today's short date whatever value was passed in.
                ss = DateTime.Now.ToShortDateString();

            }
            return ss;
            #endregion
        }
        /// <summary>
        /// Left-pads a one-character number with 0, so "7" becomes "07"; longer strings pass
        /// through unchanged.
        /// </summary>
        private string OneToTwo(string one)
        {
            if (one.Length == 1)
            {
                return "0" + one;
            }
            return one;
        }
        /// <summary>
        /// Maps a month number to an English abbreviation through a 13-slot table whose slot 0 is a
        /// placeholder; months 1 to 12 are valid and any other index throws
        /// IndexOutOfRangeException.
        /// </summary>
        internal static string CtoEn(int M)
        {
            string[] aaa = new string[13] { "0", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sept", "Oct", "Nov", "Dec" };
            return aaa[M];
        }
        /// <summary>
        /// 初始化打印控件
        /// </summary>
        public void my()
        {
            // Builds a fresh document on every call, so a handler attached to an earlier document
            // is not carried over and the PrintPage handler below is attached once to this one.
            MyPrintD = new PrintDocument();
            XMLRead regedit = new XMLRead();
            // regedit.xml beside the executable supplies the connection string, which is copied
            // into ClassSQL before the first query; my() therefore has to run before anything is
            // printed.
            regedit.xmlWAndR(Application.StartupPath + "/regedit.xml");
            ClassSQL.M_str_sqlcon = XMLRead.SQLconn_str;
            // The page size in millimetres is taken from the first field row of the template.
            SqlDataReader reader = classsql.gettable("select top 1 ZSIZEH,ZSIZEW from v_dy where MBID='" + MBid + "'");

            if (reader.HasRows)
            {
                reader.Read();
                int printDirection = 0;
                // Converts millimetres to hundredths of an inch, the unit PaperSize uses, and adds
                // one. Example: 210 mm gives 210 / 25.4 * 100 = 826.77, rounded to 827, then 828.
                int W = System.Convert.ToInt32((System.Convert.ToSingle(reader["zsizew"]) / 25.4) * 100) + 1; //得到mbsizeww
                int H = System.Convert.ToInt32((System.Convert.ToSingle(reader["zsizeh"]) / 25.4) * 100) + 1; //得到mbsizehh
                DataTable dt = new DataTable();
                // Template kind, send-time style and orientation are kept in fields, so they
                // change only when my() runs again; nulls read as 0.
                dt = classsql.getDt("select isnull(mblx,0) mblx ,isnull(sendtimestyle,0) sendtimestyle, isnull(PrintDirection,0) PrintDirection from tb_mb where mbid=" + MBid);
                if (dt.Rows.Count > 0)
                {
                    MBlx = System.Convert.ToInt16(dt.Rows[0]["mblx"]);
                    sendTimeStyle = System.Convert.ToInt16(dt.Rows[0]["sendtimestyle"]);
                    printDirection = System.Convert.ToInt16(dt.Rows[0]["PrintDirection"]);
                }
                // Landscape only flips the orientation; the custom W by H paper size is applied in
                // the portrait branch alone.
                if (printDirection == 1)
                {
                    MyPrintD.DefaultPageSettings.Landscape = true;//横向打印
                }
                else
                {
                    PaperSize sz = new PaperSize("Custom Size", W, H);    //打印机上纸的大小
                    sz.RawKind = 256;
                    MyPrintD.DefaultPageSettings.PaperSize = sz;      //控件打印机
                    MyPrintD.DefaultPageSettings.Landscape = false;  //纵向打印
                }
            }
            if (printername != "")
            {
                MyPrintD.PrinterSettings.PrinterName = printername;
            }
            MyPrintD.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(MyPrintD_PrintPage);
        }

        //小分类集合
        public List<string> products;
        //小分类每个模版打印几个
        public List<string> pros;   //假设牙位3,最后一个模版只有一个牙位就打印一个
        //打印次数
        int time = 0;

        //生成打印页面
        public void MyPrintD_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // Each PrintPage event draws at most one card, because the while loop below ends in
            // break on every path. The counter in time walks through slices of the first order's
            // categories, and the order leaves the queue only after its last slice has been
            // printed.
            try
            {
                DataSet ds = new DataSet();
                int dpi = System.Convert.ToInt32(e.Graphics.DpiY);//获取打印页面的dpi                
                //设置条形码属性
                bar.EncodedType = BarcodeLib.TYPE.CODE128;
                // Row pitch and the price flag are refreshed from the template on every page,
                // before any field is drawn.
                string sql = "select Isnull(rowpicth,0) from tb_mb where mbid='" + MBid.ToString() + "'";
                SqlDataReader reader = classsql.gettable(sql);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]) != "")
                    {
                        RowPicth = Convert.ToSingle(reader[0]);
                    }
                    //报价单 报修单不要价格
                    ISprice = ishaveprice;
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
                //获得当前模版的绑定字段有多少个
                ds = classsql.getDataSet("select * from v_dy where mbid=" + MBid.ToString() + " order by XMNAME", "v_dy");
                int row = ds.Tables[0].Rows.Count;
                int column = ds.Tables[0].Columns.Count;
                //保存绑定数据表
                if (row > 0)
                {
                    // Copies every cell to strings so print can index a field by column number: 1
                    // field name, 2 Table.Column binding, 3 and 4 font name and size, 5 and 8
                    // underline and bold flags, 6 and 7 vertical and horizontal position, 9 and 10
                    // size values, 13 custom text.
                    string[][] drawstr = new string[row][];
                    for (int i = 0; i < row; i++)
                    {
                        drawstr[i] = new string[column];
                        for (int j = 0; j < column; j++)
                        {
                            drawstr[i][j] = Convert.ToString(ds.Tables[0].Rows[i][j]);
                        }
                    }
                    // From here on all template coordinates and sizes are taken as millimetres.
                    e.Graphics.PageUnit = GraphicsUnit.Millimeter;
                    String sqlstr = "";//初始化模版绑定
                    while (MidList.Count>0)
                    {
                        //如果是B版本的 定价 实价 都为不显示价格  而且没把金额清0
                        bool printprice = isprintpriced(Convert.ToInt32(MidList[0]));

                        #region kkkk
                        //产品名称任务字段小分类的实现
                        //第一步:得到打印的模版
                        Graphics g = e.Graphics;
                        DataTable dtTooth = new DataTable();
                        //小分类名
                        dtTooth = classsql.getDt("select distinct toothkind from mdetail where mid=" + Convert.ToInt32(MidList[0]) + " ");
                        products = new List<string>();
                        for (int i = 0; i < dtTooth.Rows.Count; i++)
                        {
                            products.Add(dtTooth.Rows[i][0].ToString());
                        }
                        //如果不是小分类打印隐藏不打印相应小分类           
                        if (MBlx == 1)
                        {

                            #region 根据产品维护中隐藏的小分类将集合中对应小分类删除的过程
                            List<string> ProNotInProS = new List<string>();
                            // Drops categories that the order's hospital has listed in
                            // ProductNotCard.
                            ProNotInProS = NotInCard(Convert.ToInt32(MidList[0]));
                            for (int h = 0; h < ProNotInProS.Count; h++)
                            {
                                products.Remove(ProNotInProS[h]);
                            }
                            #endregion

                            #region 可打印产品toothkind选中的情况
                            // Keeps only names present in HaveToothKind; after a removal, i--
                            // cancels the following i++ so the element that slid into slot i is
                            // also checked. Example: [A,B,C] with HaveToothKind [C] removes A,
                            // then B, leaving [C].
                            if (HaveToothKind.Count > 0)
                            {
                                Int32 i = 0;
                                while (i < products.Count)
                                {
                                    if (i >= products.Count)
                                    {
                                        break;
                                    }
                                    if (HaveToothKind.IndexOf(products[i]) < 0)
                                    {
                                        products.Remove(products[i]);
                                        i--;
                                    }
                                    i++;
                                }
                            }
                            #endregion
                        }

                        //第二步:打印模版的设计信息上的小分类有几个
                        int proNum = HowManytooth(MBid);
                        int proSumNum = products.Count;//总的小分类数
                        // When the template sets no per-page limit, all categories go on one page.
                        // An order with no categories then prints no card, as under a limit.
                        if (proNum == 0)
                        {
                            proNum = Math.Max(products.Count, 1);
                        }
                        int mbnum = 0; //没有小分类的模版只打印一个
                        // Ceiling division gives the number of cards for the order. Example: 7
                        // categories at 3 per card give 7 / 3 + 1 = 3 cards; 6 categories give
                        // exactly 2.
                        if (proSumNum % proNum != 0)
                        {
                            mbnum = proSumNum / proNum + 1;
                        }
                        else
                        {
                            mbnum = proSumNum / proNum;
                        }
                        if (time < mbnum)
                        {
                            // Card number time takes categories starting at proNum * time; the
                            // last card takes whatever remains. With 7 categories and 3 per card
                            // the ranges are (0,3), (3,3) and then (6,1).
                            pros = new List<string>(products);
                            if (time != mbnum - 1)
                            {
                                pros = pros.GetRange(proNum * time, proNum);
                            }
                            else
                            {
                                pros = pros.GetRange(proNum * time, pros.Count - proNum * time);
                            }
                            //每个产品小分类打印的内容
                            print(e, row, drawstr, sqlstr, printprice, g, pros);
                            // The counter advances and another page is requested after every card;
                            // the block below clears the request only when the whole queue is
                            // finished.
                            time++;
                            e.HasMorePages = true;
                        }
                        if (time >= mbnum)
                        {
                            // After the order's last card it is removed and the counter reset. If
                            // the queue is now empty it is refilled from MidListCopy so the job
                            // can run again, and printing stops; otherwise the next event starts
                            // the next order.
                            MidList.RemoveAt(0);
                            time = 0;
                            if (MidList.Count <= 0)
                            {
                                MidList = new List<string>(MidListCopy);
                                e.HasMorePages = false;
                                break;
                            }
                            e.HasMorePages = true;
                            break;
                        }
                        // Reached after a card that was not the order's last, ending this event
                        // with HasMorePages already set to true.
                        break;

                        #endregion                                              
                    }
                }
            }
            catch (Exception error)
            {
                // An exception anywhere ends this page's drawing with a message box; HasMorePages
                // keeps whatever value it had when the error occurred.
                MessageBox.Show(error.ToString());
            }
        }
        ///////////////////
        private void print(PrintPageEventArgs e, int row, string[][] drawstr, string sqlstr, bool printprice, Graphics g, List<string> pross)
        {
            //没有小分类的模板就打印一个 或者产品小分类勾选了牙位或者toothkind就需要分类打印

            List<string> newPross = new List<string>(pross);
            // newPross is shared by all template fields of this card: the 产品名称 field inserts each
            // category's material after it and the TeethName field appends redo tooth names, so
            // quantity, price, colour and chart fields drawn later also iterate over those
            // entries. Each field runs in its own try, so a failure is reported with its row index
            // and the next field still prints.
            for (int i = 0; i < row; i++)
            {
                try
                {
                    // The order's FactureNo is read again for every field over a new connection;
                    // it feeds the barcode and the orderid field.
                    SqlConnection con = new SqlConnection(ClassSQL.M_str_sqlcon);
                    string sql = " select factureno from mechanic where id='" + Convert.ToInt32(MidList[0]) + "'";
                    SqlCommand com = new SqlCommand(sql, con);
                    con.Open();
                    string SM_FactureNo = (string)com.ExecuteScalar();
                    con.Close();
                    con.Dispose();
                    classsql.con_close();
                    // P is the vertical and L the horizontal position; w and h come from columns 9
                    // and 10. The wrapping boxes and the pic outline below pass h as the width and
                    // w as the height.
                    float P = Convert.ToSingle(drawstr[i][6]);
                    float L = Convert.ToSingle(drawstr[i][7]);
                    float w = Convert.ToSingle(drawstr[i][9]);
                    float h = Convert.ToSingle(drawstr[i][10]);
                    //条码
                    if (drawstr[i][1] == "条形码keywords")
                    {
                        // CODE128 barcode of FactureNo sized from columns 9 and 10, drawn with its
                        // top-left corner at (L, P).
                        Image imgtow = bar.Encode(bar.EncodedType, SM_FactureNo, Color.Black, Color.White, Convert.ToInt32(drawstr[i][9]), Convert.ToInt32(drawstr[i][10]));
                        g.DrawImage(imgtow, Convert.ToSingle(drawstr[i][7]), Convert.ToSingle(drawstr[i][6]));
                    }
                    //二维码
                    if (drawstr[i][1] == "二维码keywords")
                    {
                        qrenCoder.QRCodeEncodeMode = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ENCODE_MODE.BYTE;
                        qrenCoder.QRCodeErrorCorrect = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ERROR_CORRECTION.L;
                        // Version is w rounded to an integer with 5 as the smallest value, and
                        // scale is h. Example: w 3 gives version 5 and w 7 gives version 7.
                        qrenCoder.QRCodeVersion = Convert.ToInt16(w) <= 5 ? 5 : (int)w;        // 会影响二维宽度
                        qrenCoder.QRCodeScale = Convert.ToInt16(h);                      // 二维码边长像素数
                        string url = "";
                        // The payload is the CapQRCode prefix followed by the order number and a
                        // timestamp from UrlEwm.
                        url = UrlEwm(Convert.ToInt32(MidList[0]));
                        Image image = qrenCoder.Encode(url);
                        g.DrawImage(image, Convert.ToSingle(drawstr[i][7]), Convert.ToSingle(drawstr[i][6]));
                    }
                    //文字
                    if (drawstr[i][2] != null && drawstr[i][2] != "" && drawstr[i][1] != "条形码keywords")
                    {
                        #region "打印字体设置"
                        FontStyle ff = FontStyle.Regular;
                        // Column 5 adds underline and column 8 adds bold; both "True" give both
                        // styles, and any other combination is regular.
                        if (drawstr[i][5] == "True" && drawstr[i][8] == "True")
                        {
                            ff = ff | FontStyle.Bold | FontStyle.Underline;
                        }
                        else if (drawstr[i][5] == "True" && drawstr[i][8] == "False")
                        {
                            ff |= FontStyle.Underline;
                        }
                        else if (drawstr[i][5] == "False" && drawstr[i][8] == "True")
                        {
                            ff |= FontStyle.Bold;
                        }
                        else
                        {
                            ff = FontStyle.Regular;
                        }
                        Font textf = new Font(drawstr[i][3], Convert.ToSingle(drawstr[i][4]), ff);
                        // Line height of this font on the page, used for row spacing and for
                        // sizing wrapped boxes.
                        float placeh = textf.GetHeight(e.Graphics);
                        #endregion
                        // The binding is split on dots: clo[0] picks the table case below, clo[1]
                        // names the column or sub-field, and SystemSet bindings also use clo[2].
                        string[] clo = drawstr[i][2].Split(Convert.ToChar("."));
                        switch (clo[0])
                        {
                            case "Mechanic":
                                // ReDoKind 1 prints 重做 and 0 prints 返修; any other non-blank value
                                // prints 正常, and a blank value prints nothing.
                                if (clo[1] == "ReDoKind")
                                {
                                    string sqlredokind = "select redokind from mechanic where id='" + Convert.ToInt32(MidList[0]) + "'";
                                    SqlDataReader readerredokind = classsql.gettable(sqlredokind);
                                    if (readerredokind.HasRows)
                                    {
                                        string Redokind = "正常";
                                        readerredokind.Read();
                                        if (Convert.ToString(readerredokind[0]).Trim() != "")
                                        {
                                            switch (readerredokind[0].ToString())
                                            {
                                                case "1": Redokind = "重做"; break;
                                                case "0": Redokind = "返修"; break;
                                                default: break;
                                            }
                                            g.DrawString(Redokind, textf, Brushes.Black, L, P);
                                        }
                                    }
                                    readerredokind.Close();
                                    readerredokind.Dispose();
                                    classsql.con_close();
                                }
                                else if (clo[1] == "remark" || clo[1] == "Instruction")
                                {
                                    // remark and Instruction can be long, so they are wrapped
                                    // inside a box anchored at (L, P).
                                    string Sql = "select " + clo[1] + " from mechanic where id='" + Convert.ToInt32(MidList[0]) + "'";
                                    SqlDataReader Reader = classsql.gettable(Sql);
                                    if (Reader.HasRows)
                                    {
                                        Reader.Read();
                                        if (Convert.ToString(Reader[0]) != "")
                                        {
                                            string Remark = Reader[0].ToString();
                                            g.DrawString(Remark, textf, Brushes.Black, new RectangleF(L, P, h, w));
                                        }
                                    }
                                    Reader.Close();
                                    Reader.Dispose();
                                    classsql.con_close();
                                }
                                else if (clo[1] == "Material")
                                {
                                    // Drawing the Material field generates a new factory number
                                    // and stores it on the order through FacturePH, so each print
                                    // of this field changes the database.
                                    g.DrawString(FacturePH(Convert.ToInt32(MidList[0])), textf, Brushes.Black, L, P);
                                }
                                else if (clo[1] == "订单状态")
                                {
                                    // Prints the comma-joined redo type, free flag and try-in
                                    // state from OrderState.
                                    g.DrawString(OrderState(Convert.ToInt32(MidList[0])), textf, Brushes.Black, L, P);
                                }
                                else
                                {
                                    bool isdatetime = false;   //判断查询的数据类型是否为时间
                                    // Any other Mechanic column is selected by name; the four date
                                    // columns are fetched as style-120 text and re-formatted below
                                    // through timelx.
                                    sqlstr = " select " + clo[1] + " from Mechanic where id ='" + Convert.ToInt32(MidList[0]) + "'";
                                    if (clo[1] == "DeliverDate" || clo[1] == "FinishDate" || clo[1] == "sendtime" || clo[1] == "AcceptDate")
                                    {
                                        isdatetime = true;
                                        sqlstr = "select CONVERT(varchar(20)," + clo[1] + " ,120) from Mechanic where ID='" + Convert.ToInt32(MidList[0]) + "'";
                                    }
                                    SqlDataReader reader = classsql.gettable(sqlstr);
                                    if (reader.HasRows)
                                    {
                                        reader.Read();
                                        if (Convert.ToString(reader[0]) != "")
                                        {
                                            string gao = Convert.ToString(reader[0]);
                                            if (isdatetime)
                                            {
                                                // With sendTimeStyle 1 and isFinised true, sendtime
                                                // is replaced by the current time through timelx's
                                                // sentinel; otherwise the stored value is formatted.
                                                if (clo[1] == "sendtime" && sendTimeStyle == 1 && isFinised(Convert.ToInt32(MidList[0])))
                                                {
                                                    // 送模时间定义
                                                    gao = timelx(Convert.ToDateTime("9888-12-12 15:15:15"));
                                                }
                                                else
                                                    gao = timelx(Convert.ToDateTime(reader[0]));
                                            }
                                            if (drawstr[i][1] == "复星密码")
                                            {
                                                // For this field name the first two characters of
                                                // the value are dropped before drawing.
                                                gao = gao.Substring(2);
                                            }
                                            g.DrawString(gao, textf, Brushes.Black, L, P);
                                        }
                                    }
                                    reader.Close();
                                    reader.Dispose();
                                    classsql.con_close();
                                }
                                break;
                            case "MAnnex":
                                // Annex rows are concatenated without a separator; if they are all
                                // empty the card shows 无, and with no rows nothing is drawn.
                                string Sql1 = "select Annex from MAnnex where mid='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader reader1 = classsql.gettable(Sql1);
                                string annex = "";
                                if (reader1.HasRows)
                                {
                                    while (reader1.Read())
                                    {
                                        annex = annex + Convert.ToString(reader1[0]);
                                    }
                                    if (annex == "")
                                    {
                                        annex = "无";
                                    }
                                    g.DrawString(annex, textf, Brushes.Black, new RectangleF(L, P, h, w));
                                }
                                reader1.Close();
                                reader1.Dispose();
                                classsql.con_close();
                                break;
                            case "MDetail":
                                #region 一
                                // Product-name field: with MBlx 1 the ProductSet code chooses a
                                // layout; otherwise every category gets its own row followed by
                                // its material.
                                if (drawstr[i][1] == "产品名称")
                                {
                                    if (MBlx == 1)
                                    {
                                        //判断MBLX  和 ProductSet 模版不要分类打印用数字隔开 模版2是要分类打印的
                                        prokind = ProductSet(MBid).Trim();
                                        // A code starting with 2 wraps the comma-joined list in a
                                        // box, the remaining digits giving characters per line.
                                        // Example: "25" and A,B,C (5 characters) give a box placeh
                                        // * 6 wide and (5 / 5 + 1) * placeh, two lines, tall. A
                                        // bare "2" leaves an empty number and Convert.ToInt16
                                        // throws.
                                        if (prokind.IndexOf("2") == 0)
                                        {
                                            prokind = prokind.Substring(1);
                                            int rowswith = 0;
                                            rowswith = Convert.ToInt16(prokind);
                                            string ProductsQ = "";
                                            for (int j = 0; j < newPross.Count; j++)
                                            {
                                                ProductsQ = ProductsQ + newPross[j] + ",";
                                            }
                                            if (ProductsQ.Length > 0)
                                            {
                                                ProductsQ = ProductsQ.Remove(ProductsQ.Length - 1);
                                            }
                                            if (rowswith > 0)
                                            {
                                                g.DrawString(ProductsQ, textf, Brushes.Black, new RectangleF(L, P, placeh * (rowswith + 1), (ProductsQ.Length / rowswith + 1) * placeh));
                                            }
                                        }
                                        else
                                        {
                                            // Code 0 prints one comma-joined line, 1 one category
                                            // per row, 3 only the first category; other codes draw
                                            // nothing.
                                            switch (prokind)
                                            {
                                                case "0":
                                                    string Products = "";
                                                    for (int j = 0; j < newPross.Count; j++)
                                                    {
                                                        Products = Products + newPross[j] + ",";
                                                    }
                                                    if (Products.Length > 0)
                                                    {
                                                        Products = Products.Remove(Products.Length - 1);
                                                    }
                                                    g.DrawString(Products, textf, Brushes.Black, L, P);
                                                    break;
                                                case "1":
                                                    for (int j = 0; j < newPross.Count; j++)
                                                    {
                                                        g.DrawString(newPross[j], textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                                    }
                                                    break;
                                                case "3":
                                                    if (newPross.Count > 0)
                                                    {
                                                        g.DrawString(newPross[0], textf, Brushes.Black, L, P);
                                                    }
                                                    break;
                                            }
                                        }
                                        // continue moves to the next template field, skipping the
                                        // break at the end of the case.
                                        continue;
                                    }
                                    // The category is drawn on row j, then its first non-blank
                                    // material is inserted right after it, so the loop reaches the
                                    // material next and gives it its own row. Example: [A,B] with
                                    // material M on A becomes [A,M,B] on rows 0, 1 and 2.
                                    for (int j = 0; j < newPross.Count; j++)
                                    {
                                        g.DrawString(newPross[j], textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                        sqlstr = " select distinct ISNULL(Material,' ') as Material from MDetail where toothkind='" + SqlText(newPross[j]) + "' and mid=" + Convert.ToInt32(MidList[0]);
                                        SqlDataReader reader = classsql.gettable(sqlstr);
                                        if (reader.HasRows)
                                        {
                                            reader.Read();
                                            if (Convert.ToString(reader["Material"]).Trim() != "")
                                            {
                                                newPross.Insert(j + 1, Convert.ToString(reader["Material"]).Trim());
                                            }
                                        }
                                        reader.Close();
                                        reader.Dispose();
                                        classsql.con_close();
                                    }
                                    continue;
                                }
                                // The remaining MDetail fields run once per entry of newPross,
                                // placing entry j on row j.
                                for (int j = 0; j < newPross.Count; j++)
                                {
                                    string[] GuiJin = new string[3];
                                    // From the second entry on, GuiJin treats the entry as a
                                    // material of the entry before it; when a match exists its
                                    // unit price, weight and subtotal replace the category values
                                    // in the quantity, price and subtotal fields below.
                                    if (j > 0)
                                    {
                                        GuiJin = this.GuiJin(Convert.ToInt32(MidList[0]), newPross[j - 1], newPross[j]);
                                    }
                                    if (drawstr[i][1] == "牙位")
                                    {
                                        // Positions of this category plus its lost-tooth starts
                                        // (kind 1) that are not already listed, sorted as strings,
                                        // feed the tooth chart for row j.
                                        sqlstr = "select TPosition from MDetail where MID='" + Convert.ToInt32(MidList[0]) + "'and toothkind='" + SqlText(newPross[j]) + "'";
                                        SqlDataReader reader = classsql.gettable(sqlstr);
                                        List<string> tops = new List<string>();
                                        if (reader.HasRows)
                                        {
                                            while (reader.Read())
                                            {
                                                tops.Add(Convert.ToString(reader[0]));
                                            }
                                            string cmdstr1 = "select Start from BridgeAndLost where MID ='" + Convert.ToInt32(MidList[0]) + "' and Kind=1 and ProName='" + SqlText(newPross[j]) + "' ";
                                            SqlDataReader thereader1 = classsql.gettable(cmdstr1);
                                            if (thereader1.HasRows)
                                            {
                                                while (thereader1.Read())
                                                {
                                                    if (tops.IndexOf(thereader1[0].ToString()) < 0)
                                                    {
                                                        tops.Add(thereader1[0].ToString());
                                                    }
                                                }
                                            }
                                            thereader1.Close();
                                            thereader1.Dispose();
                                            classsql.con_close();
                                            tops.Sort();

                                            string[] topss = tops.ToArray();
                                            Mdetail(L, P + (placeh + 1.75f) * RowPicth * j, topss, textf, e.Graphics, Convert.ToInt32(MidList[0]), newPross[j]);
                                        }
                                        reader.Close();
                                        reader.Dispose();
                                        classsql.con_close();
                                    }
                                    else if (drawstr[i][1] == "数量")
                                    {
                                        // allnum holds what the previous num call decided and
                                        // starts false, so the first quantity drawn takes this
                                        // per-row branch and a later entry or field may switch to
                                        // the whole-order branch.
                                        if (!allnum)
                                        {
                                            if (GuiJin != null && GuiJin[1] != null)
                                            {
                                                g.DrawString(GuiJin[1], textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                            else
                                            {
                                                string count = num(Convert.ToInt32(MidList[0]), newPross[j]);
                                                g.DrawString(count, textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                        }
                                        else
                                        {
                                            // Whole-order count drawn at (L, P) on every pass,
                                            // over the same spot.
                                            string count = num(Convert.ToInt32(MidList[0]), "");
                                            g.DrawString(count, textf, Brushes.Black, L, P);
                                        }
                                    }
                                    else if (drawstr[i][1] == "单价")
                                    {
                                        // Unit price prints only with ISprice 1 and a hospital
                                        // outside the no-price list.
                                        if (ISprice == 1 && printprice == false)
                                        {
                                            if (GuiJin != null && GuiJin[0] != null)
                                            {
                                                g.DrawString(GuiJin[0], textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                            else
                                            {
                                                string pric = price(Convert.ToInt32(MidList[0]), newPross[j]);
                                                g.DrawString(pric, textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                        }
                                    }
                                    else if (drawstr[i][1] == "小计")
                                    {
                                        // Subtotal follows the same price rules, using
                                        // SumPriceOrRPrice through xiaoji when no material
                                        // override exists.
                                        if (ISprice == 1 && printprice == false)
                                        {
                                            if (GuiJin != null && GuiJin[2] != null)
                                            {
                                                g.DrawString(GuiJin[2], textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                            else
                                            {
                                                string heji = xiaoji(Convert.ToInt32(MidList[0]), newPross[j]);
                                                g.DrawString(heji, textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                        }
                                    }
                                    else if (drawstr[i][1] == "颜色") //底座与产品维护都不是小分类打印
                                    {
                                        // With prokind 0 or 3 and MBlx 1, the colours of the whole
                                        // order are drawn once and the loop over entries is left.
                                        if (prokind == "0" || prokind == "3")
                                        {
                                            if (MBlx == 1)
                                            {
                                                string sqlstrin = "select distinct isnull(color,'') color from mdetail where mid='" + Convert.ToInt32(MidList[0]) + "' group by toothkind,color";
                                                DataTable Color = new DataTable();
                                                Color = classsql.getDt(sqlstrin);
                                                sqlstrin = " ";
                                                for (int index = 0; index < Color.Rows.Count; index++)
                                                {
                                                    if (Convert.ToString(Color.Rows[index][0]) != "")
                                                    {
                                                        sqlstrin = sqlstrin + Convert.ToString(Color.Rows[index][0]) + ",";
                                                    }
                                                }
                                                if (prokind == "0")
                                                {
                                                    // The trailing comma is removed; sqlstrin started as
                                                    // one space, so with no colours the result is empty.
                                                    sqlstrin = sqlstrin.Remove(sqlstrin.Length - 1).Trim();
                                                    g.DrawString(sqlstrin, textf, Brushes.Black, L, P);
                                                }
                                                else if (prokind == "3")
                                                {
                                                    // Code 3 prints only the colour of the first row
                                                    // returned.
                                                    if (Color.Rows.Count > 0)
                                                    {
                                                        g.DrawString(Color.Rows[0]["color"].ToString(), textf, Brushes.Black, L, P);
                                                    }
                                                }
                                                // This break leaves the for loop over entries, not
                                                // the switch, so no per-entry colours follow.
                                                break;
                                            }
                                        }
                                        // Otherwise the column is read per category and drawn on
                                        // that entry's row.
                                        string Color1 = "select distinct " + clo[1] + " from MDetail where mid='" + Convert.ToInt32(MidList[0]) + "' and toothkind ='" + SqlText(newPross[j]) + "'";
                                        SqlDataReader Color1Reader = classsql.gettable(Color1);
                                        if (Color1Reader.HasRows)
                                        {
                                            Color1Reader.Read();
                                            if (Convert.ToString(Color1Reader[0]) != "")
                                            {
                                                g.DrawString(Color1Reader[0].ToString(), textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                        }
                                        Color1Reader.Close();
                                        Color1Reader.Dispose();
                                        classsql.con_close();
                                    }
                                    else
                                    {
                                        string Color = "select distinct " + clo[1] + " from MDetail where mid='" + Convert.ToInt32(MidList[0]) + "' and toothkind ='" + SqlText(newPross[j]) + "'";
                                        SqlDataReader ColorReader = classsql.gettable(Color);
                                        if (ColorReader.HasRows)
                                        {
                                            ColorReader.Read();
                                            if (Convert.ToString(ColorReader[0]) != "")
                                            {
                                                g.DrawString(ColorReader[0].ToString(), textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                            }
                                        }
                                        ColorReader.Close();
                                        ColorReader.Dispose();
                                        classsql.con_close();
                                    }
                                }
                                #endregion
                                break;
                            case "Hospital":
                                // The full binding text is selected as the column from the
                                // hospital joined to the order by name; Remark is wrapped in a box
                                // and other columns print on one line.
                                string contentSql = "select " + drawstr[i][2] + " from Hospital join Mechanic as m on m.HName=Hospital.Name where m.ID='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader hreader = classsql.gettable(contentSql);
                                if (!hreader.HasRows)
                                {
                                    break;
                                }
                                hreader.Read();
                                if (Convert.ToString(hreader[0]) == "")
                                {
                                    break;
                                }
                                if (clo[1] == "Remark")
                                {
                                    g.DrawString(hreader[0].ToString(), textf, Brushes.Black, new RectangleF(L, P, h, w));
                                    break;
                                }
                                g.DrawString(hreader[0].ToString(), textf, Brushes.Black, L, P);
                                break;
                            case "Product":
                                string tsql = "";
                                if (clo[1] == "LastYear")
                                {
                                    // LastYear prints a date or a year computed by LastDate.
                                    tsql = LastDate(MBid, Convert.ToInt32(MidList[0]));
                                    g.DrawString(tsql, textf, Brushes.Black, L, P);
                                    break;
                                }
                                else
                                {
                                    if (MBlx == 1)
                                    {
                                        prokind = ProductSet(MBid).Trim();

                                        #region 别名只能统一设置，例如都等于1；不然还要写很多代码
                                        // OtherName follows the same ProductSet codes as 产品名称 but
                                        // prints each category's alias; the box layout for codes
                                        // starting with 2 skips empty aliases.
                                        if (clo[1] == "OtherName")
                                        {
                                            List<string> pron = new List<string>();
                                            pron = OtherNameList(newPross);

                                            //判断MBLX  和 ProductSet 模版不要分类打印用数字隔开 模版2是要分类打印的

                                            if (prokind.IndexOf("2") == 0)
                                            {
                                                prokind = prokind.Substring(1);
                                                int rowswith = 0;
                                                rowswith = Convert.ToInt16(prokind);
                                                string ProductsQ = "";
                                                for (int j = 0; j < pron.Count; j++)
                                                {
                                                    if (pron[j] != "")
                                                        ProductsQ = ProductsQ + pron[j] + ",";
                                                }
                                                if (ProductsQ.Length > 0)
                                                {
                                                    ProductsQ = ProductsQ.Remove(ProductsQ.Length - 1);
                                                }
                                                if (rowswith > 0)
                                                {
                                                    g.DrawString(ProductsQ, textf, Brushes.Black, new RectangleF(L, P, placeh * (rowswith + 1), (ProductsQ.Length / rowswith + 1) * placeh));
                                                }
                                            }
                                            else
                                            {
                                                switch (prokind)
                                                {
                                                    case "0":
                                                        string Products = "";
                                                        for (int j = 0; j < pron.Count; j++)
                                                        {
                                                            Products = Products + pron[j] + ",";
                                                        }
                                                        if (Products.Length > 0)
                                                        {
                                                            Products = Products.Remove(Products.Length - 1);
                                                        }
                                                        g.DrawString(Products, textf, Brushes.Black, L, P);
                                                        break;
                                                    case "1":
                                                        for (int j = 0; j < pron.Count; j++)
                                                        {
                                                            g.DrawString(pron[j], textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                                        }
                                                        break;
                                                    case "3":
                                                        if (pron.Count > 0)
                                                        {
                                                            g.DrawString(pron[0], textf, Brushes.Black, L, P);
                                                        }
                                                        break;
                                                }
                                            }
                                            continue;
                                        }
                                        #endregion
                                    }
                                    // Other Product columns print one row per entry, read from the
                                    // Product row whose name matches that category on the order.
                                    for (int j = 0; j < newPross.Count; j++)
                                    {
                                        tsql = "SELECT distinct Product." + clo[1] + " FROM MDetail ";
                                        tsql = tsql + "INNER JOIN Mechanic ON MDetail.MID = Mechanic.ID INNER JOIN Product ON MDetail.ToothKind = Product.Name ";
                                        tsql = tsql + "where Mechanic.ID=" + Convert.ToInt32(MidList[0]) + " and mdetail.toothkind='" + SqlText(newPross[j]) + "'";
                                        tsql = classsql.GetFirst(tsql);
                                        g.DrawString(tsql, textf, Brushes.Black, L, P + (placeh + 1.75f) * RowPicth * j);
                                    }
                                }
                                break;
                            case "SystemSet":
                                // capname with value3 holds image bytes and is drawn as a 10 by 10
                                // mm picture.
                                if (clo[1] == "capname" && clo[2] == "value3")
                                {
                                    string CapSql = " select " + clo[2] + " from systemset where kind='" + clo[1] + "'";
                                    SqlDataReader CapReader = classsql.gettable(CapSql);
                                    if (CapReader.HasRows)
                                    {
                                        CapReader.Read();
                                        byte[] by = (byte[])CapReader[0];
                                        if (by.Length > 0)
                                        {
                                            MemoryStream Stream = new MemoryStream(by, true);
                                            // The stream is writable and is written over itself
                                            // with the same bytes, so the content is unchanged;
                                            // it is rewound for the bitmap and kept open until
                                            // the image is drawn.
                                            Stream.Write(by, 0, by.Length);
                                            Stream.Position = 0;
                                            Image newImage = new Bitmap(Stream);
                                            g.DrawImage(newImage, L, P, 10, 10);
                                            Stream.Close();
                                            Stream.Dispose();
                                        }
                                    }
                                    CapReader.Close();
                                    CapReader.Dispose();
                                    classsql.con_close();
                                }
                                else
                                {
                                    // Other SystemSet bindings print the column named by clo[2]
                                    // from the row whose kind is clo[1].
                                    sqlstr = " select " + clo[2] + " from systemset where kind='" + clo[1] + "'";
                                    SqlDataReader reader = classsql.gettable(sqlstr);
                                    if (reader.HasRows)
                                    {
                                        reader.Read();
                                        g.DrawString(Convert.ToString(reader[0]), textf, Brushes.Black, L, P);
                                    }
                                    reader.Close();
                                    reader.Dispose();
                                    classsql.con_close();
                                }
                                break;
                            case "custom":
                                // custom prints the template's own text from column 13.
                                if (drawstr[i][13] != "")
                                {
                                    g.DrawString(drawstr[i][13], textf, Brushes.Black, L, P);
                                }
                                break;
                            case "operator":
                                if (NowOperator != "")
                                {
                                    g.DrawString(NowOperator, textf, Brushes.Black, L, P);
                                }
                                break;
                            case "orderid":
                                if (SM_FactureNo != "")
                                {
                                    g.DrawString(SM_FactureNo, textf, Brushes.Black, L, P);
                                }
                                break;
                            case "printtime":
                                // The sentinel makes timelx format the current time.
                                string data = timelx(Convert.ToDateTime("9888-12-12 15:15:15"));//打印当前时间
                                g.DrawString(data, textf, Brushes.Black, L, P);
                                break;
                            case "heji":
                                // continue goes to the next field without drawing when prices are
                                // turned off for the template or the hospital.
                                if (ISprice != 1)
                                {
                                    continue;
                                }
                                if (printprice)
                                {
                                    continue;
                                }
                                // hj returns Mechanic.rprice for 报价 templates and Mechanic.sub
                                // otherwise.
                                string mm = hj(Convert.ToInt32(MidList[0]));
                                g.DrawString(mm, textf, Brushes.Black, L, P);
                                break;
                            case "toothsub":
                                // Builds a quoted list such as 'A','B' for GetSumPos; an empty
                                // slice skips the field.
                                string sT = "";
                                if (newPross.Count > 0)
                                {
                                    for (int j = 0; j < newPross.Count; j++)
                                    {
                                        if (sT == "")
                                        {
                                            sT = "'" + SqlText(newPross[j]) + "'";
                                        }
                                        else
                                        {
                                            sT = sT + ",'" + SqlText(newPross[j]) + "'";
                                        }
                                    }
                                }
                                if (sT == "")
                                    continue;

                                string posi = classsql.GetSumPos(Convert.ToInt32(MidList[0]), sT);
                                string[] subtops = posi.Split(',');
                                // The combined positions are drawn as one chart; the empty
                                // category name makes Mdetail mark lost teeth across the whole
                                // order.
                                Mdetail(L, P, subtops, textf, g, Convert.ToInt32(MidList[0]), "");
                                break;
                            case "dxprice":
                                if (ISprice != 1)
                                {
                                    continue;
                                }
                                if (printprice)
                                {
                                    continue;
                                }
                                // The total is parsed as a double and turned into text by
                                // DXzh.NumGetStr; a non-numeric total throws and is reported by
                                // the per-field catch.
                                double number = Convert.ToDouble(hj(Convert.ToInt32(MidList[0])));
                                string str = DentalLibrary.DXzh.NumGetStr(number);

                                g.DrawString(str, textf, Brushes.Black, L, P);
                                break;
                            case "InternalRedoReason":
                                if (clo[1] == "Reason")
                                {
                                    // Reason text of the order's latest internal redo (highest
                                    // id), wrapped in a box.
                                    string sqlstr1 = "select ior.reason from InternalRedoReason i left join InterOuterReason ior on i.ReasonID =ior.ID ";
                                    sqlstr1 = sqlstr1 + " where InternalRedoID=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "') ";
                                    SqlDataReader reader = classsql.gettable(sqlstr1);
                                    if (reader.HasRows)
                                    {
                                        reader.Read();
                                        g.DrawString(Convert.ToString(reader[0]), textf, Brushes.Black, new RectangleF(L, P, h, w));
                                    }
                                    reader.Close();
                                    reader.Dispose();
                                    classsql.con_close();
                                    break;
                                }
                                string reasonsql = "select " + clo[1] + " from InternalRedoReason where internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                SqlDataReader reasonreader1 = classsql.gettable(reasonsql);
                                if (reasonreader1.HasRows)
                                {
                                    reasonreader1.Read();
                                    string cao = Convert.ToString(reasonreader1[0]);
                                    g.DrawString(cao, textf, Brushes.Black, L, P);
                                }
                                reasonreader1.Close();
                                reasonreader1.Dispose();
                                classsql.con_close();
                                break;
                            case "InternalRedo":
                                // Reads the column from internalredo for the order; ReDoTime is
                                // fetched as text and re-formatted with timelx. Only the first row
                                // returned is printed.
                                sqlstr = "select " + clo[1] + " from InternalRedo where orderid='" + Convert.ToInt32(MidList[0]) + "'";
                                bool isdatetime1 = false;   //判断查询的数据类型是否为时间
                                if (clo[1] == "ReDoTime")
                                {
                                    isdatetime1 = true;
                                    sqlstr = "select convert(varchar(20)," + clo[1] + ",120) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "'";
                                }
                                SqlDataReader reader2 = classsql.gettable(sqlstr);
                                if (reader2.HasRows)
                                {
                                    reader2.Read();
                                    if (Convert.ToString(reader2[0]) != "")
                                    {
                                        string hao = Convert.ToString(reader2[0]);

                                        if (isdatetime1)
                                        {
                                            hao = timelx(Convert.ToDateTime(reader2[0]));
                                        }
                                        g.DrawString(hao, textf, Brushes.Black, L, P);
                                    }
                                }
                                reader2.Close();
                                reader2.Dispose();
                                classsql.con_close();
                                break;
                            case "InternalRedoDetail":
                                if (clo[1] == "EmployeeName" || clo[1] == "ProcessName")
                                {
                                    // The first employee or process name of the latest internal
                                    // redo.
                                    string sqlindetail = "select top 1 " + clo[1] + " from internalredodetail where internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                    SqlDataReader readerindetail = classsql.gettable(sqlindetail);
                                    if (readerindetail.HasRows)
                                    {
                                        readerindetail.Read();
                                        if (Convert.ToString(readerindetail[0]) != "")
                                        {
                                            string kao = readerindetail[0].ToString();
                                            g.DrawString(kao, textf, Brushes.Black, L, P);
                                        }
                                    }
                                    readerindetail.Close();
                                    readerindetail.Dispose();
                                    classsql.con_close();
                                    break;
                                }
                                // Distinct tooth names of the latest redo, one per row; these rows
                                // use placeh * RowPicth without the extra 1.75, and each name is
                                // also appended to newPross so later fields iterate over it.
                                if (clo[1] == "TeethName") //排除重复牙位名称
                                {
                                    string sqlin = "select distinct teethname from internalredodetail where internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                    SqlDataReader readerin = classsql.gettable(sqlin);
                                    if (readerin.HasRows)
                                    {
                                        int k = 0;
                                        while (readerin.Read())
                                        {
                                            g.DrawString(Convert.ToString(readerin[0]), textf, Brushes.Black, L, P + placeh * RowPicth * k);
                                            k++;
                                            newPross.Add(Convert.ToString(readerin[0]));
                                        }
                                    }
                                    readerin.Close();
                                    readerin.Dispose();
                                    classsql.con_close();
                                    break;
                                }
                                // Other columns of the latest redo's details are listed one value
                                // per row.
                                string sqlinternal = "select " + clo[1] + " from internalredodetail where internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                SqlDataReader internal1Reader = classsql.gettable(sqlinternal);
                                if (internal1Reader.HasRows)
                                {
                                    int k = 0;
                                    while (internal1Reader.Read())
                                    {
                                        g.DrawString(Convert.ToString(internal1Reader[0]), textf, Brushes.Black, L, P + placeh * RowPicth * k);
                                        k++;
                                    }
                                }
                                internal1Reader.Close();
                                internal1Reader.Dispose();
                                classsql.con_close();
                                break;
                            case "InternalRedoProduct":
                                if (clo[1] == "TeethPosition")
                                {
                                    // If newPross is empty it is filled with the latest redo's
                                    // tooth names; each name then gets a chart of its
                                    // TeethPosition values on row j. Mdetail receives mid 0 here,
                                    // while its bridge lookup still uses MidList[0].
                                    if (newPross.Count <= 0)
                                    {
                                        string ppp = "select distinct teethname from internalredodetail where internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                        SqlDataReader pppreader = classsql.gettable(ppp);
                                        if (pppreader.HasRows)
                                        {
                                            while (pppreader.Read())
                                            {
                                                newPross.Add(Convert.ToString(pppreader[0]));
                                            }
                                        }
                                        pppreader.Close();
                                        pppreader.Dispose();
                                        classsql.con_close();
                                    }
                                    for (int j = 0; j < newPross.Count; j++)
                                    {
                                        List<string> lscmdstr1 = new List<string>();
                                        string cmdstr1 = "select TeethPosition from internalredoproduct where teethname='" + SqlText(newPross[j]) + "'" +
                                           "and internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                        SqlDataReader thereader1 = classsql.gettable(cmdstr1);
                                        if (thereader1.HasRows)
                                        {
                                            while (thereader1.Read())
                                            {
                                                if (Convert.ToString(thereader1[0]) != "")
                                                {
                                                    lscmdstr1.Add(thereader1[0].ToString());
                                                }
                                            }
                                            string[] lstops = lscmdstr1.ToArray();
                                            Mdetail(L, P + (placeh + 1.75f) * RowPicth * j, lstops, textf, e.Graphics, 0, " ");
                                        }
                                        thereader1.Close();
                                        thereader1.Dispose();
                                        classsql.con_close();
                                    }
                                    break;
                                }
                                // Distinct values of the column for the latest redo; rows advance
                                // even for empty values, so gaps keep their place.
                                string inproductsql = "select distinct " + clo[1] + " from internalredoproduct where internalredoid=(select max(id) from internalredo where orderid='" + Convert.ToInt32(MidList[0]) + "')";
                                SqlDataReader inproductreader = classsql.gettable(inproductsql);
                                if (inproductreader.HasRows)
                                {
                                    int k = 0;
                                    while (inproductreader.Read())
                                    {
                                        if (Convert.ToString(inproductreader[0]) != "" && inproductreader[0] != null)
                                        {
                                            g.DrawString(Convert.ToString(inproductreader[0]), textf, Brushes.Black, L, P + placeh * RowPicth * k);
                                        }
                                        k++;
                                    }
                                }
                                inproductreader.Close();
                                inproductreader.Dispose();
                                classsql.con_close();
                                break;
                            case "ReDoPos":
                                // Redo positions of the order drawn as one chart; mid 0 and an
                                // empty name make lost() query mid 0.
                                string poss = "select distinct pos from redopos where mid='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader lreader = classsql.gettable(poss);
                                List<string> lsposs = new List<string>();
                                if (lreader.HasRows)
                                {
                                    while (lreader.Read())
                                    {
                                        if (Convert.ToString(lreader[0]).Trim() != "")
                                        {
                                            lsposs.Add(lreader[0].ToString());
                                        }
                                    }
                                    string[] topsi = lsposs.ToArray();
                                    Mdetail(L, P, topsi, textf, g, 0, "");
                                }
                                lreader.Close();
                                lreader.Dispose();
                                classsql.con_close();
                                break;
                            case "ReasonPerson":
                                // Prints the column from reasonperson when it is not blank.
                                string personsql = "select " + clo[1] + " from reasonperson where rdmid='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader personreader = classsql.gettable(personsql);
                                if (personreader.HasRows)
                                {
                                    personreader.Read();
                                    if (Convert.ToString(personreader[0]).Trim() != "")
                                    {
                                        g.DrawString(personreader[0].ToString(), textf, Brushes.Black, L, P);
                                    }
                                }
                                personreader.Close();
                                personreader.Dispose();
                                classsql.con_close();
                                break;
                            case "ReDoDetail":
                                if (clo[1] == "Remark")
                                {
                                    // Starts as 无 or the stored remark, then appends a label for
                                    // each flag equal to 1 in the order 医生, 技工, 原为让步模型, and wraps
                                    // the result in a box.
                                    string Remarkstr = "无";
                                    string sqlchild = "select remark from redodetail where mid='" + Convert.ToInt32(MidList[0]) + "'";
                                    SqlDataReader childreader = classsql.gettable(sqlchild);
                                    if (childreader.HasRows)
                                    {
                                        childreader.Read();
                                        if (Convert.ToString(childreader[0]).Trim() != "")
                                        {
                                            Remarkstr = childreader[0].ToString();
                                        }
                                    }
                                    childreader.Close();
                                    childreader.Dispose();
                                    classsql.con_close();
                                    sqlchild = "select isdreason,isereason,isok from redodetail where mid='" + Convert.ToInt32(MidList[0]) + "'";
                                    SqlDataReader childreader1 = classsql.gettable(sqlchild);
                                    if (childreader1.HasRows)
                                    {
                                        childreader1.Read();
                                        if (Convert.ToString(childreader1["isdreason"]) == "1")
                                        {
                                            Remarkstr = Remarkstr + " 医生 ";
                                        }
                                        if (Convert.ToString(childreader1["isereason"]) == "1")
                                        {
                                            Remarkstr = Remarkstr + " 技工 ";
                                        }
                                        if (Convert.ToString(childreader1["isok"]) == "1")
                                        {
                                            Remarkstr = Remarkstr + " 原为让步模型 ";
                                        }
                                    }
                                    childreader1.Close();
                                    childreader1.Dispose();
                                    classsql.con_close();
                                    g.DrawString(Remarkstr, textf, Brushes.Black, new RectangleF(L, P, h, w));
                                    break;
                                }
                                // Other redodetail columns print the first row's value on one
                                // line.
                                string childsql = "select " + clo[1] + " from redodetail where mid='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader childreader2 = classsql.gettable(childsql);
                                if (childreader2.HasRows)
                                {
                                    childreader2.Read();
                                    g.DrawString(Convert.ToString(childreader2[0]), textf, Brushes.Black, L, P);
                                }
                                childreader2.Close();
                                childreader2.Dispose();
                                classsql.con_close();
                                break;
                            case "MReason":
                                string Reasonsql = "";
                                // Reason text of the order's MReason row through its outer-reason
                                // ID.
                                Reasonsql = "select I.Reason from MReason M  left join InterOuterReason I on m.OReasonID  = I.ID where MID ='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader Reasonreader = classsql.gettable(Reasonsql);
                                if (Reasonreader.HasRows)
                                {
                                    Reasonreader.Read();
                                    g.DrawString(Convert.ToString(Reasonreader[0]), textf, Brushes.Black, L, P);
                                }
                                Reasonreader.Close();
                                Reasonreader.Dispose();
                                classsql.con_close();
                                break;
                            case "Doctor":
                                // Remark of the doctor matched on both the hospital name and the
                                // doctor name of the order.
                                string alosql = "select d.Remark from Doctor as d join Hospital as h on d.HID=h.ID  join Mechanic as m on m.HName=h.Name and m.DName=d.Name where m.ID='" + Convert.ToInt32(MidList[0]) + "'";
                                SqlDataReader doctorreader = classsql.gettable(alosql);
                                if (doctorreader.HasRows)
                                {
                                    doctorreader.Read();
                                    if (doctorreader["remark"].ToString() != "")
                                    {
                                        string Rk = doctorreader["remark"].ToString();
                                        g.DrawString(Rk, textf, Brushes.Black, new RectangleF(L, P, h, w));
                                    }
                                }
                                doctorreader.Close();
                                doctorreader.Dispose();
                                classsql.con_close();
                                break;
                            case "MDDetail":
                                // Space-separated list of distinct EName values from MDDetail,
                                // wrapped in a box.
                                string person = LastPreson(Convert.ToInt32(MidList[0]));
                                g.DrawString(person, textf, Brushes.Black, new RectangleF(L, P, h, w));
                                break;
                            case "employ":
                                // Column of the employee whose othername equals NowOperator.
                                sqlstr = "select " + clo[1] + " from employ where othername='" + SqlText(NowOperator) + "'";
                                string othername = classsql.GetFirst(sqlstr);
                                g.DrawString(othername, textf, Brushes.Black, L, P);
                                break;
                            //证件材料
                            case "CertificateMaterial":
                                // Null values print as a single space.
                                sqlstr = "select isnull(" + clo[1] + ",' ') from CertificateMaterial where mid=" + Convert.ToInt32(MidList[0]);
                                g.DrawString(classsql.GetFirst(sqlstr), textf, Brushes.Black, L, P);
                                break;
                            // Unknown tables draw nothing and move on to the next field.
                            default:
                                continue;
                        }
                    }
                    else if (drawstr[i][1] == "pic")
                    {
                        // Box outline with a 0.25 mm pen, h wide and w tall.
                        RectangleF rec1 = new RectangleF(L, P, h, w);
                        Pen p1 = new Pen(Color.Black, 0.25f);
                        g.DrawRectangle(p1, L, P, h, w);
                    }
                    else if (drawstr[i][1] == "line")
                    {
                        // Here h is read from column 9 and w from column 10, the reverse of the
                        // assignment above; the smaller value picks the direction and half of it
                        // is the pen width. Example: 0.5 and 40 give a horizontal 40 mm line with
                        // a 0.25 mm pen.
                        h = Convert.ToSingle(drawstr[i][9]);
                        w = Convert.ToSingle(drawstr[i][10]);
                        if (h <= w)
                        {
                            Pen p1 = new Pen(Color.Black, h / 2);
                            g.DrawLine(p1, L, P, L + w, P);
                        }
                        else
                        {
                            Pen p1 = new Pen(Color.Black, w / 2);
                            g.DrawLine(p1, L, P, L, P + h);
                        }
                    }
                }
                catch (Exception error)
                {
                    // The row index is appended so the failing template field can be identified.
                    MessageBox.Show(error.ToString() + i.ToString());
                }
            }
        }
        /// <summary>
        /// Draws a tooth chart around (x, y): quadrant 1 digits to the left above, 2 to the right
        /// above, 3 to the right below and 4 to the left below, left-hand digits in descending
        /// order so they read outward from the centre. Cross lines are optional per template, lost
        /// teeth of mid (for toothname, or across the order when it is empty) are overwritten with
        /// a slash, and bridges of the order in MidList[0] become lines over the digits.
        /// </summary>
        private void Mdetail(float x, float y, string[] tops, Font toothFont, Graphics g, int mid, string toothname)//牙位打印方法
        {
            Pen p = new Pen(Brushes.Black, 0.15f);
            string toothup = "";
            string toothupstandby = "";
            string toothdownstandby = "";
            string toothdown = "";
            List<int> toothupnum = new List<int>();
            List<int> toothupnumst = new List<int>();
            List<int> toothdownnumst = new List<int>();
            List<int> toothdownnum = new List<int>();
            string Towertop = "";
            string Towerdown = "";
            for (int i = 0; i < tops.Length; i++)
            {
                if (tops[i] != "")
                {
                    int aa = Convert.ToInt32(tops[i]);
                    // Each position is a two-digit code: the tens digit picks the quadrant (1–4)
                    // or a whole-jaw marker (5 or 6), and the units digit is the tooth within it.
                    // Example: 23 adds 3 to toothupnumst, and 41 adds 1 to toothdownnum.
                    // Non-numeric text throws here and is caught by the caller's per-row handler.
                    switch (aa / 10)
                    {
                        case 1:
                            toothupnum.Add(aa % 10);
                            break;
                        case 2:
                            toothupnumst.Add(aa % 10);
                            break;
                        case 3:
                            toothdownnumst.Add(aa % 10);
                            break;
                        case 4:
                            toothdownnum.Add(aa % 10);
                            break;
                        case 5:
                            Towertop = "上颌";
                            break;
                        case 6:
                            Towerdown = "下颌";
                            break;
                        default:
                            break;
                    }
                }
            }
            // Example: quadrant 1 digits [1,3,2] print as "321" and quadrant 2 digits [3,1] as
            // "13"; both helpers sort the lists in place.
            toothup = toothposition(toothupnum);
            toothupstandby = ToothpositionST(toothupnumst);
            toothdownstandby = ToothpositionST(toothdownnumst);
            toothdown = toothposition(toothdownnum);
            bool ISPrintcross = false;
            // The font height in page millimetres is the base for all offsets below, with each
            // digit taken as about 0.48 of it wide.
            float fontsizeH = toothFont.GetHeight(g);
            #region 打印是否打印十字线到前台//*
            // Cross lines are drawn only when tb_mb.printcross for the template is "1".
            SqlDataReader readerPz = classsql.gettable("select printcross from tb_mb where mbid='" + MBid + "' ");
            if (readerPz.HasRows)
            {
                readerPz.Read();
                if (Convert.ToString(readerPz[0]) == "1")
                {
                    ISPrintcross = true;
                }
            }
            readerPz.Close();
            readerPz.Dispose();
            classsql.con_close();
            #endregion
            if (ISPrintcross)
            {
                // A vertical stroke just right of x spanning both rows, and a horizontal stroke at
                // y from four font heights left of x to five right of it.
                g.DrawLine(p, x + 0.8f, y - fontsizeH - 0.5f, x + 0.8f, y + fontsizeH - 0.5f);
                g.DrawLine(p, x - fontsizeH * 4, y - 0, x + fontsizeH * 5, y - 0);
            }
            //取得缺失牙位
            firstlost.Clear();
            secondlost.Clear();
            thirdlost.Clear();
            fourthlost.Clear();
            // The quadrant lists were cleared first because lostTpostion only appends; lost
            // returns null when there are no rows, leaving all four empty.
            lostTpostion(lost(mid, toothname));
            string lostvalue = @"/";
            Pen ppBridge = new Pen(Brushes.Black, 0.4f);
            if (toothup != "" && toothup != null)
            {
                // Left-hand digits are right-aligned to x - 1.5. Example: font height 4 and "4321"
                // start at x - 4 * 4 * 0.48 - 1.5 = x - 9.18.
                g.DrawString(toothup, toothFont, Brushes.Black, x - toothup.Length * fontsizeH * 0.48f - 1.5f, y - fontsizeH - 0.3f);
                // Bridges are stored as numbers 1 to 32 and converted by britooth. Example: a
                // stored pair 6 and 8 gives 13 and 11; with "4321" drawn, digits 3 and 1 sit at
                // indexes 1 and 3, and the line joins those places just above the row.
                string[] brs = bridge(Convert.ToInt32(MidList[0]));
                foreach (var bs in brs)
                {
                    string[] tps = bs.Split(Convert.ToChar(","));
                    int tpStart = 0;
                    int tpEnd = 0;
                    tpStart = britooth(tps[0]);
                    tpEnd = britooth(tps[1]);
                    // Ends between 11 and 18 keep the bridge inside quadrant 1.
                    if (tpEnd <= 18 && tpEnd > 0)
                    {
                        int sindex = toothup.IndexOf(Convert.ToString(tpStart % 10));
                        int eindex = toothup.IndexOf(Convert.ToString(tpEnd % 10));
                        if (sindex != -1 && eindex != -1)
                        {
                            g.DrawLine(ppBridge, x - toothup.Length * fontsizeH * 0.48f + 0.48f * fontsizeH * sindex + 0.3f - 1.5f, y - fontsizeH - 0.5f, x - toothup.Length * 0.48f * fontsizeH + eindex * 0.48f * fontsizeH + 0.3f * fontsizeH - 1.5f, y - fontsizeH - 0.5f);
                        }
                    }
                    // A start in quadrant 1 and an end in quadrant 2 cross the midline, so the
                    // line runs from the left digits into the right-hand string.
                    if (tpStart / 10 == 1 && tpEnd / 10 == 2)
                    {
                        int sindex = toothup.IndexOf(Convert.ToString(tpStart % 10));
                        int eindex = toothupstandby.IndexOf(Convert.ToString(tpEnd % 10));
                        if (sindex >= 0 && eindex >= 0)
                        {
                            g.DrawLine(ppBridge, x - toothup.Length * fontsizeH * 0.5f + 0.5f * fontsizeH * sindex + 0.3f - 1.5f, y - fontsizeH - 0.5f, x + 1 + 0.5f * fontsizeH * eindex + 0.3f * fontsizeH - 1.5f, y - fontsizeH - 0.5f);
                        }
                    }
                }
                // Lost digits are replaced by / and the whole string is drawn again at the same
                // place, over the first drawing. Example: "4321" with tooth 2 lost becomes "43/1".
                if (firstlost.Count > 0)
                {
                    for (int i = 0; i < firstlost.Count; i++)
                    {
                        toothup = toothup.Replace(firstlost[i], lostvalue);
                    }
                    g.DrawString(toothup, toothFont, Brushes.Black, x - toothup.Length * fontsizeH * 0.48f - 1.5f, y - fontsizeH - 0.3f);
                }
            }
            // Because && binds tighter than ||, this block runs when quadrant 2 has digits or the
            // upper-jaw label is set.
            if (toothupstandby != "" && toothupstandby != null || Towertop != "")
            {
                // Right-hand strings start at x + 2.5, and the 上颌 label follows the digits.
                g.DrawString(toothupstandby + Towertop, toothFont, Brushes.Black, x + 1 + 1.5f, y - fontsizeH - 0.3f);
                string[] brs = bridge(Convert.ToInt32(MidList[0]));
                foreach (var bs in brs)
                {
                    string[] tps = bs.Split(Convert.ToChar(","));
                    int tpStart = 0;
                    int tpEnd = 0;
                    tpStart = britooth(tps[0]);
                    tpEnd = britooth(tps[1]);
                    // A start above 18 and an end no higher than 28 keep the bridge in quadrant 2.
                    if (tpStart > 18 && tpEnd <= 28)
                    {
                        int sindex = toothupstandby.IndexOf(Convert.ToString(tpStart % 10));
                        int eindex = toothupstandby.IndexOf(Convert.ToString(tpEnd % 10));
                        if (sindex >= 0 && eindex >= 0)
                        {
                            g.DrawLine(ppBridge, x + 1 + 0.5f * fontsizeH * sindex + 1.5f, y - fontsizeH - 0.5f, x + 0.2f + 0.5f * fontsizeH * eindex + 0.3f * fontsizeH + 0.3f + 1.5f, y - fontsizeH - 0.5f);
                        }
                    }
                }
                if (secondlost.Count > 0)
                {
                    for (int i = 0; i < secondlost.Count; i++)
                    {
                        toothupstandby = toothupstandby.Replace(secondlost[i], lostvalue);
                    }
                    g.DrawString(toothupstandby, toothFont, Brushes.Black, x + 1 + 1.5f, y - fontsizeH - 0.3f);
                }
            }
            if (toothdownstandby != "" && toothdownstandby != null || Towerdown != "")
            {
                // Lower rows sit at y + 0.5, below the horizontal stroke, and the 下颌 label follows
                // the digits.
                g.DrawString(toothdownstandby + Towerdown, toothFont, Brushes.Black, x + 1 + 1.5f, y + 0.5f);
                string[] brs = bridge(Convert.ToInt32(MidList[0]));
                foreach (var bs in brs)
                {
                    string[] tps = bs.Split(Convert.ToChar(","));
                    int tpStart = 0;
                    int tpEnd = 0;
                    tpStart = britooth(tps[0]);
                    tpEnd = britooth(tps[1]);
                    // Bridge inside quadrant 3; the line runs from the end index to the start
                    // index just under the digits.
                    if (tpStart > 28 && tpEnd <= 38)
                    {
                        int sindex = toothdownstandby.IndexOf(Convert.ToString(tpStart % 10));
                        int eindex = toothdownstandby.IndexOf(Convert.ToString(tpEnd % 10));
                        if (sindex >= 0 && eindex >= 0)
                        {
                            g.DrawLine(ppBridge, x + 1 + 0.5f * fontsizeH * eindex + 0.3f + 1.5f, y + 0.5f + 0.1f, x + 0.2f + 0.5f * fontsizeH * sindex + 0.3f * fontsizeH + 1.5f, y + 0.5f + 0.1f);
                        }
                    }
                    // A start in quadrant 3 and an end in quadrant 4 cross the midline below.
                    if (tpStart > 28 && tpStart <= 38 && tpEnd > 38)
                    {
                        int sindex = toothdownstandby.IndexOf(Convert.ToString(tpStart % 10));
                        int eindex = toothdown.IndexOf(Convert.ToString(tpEnd % 10));
                        if (sindex >= 0 && eindex >= 0)
                        {
                            g.DrawLine(ppBridge, x + 1 + 0.5f * fontsizeH * sindex + 0.3f * fontsizeH + 1.5f, y + 0.6f + 0.3f, x - toothdown.Length * fontsizeH * 0.5f + 0.5f * fontsizeH * eindex + 0.3f * fontsizeH + 1.5f, y + 0.5f + 0.1f);
                        }
                    }

                }
                if (thirdlost.Count > 0)
                {
                    for (int i = 0; i < thirdlost.Count; i++)
                    {
                        toothdownstandby = toothdownstandby.Replace(thirdlost[i], lostvalue);
                    }
                    g.DrawString(toothdownstandby, toothFont, Brushes.Black, x + 1 + 1.5f, y + 0.5f);
                }
            }
            if (toothdown != "" && toothdown != null)
            {
                // Lower-left digits are right-aligned in the same way as the upper-left ones.
                g.DrawString(toothdown, toothFont, Brushes.Black, x - toothdown.Length * fontsizeH * 0.48f - 1.5f, y + 0.5f);
                string[] brs = bridge(Convert.ToInt32(MidList[0]));
                foreach (var bs in brs)
                {
                    string[] tps = bs.Split(Convert.ToChar(","));
                    int tpStart = 0;
                    int tpEnd = 0;
                    tpStart = britooth(tps[0]);
                    tpEnd = britooth(tps[1]);
                    // Bridge inside quadrant 4.
                    if (tpStart > 38 && tpEnd <= 48)
                    {
                        int sindex = toothdown.IndexOf(Convert.ToString(tpStart % 10));
                        int eindex = toothdown.IndexOf(Convert.ToString(tpEnd % 10));
                        if (sindex >= 0 && eindex >= 0)
                        {
                            g.DrawLine(ppBridge, x - toothdown.Length * fontsizeH * 0.5f + 0.48f * fontsizeH * eindex + 0.3f - 1.5f, y + 0.5f + 0.1f, x - toothdown.Length * fontsizeH * 0.5f + 0.48f * fontsizeH * sindex + 0.3f * fontsizeH - 1.5f, y + 0.5f + 0.1f);
                        }
                    }
                }
                if (fourthlost.Count > 0)
                {
                    for (int i = 0; i < fourthlost.Count; i++)
                    {
                        toothdown = toothdown.Replace(fourthlost[i], lostvalue);
                    }
                    g.DrawString(toothdown, toothFont, Brushes.Black, x - toothdown.Length * fontsizeH * 0.48f - 1.5f, y + 0.5f);
                }
            }
        }
        /// <summary>
        /// Sorts the list ascending in place and concatenates the digits. Example: [3,1,2] gives
        /// "123"; an empty list gives an empty string.
        /// </summary>
        private string ToothpositionST(List<int> p)//对牙位进行排序按顺序打印
        {
            string toothposition = "";
            p.Sort();
            for (int i = 0; i < p.Count; i++)
            {
                toothposition = toothposition + p[i];
            }
            return toothposition;
        }
        /// <summary>
        /// Bubble sort into descending order, in place, followed by concatenation. Example: [1,3,2]
        /// becomes [3,2,1] and "321".
        /// </summary>
        private string toothposition(List<int> p)//对牙位进行排序按从大到小打印
        {
            string toothposition = "";
            //重复倒序排序
            for (int i = 0; i < p.Count - 1; i++)
            {
                for (int j = 0; j < p.Count - 1 - i; j++)
                {
                    if (p[j] < p[j + 1])
                    {
                        int temp = p[j];
                        p[j] = p[j + 1];
                        p[j + 1] = temp;
                    }
                }
            }
            for (int i = 0; i < p.Count; i++)
            {
                toothposition = toothposition + p[i];
            }
            return toothposition;
        }
        /// <summary>
        /// Start positions of lost teeth (kind 1) for the order, restricted to one category unless
        /// toothkindname is empty; blank values are skipped. With no rows it returns null, which
        /// lostTpostion treats as nothing lost.
        /// </summary>
        private string[] lost(int mid, string toothkindname)//假缺失
        {
            List<string> loststr = new List<string>();
            string lostsql = "";
            if (toothkindname == "")
            {
                lostsql = "select start from bridgeandlost where mid='" + mid + "' and kind='1'";
            }
            else
            {
                lostsql = "select start from bridgeandlost where mid='" + mid + "' and kind='1' and proname='" + SqlText(toothkindname) + "'";
            }
            SqlDataReader lostreader = classsql.gettable(lostsql);
            if (lostreader.HasRows)
            {
                while (lostreader.Read())
                {
                    if (Convert.ToString(lostreader[0]).Trim() != "")
                    {
                        loststr.Add(lostreader[0].ToString());
                    }
                }
            }
            else
            {
                return null;
            }
            lostreader.Close();
            lostreader.Dispose();
            classsql.con_close();
            return loststr.ToArray();
        }
        //记录缺失牙的牙位置顺序对应	
        private void lostTpostion(string[] lost)
        {
            // null means nothing lost. Each value is sorted by its tens digit into the quadrant
            // lists as its units digit in text; example: 23 adds "3" to secondlost. Tens other
            // than 1 to 4 are ignored, and non-numeric text throws.
            if (lost == null)
            {
                return;
            }
            for (int i = 0; i < lost.Length; i++)
            {
                int aa = Convert.ToInt32(lost[i]);
                switch (aa / 10)
                {
                    case 1:
                        firstlost.Add(Convert.ToString(aa % 10));
                        break;
                    case 2:
                        secondlost.Add(Convert.ToString(aa % 10));
                        break;
                    case 3:
                        thirdlost.Add(Convert.ToString(aa % 10));
                        break;
                    case 4:
                        fourthlost.Add(Convert.ToString(aa % 10));
                        break;
                    default:
                        break;
                }
            }
        }
        //桥的牙位
        private string[] bridge(int mid)
        {
            // Pairs "start,posend" for the order's bridges (kind 0), skipping rows where either
            // end is blank; Mdetail splits them on the comma and passes each half to britooth.
            List<String> la = new List<string>();
            string sql = "select start,posend from bridgeandlost where mid='" + mid + "' and kind='0'";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                while (reader.Read())
                {
                    if (Convert.ToString(reader["start"]).Trim() != "" && Convert.ToString(reader["posend"]).Trim() != "")
                    {
                        la.Add(reader["start"].ToString() + "," + reader["posend"].ToString());
                    }
                }
            }
            string[] aa = la.ToArray();
            reader.Close();
            reader.Dispose();
            classsql.con_close();
            return aa;
        }
        //打印桥的方法
        private void printbridge(string[] br, string toothp)
        {
        }
        //转化桥起始牙位为正常牙位
        private int britooth(string tt)
        {
            // Converts a bridge index from 1 to 32, counted in runs of eight per quadrant, into a
            // two-digit position; quadrants 1 and 3 count down from 8 to 1 and quadrants 2 and 4
            // count up. Example: 1 gives 18, 8 gives 11, 9 gives 21, 16 gives 28, 17 gives 38, 25
            // gives 41 and 32 gives 48. Values from 33 on match no case and return 0.
            int tp = 0;
            int ttp = Convert.ToInt32(tt);
            int quadrant = (ttp - 1) / 8;
            int index = ttp % 8;
            if (index == 0)
            {
                index = 8;
            }
            switch (quadrant)
            {
                //上颌左边
                case 0:
                    tp = 9 - index + 10;
                    break;
                //上颌右边
                case 1:
                    tp = index + 20;
                    break;
                //下颌右边
                case 2:
                    tp = 9 - index + 30;
                    break;
                //下颌左边
                case 3:
                    tp = index + 40;
                    break;
            }
            return tp;
        }
        //转化牙位为桥的起始位置
        private List<string> bridgeEach(int mid, string too)
        {
            string sql = "select TPosition from MDetail where MID=24 and ToothKind='真的' order by(TPosition)";
            SqlDataReader reader = classsql.gettable(sql);
            List<string> sb = new List<string>();
            if (reader.HasRows)
            {
                while (reader.Read())
                {
                    if (Convert.ToString(reader["tposition"]) != "")
                    {
                        sb.Add(reader["tposition"].ToString());
                    }
                }
            }
            reader.Close();
            reader.Dispose();
            classsql.con_close();
            return sb;
        }
        //查成分的单价金额
        private string price(int mid, string toothkind)
        {
            // Average unit price of a category on the order as text, empty when none.
            // tb_mb.pricelx picks the column: 实价, also the default, uses Price and any other value
            // uses RPrice. With SystemSet PrintDefinPrice 1, a hospital that has a price-range row
            // for the product gets the first pvalue price for that hospital and product instead of
            // the average.
            string princelx = "实价";
            string mechanic = "";
            string value = "";
            string Tbsql = "select * from tb_mb where mbid='" + MBid + "'";
            int PrintDefinPrice = Convert.ToInt32(classsql.GetFirst("Select Isnull(Value1,0) from SystemSet Where Kind='PrintDefinPrice'", 1));
            SqlDataReader Tbreader = classsql.gettable(Tbsql);
            if (Tbreader.HasRows)
            {
                Tbreader.Read();
                if (Convert.ToString(Tbreader["pricelx"]) != "")
                {
                    princelx = Tbreader["pricelx"].ToString();
                }
            }
            if (princelx == "实价")
            {
                if (PrintDefinPrice == 1)
                {
                    mechanic = " select Case Isnull((select top 1 hp.id from HospitalPriceRange hp  ";
                    mechanic = mechanic + " join Hospital h on hp.hid=h.id Where h.name=HName and PName=Toothkind),0)  ";
                    mechanic = mechanic + " when  0 then Cast( Sum(md.Price)/Count(md.MID) as decimal(10,2) ) ";
                    mechanic = mechanic + " else Isnull((Select top 1 Price from pvalue Where HID =(select id from hospital where name=HName) and PName =Toothkind),0) end pri ";
                    mechanic = mechanic + " from mdetail md join mechanic m on md.mid=m.id Where MID =" + mid + " and toothkind='" + SqlText(toothkind) + "' ";
                    mechanic = mechanic + " group by m.HName,md.toothkind ";
                }
                else
                {
                    // Average to two decimals. Example: prices 100, 100 and 130 give 330 / 3 =
                    // 110.00.
                    mechanic = "select distinct convert(decimal(15,2),SUM(mdetail.Price)/COUNT(MDetail.ID)) pri from mdetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                }
                SqlDataReader reader = classsql.gettable(mechanic);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]).Trim() != "")
                    {
                        value = reader[0].ToString();
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
            }
            else
            {
                if (PrintDefinPrice == 1)
                {
                    mechanic = " select Case Isnull((select top 1 hp.id from HospitalRPriceRange hp  ";
                    mechanic = mechanic + " join Hospital h on hp.hid=h.id Where h.name=HName and PName=Toothkind),0)  ";
                    mechanic = mechanic + " when  0 then Cast( Sum(md.RPrice)/Count(md.MID) as decimal(10,2) ) ";
                    mechanic = mechanic + " else Isnull((Select top 1 RPrice from pvalue Where HID =(select id from hospital where name=HName) and PName =Toothkind),0) end pri ";
                    mechanic = mechanic + " from mdetail md join mechanic m on md.mid=m.id Where MID =" + mid + " and toothkind='" + SqlText(toothkind) + "' ";
                    mechanic = mechanic + " group by m.HName,md.toothkind ";
                }
                else
                {
                    mechanic = "select distinct convert(decimal(15,2),SUM(mdetail.rprice)/COUNT(MDetail.ID)) rprice from mdetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                }
                SqlDataReader reader = classsql.gettable(mechanic);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]).Trim() != "")
                    {
                        value = reader[0].ToString();
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
            }
            Tbreader.Close();
            Tbreader.Dispose();
            classsql.con_close();
            return value;
        }
        //查成分的单价金额
        private string price(int mid, string toothkind, int Kind)
        {
            // Same lookup as the two-argument price, except that the hospital price-range branch
            // applies only when Kind is 1; any other Kind uses the plain average.
            string princelx = "实价";
            string mechanic = "";
            string value = "";
            string Tbsql = "select * from tb_mb where mbid='" + MBid + "'";
            int PrintDefinPrice = Convert.ToInt32(classsql.GetFirst("Select Isnull(Value1,0) from SystemSet Where Kind='PrintDefinPrice'", 1));
            SqlDataReader Tbreader = classsql.gettable(Tbsql);
            if (Tbreader.HasRows)
            {
                Tbreader.Read();
                if (Convert.ToString(Tbreader["pricelx"]) != "")
                {
                    princelx = Tbreader["pricelx"].ToString();
                }
            }
            if (princelx == "实价")
            {
                if (PrintDefinPrice == 1 && Kind == 1)
                {
                    mechanic = " select Case Isnull((select top 1 hp.id from HospitalPriceRange hp  ";
                    mechanic = mechanic + " join Hospital h on hp.hid=h.id Where h.name=HName and PName=Toothkind),0)  ";
                    mechanic = mechanic + " when  0 then Cast( Sum(md.Price)/Count(md.MID) as decimal(10,2) ) ";
                    mechanic = mechanic + " else Isnull((Select top 1 Price from pvalue Where HID =(select id from hospital where name=HName) and PName =Toothkind),0) end pri ";
                    mechanic = mechanic + " from mdetail md join mechanic m on md.mid=m.id Where MID =" + mid + " and toothkind='" + SqlText(toothkind) + "' ";
                    mechanic = mechanic + " group by m.HName,md.toothkind ";
                }
                else
                {
                    mechanic = "select distinct convert(decimal(15,2),SUM(mdetail.Price)/COUNT(MDetail.ID)) pri from mdetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                }
                SqlDataReader reader = classsql.gettable(mechanic);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]).Trim() != "")
                    {
                        value = reader[0].ToString();
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
            }
            else
            {
                if (PrintDefinPrice == 1 && Kind == 1)
                {
                    mechanic = " select Case Isnull((select top 1 hp.id from HospitalRPriceRange hp  ";
                    mechanic = mechanic + " join Hospital h on hp.hid=h.id Where h.name=HName and PName=Toothkind),0)  ";
                    mechanic = mechanic + " when  0 then Cast( Sum(md.RPrice)/Count(md.MID) as decimal(10,2) ) ";
                    mechanic = mechanic + " else Isnull((Select top 1 RPrice from pvalue Where HID =(select id from hospital where name=HName) and PName =Toothkind),0) end pri ";
                    mechanic = mechanic + " from mdetail md join mechanic m on md.mid=m.id Where MID =" + mid + " and toothkind='" + SqlText(toothkind) + "' ";
                    mechanic = mechanic + " group by m.HName,md.toothkind ";
                }
                else
                {
                    mechanic = "select distinct convert(decimal(15,2),SUM(mdetail.rprice)/COUNT(MDetail.ID)) rprice from mdetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                }
                SqlDataReader reader = classsql.gettable(mechanic);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]).Trim() != "")
                    {
                        value = reader[0].ToString();
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
            }
            Tbreader.Close();
            Tbreader.Dispose();
            classsql.con_close();
            return value;
        }
        //查成分求和的总金额
        private string SumPriceOrRPrice(int mid, string toothkind)
        {
            // Sum rather than average of Price or RPrice for a category, chosen by pricelx the
            // same way; empty when the sum is null. Example: 100, 100 and 130 give 330.00.
            string princelx = "实价";
            string mechanic = "";
            string value = "";
            string sql = "select * from tb_mb where mbid='" + MBid + "'";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                reader.Read();
                if (Convert.ToString(reader["pricelx"]) != "")
                {
                    princelx = reader["pricelx"].ToString();
                }
            }
            if (princelx == "实价")
            {
                mechanic = "select distinct convert(decimal(15,2),SUM(mdetail.Price)) pri from mdetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                SqlDataReader rd = classsql.gettable(mechanic);
                if (rd.HasRows)
                {
                    rd.Read();
                    if (Convert.ToString(rd[0]).Trim() != "")
                    {
                        value = rd[0].ToString();
                    }
                }
                rd.Close();
                rd.Dispose();
                classsql.con_close();
            }
            else
            {
                mechanic = "select distinct convert(decimal(15,2),SUM(mdetail.rprice)) rprice from mdetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                SqlDataReader rd = classsql.gettable(mechanic);
                if (rd.HasRows)
                {
                    rd.Read();
                    if (Convert.ToString(rd[0]).Trim() != "")
                    {
                        value = rd[0].ToString();
                    }
                }
                rd.Close();
                rd.Dispose();
                classsql.con_close();
            }
            reader.Close();
            reader.Dispose();
            classsql.con_close();
            return value;
        }
        //当产品维护中选择数量统计为统计小分类为0的时候就统计与小分类相关的产品所有的个数
        private bool allnum = false;
        /// <summary>
        /// Number of detail rows as text, "0" by default. Because &amp;&amp; binds before ||, the
        /// per-category count runs when the template has a 产品名称 field and MBlx is 0, or when
        /// ProductSet is "1"; otherwise every row of the order is counted. allnum records which
        /// branch ran, and print reads it before its next call.
        /// </summary>
        private string num(int mid, string toothkind)
        {
            string nums = "0";
            string product = "select XMNAME from V_DY where MBID ='" + MBid + "' and XMNAME='产品名称'";
            SqlDataReader pro = classsql.gettable(product);
            if (pro.HasRows && MBlx == 0 || ProductSet(MBid) == "1")
            {
                allnum = false;
                string sql = "select count(toothkind) from MDetail where mid='" + mid + "' and toothkind='" + SqlText(toothkind) + "'";
                SqlDataReader reader = classsql.gettable(sql);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]) != "")
                    {
                        nums = reader[0].ToString();
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
            }
            else
            {
                allnum = true;
                string sql = "select count(toothkind) from MDetail where mid='" + mid + "'";
                SqlDataReader reader = classsql.gettable(sql);
                if (reader.HasRows)
                {
                    reader.Read();
                    if (Convert.ToString(reader[0]) != "")
                    {

                        nums = reader[0].ToString();
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
            }
            pro.Close();
            pro.Dispose();
            classsql.con_close();
            return nums;
        }
        //查小计
        private string xiaoji(int mid, string toothkind)
        {
            // The sum is parsed as a float and printed again; ".00" is appended only when no
            // decimal point remains. Example: 120.00 becomes 120 and then 120.00, while 12.50
            // becomes 12.5. An empty sum makes Convert.ToSingle throw, which print's per-field
            // catch reports.
            float total = Convert.ToSingle(SumPriceOrRPrice(mid, toothkind));
            string subtotal = Convert.ToString(total);
            string[] point = subtotal.Split(Convert.ToChar("."));
            if (point.Length < 2)
            {
                subtotal = subtotal + ".00";
            }
            return subtotal;
        }
        //合计方法
        private string hj(int id)
        {
            // Order total as text, "0" when blank: Mechanic.rprice when the template's pricelx is
            // 报价, Mechanic.sub in every other case.
            string princelx = "实价";
            string Tbsql = "select * from tb_mb where mbid='" + MBid + "'";
            string total = "0";
            SqlDataReader Tbreader = classsql.gettable(Tbsql);
            if (Tbreader.HasRows)
            {
                Tbreader.Read();
                if (Convert.ToString(Tbreader["pricelx"]).Trim() != "")
                {
                    princelx = Tbreader["pricelx"].ToString();
                }
            }
            if (princelx == "报价")
            {
                string PriceSql = "select rprice from Mechanic where id='" + id + "'";
                SqlDataReader PriceReader = classsql.gettable(PriceSql);
                if (PriceReader.HasRows)
                {
                    PriceReader.Read();
                    if (Convert.ToString(PriceReader[0]).Trim() != "")
                    {
                        total = PriceReader[0].ToString();
                    }
                }
                PriceReader.Close();
                PriceReader.Dispose();
                classsql.con_close();
            }
            else
            {
                string PriceSql = "select sub from Mechanic where id='" + id + "'";
                SqlDataReader PriceReader = classsql.gettable(PriceSql);
                if (PriceReader.HasRows)
                {
                    PriceReader.Read();
                    if (Convert.ToString(PriceReader[0]).Trim() != "")
                    {
                        total = PriceReader[0].ToString();
                    }
                }
                PriceReader.Close();
                PriceReader.Dispose();
                classsql.con_close();
            }
            Tbreader.Close();
            Tbreader.Dispose();
            classsql.con_close();
            return total;
        }
        //返回牙位排序数组
        private string[] toothSUM(List<string> sum)
        {
            // Collapses repeats: a value that appears two or more times is kept twice, others
            // once, in order of first appearance, and the input list ends up empty. Example:
            // [11,11,11,12] gives [11,11,12].
            List<string> aaa = new List<string>();
            while (sum.Count != 0)
            {
                int howmany = HowMany(sum, sum[0]);
                string oldsum = sum[0];
                if (howmany >= 2)
                {
                    aaa.Add(sum[0]);
                    aaa.Add(sum[0]);
                }
                else
                {
                    aaa.Add(sum[0]);
                }
                for (int i = 0; i < howmany; i++)
                {
                    sum.Remove(oldsum);
                }
            }
            return aaa.ToArray();
        }
        //判断排序数组里面一个牙位出现的次数
        private int HowMany(List<string> s, string o)
        {
            // Counts exact string matches of o in s.
            int a = 0;
            foreach (string add in s)
            {
                if (add == o)
                {
                    a++;
                }
            }
            return a;
        }
        //查询牙位 和桥相关牙位并排序
        private List<string> toothsum(int mid)
        {
            // MDetail positions of mid plus lost-tooth starts (kind 1) of MidList[0] not already
            // present, sorted as strings; when mid has no detail rows the list stays empty.
            List<string> la = new List<string>();
            string sql = "select MDetail.TPosition from MDetail where MID='" + mid + "'";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                while (reader.Read())
                {
                    if (Convert.ToString(reader[0]).Trim() != "")
                    {
                        la.Add(reader[0].ToString());
                    }
                }
                reader.Close();
                reader.Dispose();
                classsql.con_close();
                string cmdstr1 = "select Start from BridgeAndLost where MID ='" + Convert.ToInt32(MidList[0]) + "' and Kind=1";
                SqlDataReader thereader1 = classsql.gettable(cmdstr1);
                if (thereader1.HasRows)
                {
                    while (thereader1.Read())
                    {
                        if (la.IndexOf(thereader1[0].ToString()) < 0)
                        {
                            la.Add(thereader1[0].ToString());
                        }
                    }
                }
                thereader1.Close();
                thereader1.Dispose();
                classsql.con_close();
            }
            else
            {
                reader.Close();
                reader.Dispose();
                classsql.con_close();

            }
            la.Sort();
            return la;
        }
        //判断符号
        private bool ISchecked(string s, string v)
        {
            // Plain substring test: true when v occurs anywhere inside s.
            if (s.IndexOf(v) >= 0)
            {
                return true;
            }
            return false;
        }
        //取主表的值
        private string svalue(string s, int mid)
        {
            /*
            Dname                        医生姓名
            Pname                        患者姓名
            FinishDate                   订单完成时间
            Hname                        医院名称
            */
            string sql = "";
            // Builds a select of the requested Mechanic columns with Chinese labels as aliases and
            // returns each label followed by its value and a space; blank values become a space.
            // Example: s naming Pname and Hname gives "患者姓名<value> 医院名称<value> ". If no name
            // matches, the result is empty.
            string ss = "";
            string nn = "";
            if (ISchecked(s, "Dname"))
            {
                sql = sql + "Dname as 医生姓名,";
            }
            if (ISchecked(s, "Pname"))
            {
                sql = sql + "Pname as 患者姓名,";
            }
            if (ISchecked(s, "Hname"))
            {
                sql = sql + "Hname as 医院名称,";
            }
            if (ISchecked(s, "FinishDate"))
            {
                sql=sql + "FinishDate as 制作时间,";
            }

            if (sql != "")
            {
                sql = sql.Remove(sql.Length - 1, 1);
                SqlDataReader reader;
                string cmdstr = "select " + sql + " from Mechanic where id='" + mid + "'";
                reader = (classsql.gettable(cmdstr));
                if (reader.HasRows)
                {
                    reader.Read();
                    for (int i = 0; i < reader.FieldCount; i++)
                    {
                        if (Convert.ToString(reader[i]) == "")
                        {
                            nn = " ";
                        }
                        else
                        {
                            nn = reader[i].ToString();
                        }
                        ss = ss + reader.GetName(i) + nn + " ";
                    }

                }
            }
            return ss;
        }
        //根据产品名称查询牙位所属toothkind
        private string proAndTops(string s, string mid)
        {
            // Text listing the categories and/or positions of order mid, depending on which of
            // Toothkind and TPosition appear in s. With both, each category is followed by
            // dbo.getTpos for it; with Toothkind alone, names only; with TPosition alone, every
            // position. The result begins with a space.
            string tooth = " ";
            string tookinds;
            if (ISchecked(s, "Toothkind"))
            {
                tookinds = "select distinct toothkind from MDetail where mid='" + SqlText(mid) + "'";
                SqlDataReader reader = classsql.gettable(tookinds);
                if (ISchecked(s, "TPosition"))
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            if (Convert.ToString(reader["toothkind"]) != "")
                            {
                                string topps = "select dbo.getTpos('" + SqlText(mid) + "','" + SqlText(reader["toothkind"].ToString()) + "')";
                                SqlDataReader topreader = classsql.gettable(topps);
                                if (topreader.HasRows)
                                {
                                    topreader.Read();
                                    if (Convert.ToString(topreader[0]) != "")
                                    {
                                        tooth = tooth + reader["toothkind"].ToString() + " " + topreader[0].ToString() + " ";
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            tooth = tooth + Convert.ToString(reader["toothkind"]) + " ";
                        }
                    }
                }
            }
            if (ISchecked(s, "TPosition") && !ISchecked(s, "Toothkind"))
            {
                string toppp = "select tposition from MDetail where mid='" + SqlText(mid) + "'";

                SqlDataReader tregader = classsql.gettable(toppp);
                if (tregader.HasRows)
                {
                    while (tregader.Read())
                    {
                        tooth = tooth + Convert.ToString(tregader["tposition"]) + " ";
                    }
                }
            }
            return tooth;
        }
        #region 遮住窗体关闭按钮
        public static void DisableCloseButton(System.Windows.Forms.Form form)
        {
            // Removes the last item of the window's system menu by position and redraws the menu
            // bar; in a standard system menu that item is Close, so the title-bar close button
            // becomes unavailable. Handles are passed as 32-bit ints.
            int Hmenu;
            int count;
            IntPtr h = form.Handle;
            Hmenu = GetSystemMenu(h.ToInt32(), 0);
            count = GetMenuItemCount(Hmenu);
            RemoveMenu(Hmenu, count - 1, MF_BYPOSITION | MF_DISABLED);
            DrawMenuBar(form.Handle.ToInt32());
        }
        #endregion

        /// <summary>
        /// 得到模版中上次制作的人
        /// </summary>
        /// <param name="mid">mechanicid</param>
        /// <returns></returns>
        private string LastPreson(int mid)
        {
            // Distinct EName values of the order's MDDetail rows, each followed by a space after
            // an initial space; no rows give a single space.
            string s = " ";
            string sql = "select distinct EName from MDDetail where MID='" + mid + "'";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                while (reader.Read())
                {
                    s = s + Convert.ToString(reader["ename"]) + " ";
                }
            }
            return s;
        }
        /// <summary>
        /// 打印定价的
        /// </summary>
        /// <param name="id">mechanicid</param>
        /// <returns></returns>
        private bool isprintpriced(int id)
        {
            // True when the order's hospital, matched by name, has a CusKind listed in SystemSet
            // NoMoneyPrintCusKind; print then leaves out every price field.
            bool ISPrice = false;
            string sql = "select * from Mechanic as M JOIN Hospital AS H ON M.HName=H.Name ";
            sql = sql + " WHERE H.CusKind IN (Select VALUE1 FROM SystemSet WHERE Kind='NoMoneyPrintCusKind') AND M.ID=" + id;
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                ISPrice = true;
            }
            reader.Close();
            reader.Dispose();
            classsql.con_close();
            return ISPrice;
        }


        /// <summary>
        /// 查找鉴别带于小分类toothkind
        /// </summary>
        /// <param name="mid">mechanicID</param>
        /// <param name="toothkind">小分类名</param>
        public string[] GuiJin(int mid, string toothkind, string mname)
        {
            // Three strings for material mname under category toothkind: [0] unit price MSub /
            // MCount to two decimals, with MCount 0 divided as 1; [1] MCount followed by g, 0g
            // when blank; [2] MSub. Without a matching row all three slots are null, which print
            // reads as no override. Example: MSub 30 and MCount 3 give 10.00, 3g and 30.
            string[] guijin = new string[3];
            string sql = "select  cast(MSub /(case when MCount=0 then 1 else  MCount end) as decimal(15,2)) as pr,MCount,msub from BInMaterial where MID=" + mid + " and proname='" + SqlText(toothkind) + "' and mname='" + SqlText(mname) + "'";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                reader.Read();
                guijin[0] = Convert.ToString(reader["pr"]);//单价
                string m = Convert.ToString(reader["MCount"]);
                if (m == "")
                {
                    m = "0";
                }
                guijin[1] = m + "g";//数量
                guijin[2] = Convert.ToString(reader["msub"]);//小计值
            }
            reader.Close();
            reader.Dispose();
            classsql.con_close();
            return guijin;
        }
        //生成发货单号
        /// <summary>
        /// 出厂编号
        /// </summary>
        /// <param name="id">当前模型ID</param>
        /// <returns>编号字符串</returns>
        private string FacturePH(int id)
        {
            // Builds a factory number from the server's current date as YYYYMMDD plus a four-digit
            // serial, writes it to this order's Material column and returns it.
            string sqlearn = " ";
            string Mark = "";
            try
            {
                DataTable dtput = new DataTable();
                //找当前服务器系统时间
                sqlearn = "select convert(varchar(10),GETDATE(),120)";
                SqlDataReader Dtreader = classsql.gettable(sqlearn);
                if (Dtreader.HasRows)
                {
                    Dtreader.Read();
                    string[] Systemtime = Dtreader[0].ToString().Split(Convert.ToChar("-"));
                    Mark = Systemtime[0] + Systemtime[1] + Systemtime[2];
                }
                else
                {
                    return sqlearn;
                }
                //查询结束释放资源
                Dtreader.Close();
                Dtreader.Dispose();
                classsql.con_close();

                // The greatest stored Material string, sorted as text, decides the serial: if its
                // first eight characters equal today's date the last four digits are incremented
                // until IDhave finds the number unused, otherwise the serial restarts at 0001.
                // Example: last serial 0007 gives 0008, or 0009 when 0008 is taken; 9999 + 1
                // formats as 10000.
                sqlearn = "select distinct Material  from Mechanic  order by Material ";
                dtput = classsql.getDt(sqlearn);
                //如果有数据
                if (dtput.Rows.Count > 0)
                {
                    if (dtput.Rows[dtput.Rows.Count - 1][0] != DBNull.Value)
                    {
                        //判断最后一条材料字符是否和系统日期相等

                        sqlearn = dtput.Rows[dtput.Rows.Count - 1][0].ToString();
                        if (Mark == sqlearn.Substring(0, 8))
                        {
                            sqlearn = sqlearn.Substring(sqlearn.Length - 4);
                            do
                            {
                                //如果等于则加1并且判断编号是否已经被占用
                                sqlearn = string.Format("{0:0000}", Convert.ToInt32(sqlearn) + 1);
                            }
                            while (IDhave(Mark + sqlearn));
                        }
                        else
                        {
                            sqlearn = "0001";
                        }
                    }
                    else
                    {
                        //如果查询出来为空
                        sqlearn = "0001";
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message + "| FacturePH");
            }
            sqlearn = Mark + sqlearn;
            classsql.getsqlcom("update mechanic set Material ='" + sqlearn + "' where id=" + id);
            return sqlearn;
        }
        //检测出厂编号是否存在
        private bool IDhave(string IDfor)
        {
            // True when some order already stores this Material value.
            string sql = "";
            sql = "select * from mechanic where material='" + SqlText(IDfor) + "' ";
            SqlDataReader reader = classsql.gettable(sql);
            if (reader.HasRows)
            {
                reader.Close();
                reader.Dispose();
                classsql.con_close();
                return true;
            }
            reader.Close();
            reader.Dispose();
            classsql.con_close();
            return false;
        }
        //根据索引查小分类 0为第一个小分类
        private string Toothkind(int id, int index)
        {
            // Category name at a zero-based index among the order's distinct categories; the order
            // by sits after -- inside the SQL text, so the server decides the order. An index past
            // the end throws.
            string result = "";
            DataTable dt = new DataTable();
            result = "select distinct toothkind from mdetail where mid=" + id + " --order by toothkind";
            dt = classsql.getDt(result);
            if (dt.Rows.Count > 0)
            {
                result = dt.Rows[index][0].ToString();
            }
            return result;
        }
        /// <summary>
        ///查该MODEL是否小分类打印
        /// </summary>
        /// <param name="mbid">该模板的说明ID</param>
        /// <returns></returns>
        public int HowManytooth(int mbid)
        {
            // Categories per card from the template, 0 when null; PrintPage treats 0 as all
            // categories on one card.
            string result = "select isnull(howmanytoothkind,0) howmanytoothkind from tb_mb where mbid=" + mbid;
            result = classsql.GetFirst(result);
            return Convert.ToInt16(result);
        }
        /// <summary>
        /// 返回url
        /// </summary>
        /// <param name="mid">技工主表的ID</param>
        /// <returns></returns>
        public string UrlEwm(int mid)
        {
            // QR payload: the CapQRCode setting followed by &MNO=<FactureNo>&MTM= and the
            // InputDate timestamp from GetWeixinDateTime; without an order row only the prefix is
            // returned.
            string head = "";
            string str = "";
            DataTable dt = new DataTable();
            head = classsql.GetFirst("select Value1 from SystemSet where kind='CapQRCode'");
            str = "select '&MNO='+FactureNo+'&MTM=' FactureNo,convert(varchar(50),InputDate,121) InputDate from Mechanic where id=" + mid;
            dt = classsql.getDt(str);
            if (dt.Rows.Count > 0)
            {
                head = head + dt.Rows[0][0] + GetWeixinDateTime(Convert.ToDateTime(dt.Rows[0][1]));
            }
            return head;
        }
        /// <summary>
        /// 生成时间戳
        /// </summary>
        /// <param name="dateTime"></param>
        /// <returns></returns>
        public long GetWeixinDateTime(DateTime dateTime)
        {
            // Ticks count 100-nanosecond steps, so dividing the difference by 10,000,000 gives
            // whole seconds since the 1970 epoch, from which 28800 seconds are taken off.
            DateTime dateStart = new DateTime(1970, 1, 1);
            //与标准时间差8个小时
            return (dateTime.Ticks - dateStart.Ticks) / 10000000 - 60 * 60 * 8;
        }
        /// <summary>
        /// 产品年限日期
        /// </summary>
        /// <returns></returns>
        private string LastDate(int MBid, int mid)
        {
            // tb_mb.LastYearKind, default "11", is read as two flags: a second character of 1
            // takes the smallest LastYear among the order's products, anything else the largest; a
            // first character of 1 prints today shifted by that many years as Y/M/D without
            // padding, otherwise only the shifted year. Example: "11" with LastYear 5 gives the
            // current year + 5, then month and day.
            string result = "";
            string sql = "select isnull(LastYearKind,11) from tb_mb where MBID=" + MBid;
            string num = classsql.GetFirst(sql);
            sql = "select top 1 isnull(LastYear,0) from product p left join MDetail m on p.Name=M.ToothKind where m.MID=" + mid + " order by LastYear ";
            if (num.Substring(1) == "1")
            {
                sql = sql + " asc";
            }
            else
            {
                sql = sql + " desc";
            }
            result = classsql.GetFirst(sql);
            if (num.IndexOf("1") == 0)
            {
                result = System.Convert.ToString(System.DateTime.Now.Year + System.Convert.ToInt32(result)) + "/" + System.DateTime.Now.Month.ToString() + "/" + System.DateTime.Now.Day.ToString();
            }
            else
            {
                result = System.Convert.ToString(System.DateTime.Now.Year + System.Convert.ToInt32(result));
            }
            return result;
        }

        /// <summary>
        /// 多产品产品名查询
        /// </summary>
        /// <returns></returns>
        private string ProductSet(int mbid)
        {
            // Layout code as text, "0" when null; callers trim it and compare it with 0, 1, 3 or a
            // code starting with 2.
            string sql = "select isnull(ProductSet,0) from tb_mb where MBID=" + mbid;
            return classsql.GetFirst(sql);
        }
        //查询订单不能维护的小分类
        private List<string> NotInCard(int Mid)
        {
            //动态加载需打印产品小分类
            List<string> lis = new List<string>();
            // Product names that the order's hospital has listed in ProductNotCard; PrintPage
            // removes them from the categories of kind-1 templates.
            DataTable dtpcode = new DataTable();
            string sql = "select distinct p.Name from Product p join ProductNotCard pnc on p.ID=pnc.PID ";
            sql = sql + " join Hospital h on pnc.HID=h.ID join Mechanic m on m.HName=h.Name ";
            sql = sql + "where m.id=" + Mid;
            dtpcode = classsql.getDt(sql);
            for (int i = 0; i < dtpcode.Rows.Count; i++)
            {
                lis.Add(Convert.ToString(dtpcode.Rows[i][0]));
            }
            return lis;
        }

        /// <summary>
        /// 制作要求
        /// </summary>
        /// <param name="MID"></param>
        /// <returns></returns>
        public string OrderState(int MID)
        {
            string sql = "";
            DataTable dt = new DataTable();
            // Each CASE yields text or null; only non-empty values are joined below.
            sql = "select (case when ReDoKind=1 then '重做' when ReDoKind=0 then '返修' end) 返工类型, ";
            sql = sql + " (case when IsFree =1 then '免费' else '' end) 是否免费,";
            sql = sql + " (case when TryState =1 then '未试戴' when TryState=2 then '试戴中' when TryState=3 then '试戴返回' end) 试戴状态";
            sql = sql + " from Mechanic where ID=" + MID;
            dt = classsql.getDt(sql);
            sql = " ";
            if (dt.Rows.Count > 0)
            {
                for (int k = 0; k < dt.Columns.Count; k++)
                {
                    if (Convert.ToString(dt.Rows[0][k]) != "")
                    {
                        sql = sql + dt.Rows[0][k].ToString() + ",";
                    }
                }
            }
            // The text started as a space, so Remove drops either the last comma or that space.
            // Example: a free order with ReDoKind 1 gives 重做,免费; with no order row the result is
            // empty.
            sql = sql.Remove(sql.Length - 1).Trim();
            return sql;
        }
        /// <summary>
        /// 是否修正完毕
        /// </summary>
        /// <param name="MID"></param>
        /// <returns></returns>
        bool isFinised(int MID)
        {
            //首先判断是否修正过，没有修正过就直接显示
            string sql = "select * from mechanic where id=" + MID + " and NeedSend=2 ";
            // True when no row of the order has NeedSend=2, that is when GetFirst returns an empty
            // string; only then does a sendtime field with sendTimeStyle 1 print the current time.
            if (classsql.GetFirst(sql) == "")
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// 查询小分类的别名
        /// </summary>
        /// <returns></returns>
        private List<string> OtherNameList(List<string> productName)
        {
            // One alias per name, in the same order, from the Product row matched to that category
            // of MidList[0]; an empty alias is kept as its GetFirst result so positions stay
            // aligned with the input list.
            List<string> lis = new List<string>();
            string sql = "";
            for (int i = 0; i < productName.Count; i++)
            {
                sql = "SELECT distinct Product.othername FROM MDetail ";
                sql = sql + "INNER JOIN Mechanic ON MDetail.MID = Mechanic.ID INNER JOIN Product ON MDetail.ToothKind = Product.Name ";
                sql = sql + "where Mechanic.ID=" + Convert.ToInt32(MidList[0]) + " and mdetail.toothkind='" + SqlText(productName[i]) + "'";
                sql = classsql.GetFirst(sql);
                lis.Add(sql);
            }
            return lis;
        }
    }
}
