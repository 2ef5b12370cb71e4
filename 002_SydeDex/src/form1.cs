/*
 * Prints labels from a stored template. ClassAddControl loads the template's element rows from the
 * v_dy view for MBid. Each time the PrintDocument raises PrintPage, it draws one page for the
 * order id at the head of MidList. Each element row is a barcode, a text field looked up by a
 * table-and-column key in Mechanic, MDetail or systemset, a fixed or run-time value, a rectangle
 * or a line, all placed in millimetres; tooth rows pass dental position codes to Mdetail, which
 * sorts them and arranges them around an optional cross. my() must run first to set the connection
 * string and attach the page handler, and MidList and MBid are static, so every instance shares
 * them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;

using BarcodeLib;
using DentalLibrary;

namespace SydeDex
{
    public partial class FrmPrint : Form
    {
        #region 变量定义
        private static int label_name_selected = 0;
                
        //母板id
        private static int mbid = 0;

        //行间距
        private static int hj = 0;


        private static float ScreenW = 0;
        private static float ScreenH = 0;
        /// <summary>
        /// Static, so this Panel, the PictureBox and the Label below are single objects shared by
        /// every FrmPrint instance.
        /// </summary>
        private static Panel panel = new Panel();
        public static float h = 0;
        public static float w = 0;
        public static double MR_bl = 1;
        public static PictureBox pbE = new PictureBox();
        private static Label peL = new Label();
        private static string linename = "";
        // Text of a barcode placeholder on the canvas; handlers find barcodes by it.
        private const string BarcodeText = "llIIlllllIIllIIIIllllIIIIIIllllllllIIlllllIIllIIIIllllIIIIIIllllll";
        #endregion
        
    }
    /// <summary>
    /// Holds a reference to another Control alongside its own Control base; CtrCopy duplicates the
    /// wrapper, not the wrapped control.
    /// </summary>
    class Mycontrol : Control
    {
        internal Control ctrl;
        //为了方便在子类中的克隆方法累访问该成员，于是将访问类型设为internal
        internal Mycontrol(Control ctr)
        {
            this.ctrl = ctr;
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy: the returned Mycontrol's ctrl points to the same
        /// Control object as this one, so changes made through either copy reach the same control.
        /// </summary>
        internal Mycontrol CtrCopy()
        {
            return (Mycontrol)this.MemberwiseClone();
        }
    }
    /// <summary>
    /// Draws one template label per print page; the barcode encoder and the SQL helper are kept per
    /// instance and reused for every element and page.
    /// </summary>
    public class ClassAddControl
    {
        #region --产生条形码--
        BarcodeLib.Barcode bar = new Barcode();
        private ClassSQL classsql = new ClassSQL();
        #endregion

        // 20121127
        private string timelx()
        {
            // Turns the template's timelx setting into the current local time as text. A format
            // name outside the five cases leaves the result empty, so a printtime element draws
            // nothing; a template with no tb_mb row falls back to the short date.
            string printTime = "";

            string s_timelx = "select timelx from tb_mb where mbid='" + MBid + "'";

            SqlDataReader drtimelx = classsql.gettable(s_timelx);
            if (drtimelx.HasRows)
            {
                drtimelx.Read();
                switch (drtimelx[0].ToString())
                {
                    case "YYYY-MM-DD":
                        // ToShortDateString follows the current culture, so the printed order of
                        // year, month and day may differ from the YYYY-MM-DD label.
                        printTime = DateTime.Now.ToShortDateString();
                        break;
                    case "YYYY-MM-DD 0:00:00":
                        printTime = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString();
                        break;
                    case "MM-DD-YYYY":
                        // Month and day are not zero-padded, here or in the two formats below:
                        // month 3 and day 5 give 3-5-, then the four-digit year.
                        printTime = DateTime.Now.Month.ToString() + "-" + DateTime.Now.Day.ToString()
                            + "-" + DateTime.Now.Year.ToString();
                        break;
                    case "YYYY-MM":
                        printTime = DateTime.Now.Year.ToString() + "-" + DateTime.Now.Date.Month.ToString();
                        break;
                    case "MM-DD":
                        printTime = DateTime.Now.Date.Month.ToString() + "-" + DateTime.Now.Day.ToString();
                        break;
                }
            }
            else
            {
                printTime = DateTime.Now.ToShortDateString();
            }
            // The reader and the helper connection are closed before returning, because the caller
            // goes on issuing queries through the same classsql.
            drtimelx.Close();
            classsql.con_close();

            return printTime;
        }
        #region 设置模板加载指定的母板数据
        /// <summary>
        /// Template id used by every query in this class; it is static, so setting it on one
        /// instance changes it for all.
        /// </summary>
        public static int MBid=13;
        /// <summary>
        /// Multiplier on font line height for stacked MDetail values and tooth rows. It is replaced
        /// from tb_mb.rowpicth at the start of every page, so the 1.5 default only matters when the
        /// template has no tb_mb row.
        /// </summary>
        public static float RowPicth = (float)1.5;
        /// <summary>
        /// Queue of order ids still to print; PrintPage reads MidList[0] and removes it.
        /// MidListCopy must hold the full list so the queue can be refilled after the last page.
        /// </summary>
        public static List<string> MidList = new List<string>();
        public static List<string> MidListCopy = new List<string>();
        public static string orderID = "";
        #endregion
        #region 设置模板打印指定的母板数据
        /// <summary>
        /// Drawn by template rows whose field is operator; an empty value skips those rows.
        /// </summary>
        public static string NowOperator = "操作员";
        #endregion
        
        #region 打印单张价签用到

        #region
        /// <summary>
        /// Prints through MyPrintD_PrintPage once my() has attached that handler.
        /// </summary>
        public PrintDocument MyPrintD = new PrintDocument();
        /// <summary>
        /// Must run before printing: loads regedit.xml from the application folder, copies the
        /// connection string it yields into ClassSQL and subscribes the page handler. Each call
        /// adds another subscription, and the handler then runs once per subscription for every
        /// page.
        /// </summary>
        public void my()
        {
            XMLRead i_Read = new XMLRead();
            i_Read.xmlWAndR(Application.StartupPath + "/regedit.xml");

            ClassSQL.M_str_sqlcon = XMLRead.SQLconn_str;

            MyPrintD.PrintPage += new PrintPageEventHandler(MyPrintD_PrintPage);
        }
        // 20121121c
        public static int MID = 1;
        /// <summary>
        /// Draws one page for MidList[0]. Rows of v_dy are copied into All as strings. Columns
        /// used: 1 element kind, 2 table-and-column key, 3 font name, 4 font size, 5 underline
        /// flag, 6 top, 7 left, 8 bold flag, 9 height, 10 width, 11 and 12 page height and width
        /// (taken from row 0), 13 custom text.
        /// </summary>
        public void MyPrintD_PrintPage(object sender, PrintPageEventArgs e)
        {
            DataSet ds = new DataSet();// 一次模板数据
            // 20121121c
            ds = classsql.getDataSet("select * from v_dy where mbid="+MBid, "v_dy");
            float Xpixel = e.Graphics.DpiY;
            #region 设置条形码的类型
            // Code 128 set C encodes only digits, in pairs.
            bar.EncodedType = BarcodeLib.TYPE.CODE128C;
            string   s_rowpicth = "select rowpicth from tb_mb where mbid='" + MBid + "'";
            SqlDataReader dr = classsql.gettable(s_rowpicth);
            if (dr.HasRows)
            {
                dr.Read();

                // Read once per page and used for all line stacking below.
                RowPicth = Convert.ToSingle(dr[0]);
            }
            dr.Close();
            classsql.con_close();
            #endregion
            #region 母版数据不为空
            // With no template rows nothing is drawn and HasMorePages keeps its default of false,
            // so the job ends after one blank page and MidList is left unchanged.
            int row = ds.Tables["v_dy"].Rows.Count;
            int col = ds.Tables["v_dy"].Columns.Count;
            if (row > 0)
            {
                string[][] All = new string[row][];
                for (int i = 0; i < row; i++)
                {
                    All[i] = new string[col];
                    for (int j = 0; j < col; j++)
                    {
                        All[i][j] = Convert.ToString(ds.Tables["v_dy"].Rows[i][j]);
                    }
                }
                              
                // 20121121b 纸张大小必须在PrintPage中设置，这样才有效
                // 20121212 height=1480  width=1050
                int width = Convert.ToInt32(Convert.ToSingle(All[0][12]) / 25.4 * 100);
                // Template sizes, both height here and width above, are in millimetres, and
                // PaperSize takes hundredths of an inch. A stored width of 150 gives 590.6, rounded
                // to 591, about 5.91 in.
                int height = Convert.ToInt32(Convert.ToSingle(All[0][11]) / 25.4 * 100);
                MyPrintD.DefaultPageSettings.PaperSize = new PaperSize("Custom", width, height);
                // From here on all coordinates, sizes and font heights are in millimetres, the
                // same unit as the stored template values.
                e.Graphics.PageUnit = GraphicsUnit.Millimeter;
                string sql = "";
                for (int i = 0; i <= MidList.Count - 1; i++)
                {
                    Graphics g = e.Graphics;
                 
                    // Collects every value drawn by MDetail text rows for this order. Later 牙位
                    // rows look up tooth codes for these values, so a tooth row shows something
                    // only if such a row comes before it in v_dy order.
                    List<string> toothposition2 = new List<string>();
                    for (int j = 0; j < row; j++)
                    {
                        // 20121129 根据mid得到factureno编号
                        #region 根据mid得到factureno编号
                        SqlConnection sqlCon = new SqlConnection(ClassSQL.M_str_sqlcon);
                        // Looks up the factureno of the order at the head of MidList. The same
                        // text feeds both barcode rows and orderid rows, and the query runs again
                        // for every template row.
                        string cmd = " select factureno from mechanic where id=@id";
                        SqlCommand sqlCmd = new SqlCommand(cmd, sqlCon);
                        sqlCmd.Parameters.AddWithValue("@id", MidList[0]);
                        sqlCon.Open();
                        string txt = (string)sqlCmd.ExecuteScalar();
                        sqlCon.Close();
                        #endregion

                        float Top = Convert.ToSingle(All[j][6]);
                        float Left = Convert.ToSingle(All[j][7]);
                        float lineW = Convert.ToSingle(All[j][10]);
                        float lineH = Convert.ToSingle(All[j][9]);
                        Image ig;
                        // Barcode width and height come from columns 10 and 9 as whole numbers,
                        // and the image's top-left corner is placed at Left, Top.
                        if (All[j][1] == "条形码")
                        {
                            ig = bar.Encode(bar.EncodedType, txt, Color.Black, Color.White, Convert.ToInt32(All[j][10]), Convert.ToInt32(All[j][9]));
                            g.DrawImage(ig, Convert.ToSingle(All[j][7]), Convert.ToSingle(All[j][6]));
                        }
                        // 20121121b
                        else if (All[j][2] != null && All[j][2]!="" && All[j][1]!="条形码")
                        {
                            // 20121206 对数据库中的TEXT进行分割，得到表名和字段名
                            // 20121208 如果字段为系统设置表中的数据，则对表名也要分割
                            string[] str1 = All[j][2].Split('.');
                            FontStyle fBIU;
                            // Column 5 True with column 8 False gives underline only, and both
                            // True gives bold and underline. Any other pairing, including values
                            // that are neither True nor False, gives regular.
                            if (All[j][5] == "True" && All[j][8] == "True")
                            {
                                fBIU = FontStyle.Bold | FontStyle.Underline;
                            }
                            else if (All[j][5] == "True" && All[j][8] == "False")
                            {
                                fBIU = FontStyle.Underline;
                            }
                            else if (All[j][5] == "False" && All[j][8] == "True")
                            {
                                fBIU = FontStyle.Bold;
                            }
                            else
                            {
                                fBIU = FontStyle.Regular;
                            }
                            System.Drawing.Font ft = new Font(All[j][3], Convert.ToSingle(All[j][4]), fBIU);
                             

                            // Unknown table names draw nothing. A continue in these cases skips to
                            // the next template row.
                            switch (str1[0]) 
                            {
                                case "Mechanic":
                                    // Draws the first value of the named Mechanic column for this
                                    // order; with no row the element is skipped.
                                    sql = " select " + str1[1] + " from Mechanic where id ='" + Convert.ToInt32(MidList[0]) + "'";
                                    {
                                        SqlDataReader drH = classsql.gettable(sql);
                                        if (!drH.HasRows)
                                        {
                                            drH.Close();
                                            classsql.con_close();
                                            continue;
                                        }
                                        drH.Read();
                                        g.DrawString(Convert.ToString(drH[0]), ft, Brushes.Black, Left, Top);
                                        drH.Dispose();
                                        classsql.con_close();
                                    }
                                    break;

                                case "MDetail":

                                    //20121201 在母板模板中，插入牙位控件后，牙位的位置是小母版中，
                                    //牙位的个数，可有可无，继而可以实现动态随意调整！！！看到没！！
                                    //特别有牙位：自动生成牙位在此处的位置！最后一行
                                  
                                    float hjH = ft.GetHeight(e.Graphics);


                                    if (All[j][1] != "牙位")
                                    {
                                        // Every distinct value is drawn one under another. With a
                                        // 4 mm line height and RowPicth 1.5, the third value (hang
                                        // 2) lands 12 mm below Top.
                                        sql = " select distinct " + str1[1] + " from MDetail where mid ='" + Convert.ToInt32(MidList[0]) + "'";
                                        SqlDataReader dr1 = classsql.gettable(sql);
                                        if (!dr1.HasRows)
                                        {
                                            dr1.Close();
                                            classsql.con_close();
                                            continue;
                                        }
                                        else
                                        {
                                            int hang = 0;
                                            while (dr1.Read())
                                            {
                                                g.DrawString(Convert.ToString(dr1[0]), ft, Brushes.Black, Left, Top + hjH * RowPicth * hang);
                                                hang++;
                                                toothposition2.Add(Convert.ToString(dr1[0]));
                                            }
                                            dr1.Close();
                                            classsql.con_close();
                                        }
                                    }
                                    else
                                    {
                                        for (int m = 0; m < toothposition2.Count; m++)
                                        {
                                            // Apostrophes in the collected value are doubled so it
                                            // fits inside the quoted SQL literal; the single
                                            // result is split on commas into tooth codes.
                                            sql = " select distinct " + "dbo.getTpos('" + Convert.ToInt32(MidList[0]) + "','" + toothposition2[m].Replace("'", "''") + "') as TPosition from MDetail ";
                                            SqlDataReader dr2 = classsql.gettable(sql);
                                            if (dr2.HasRows)
                                            {
                                                dr2.Read();
                                                string[] tops = Convert.ToString(dr2[0]).Split(Convert.ToChar(','));
                                                // Closed before Mdetail, whose own query takes
                                                // ClassSQL.MY_con.
                                                dr2.Close();
                                                classsql.con_close();
                                                // Each value gets its own cross, spaced (line height
                                                // + 1.75 mm) × RowPicth apart. With 4 mm and 1.5,
                                                // the second value (m 1) is drawn 8.625 mm below
                                                // Top.
                                                Mdetail(Left, Top + (hjH + 1.75F) * RowPicth * m, tops, ft, e.Graphics);
                                            }
                                            else
                                            {
                                                dr2.Close();
                                                classsql.con_close();
                                            }
                                        }
                                    }
                                    break;
                                case "SystemSet":

                                    // A key of SystemSet.capname.value3 is drawn as an image. Any
                                    // other SystemSet key prints the named column of the systemset
                                    // row whose kind is the middle part.
                                    if (str1[1] == "capname" && str1[2] == "value3")
                                    {
                                        SqlConnection sqlCon2 = new SqlConnection(ClassSQL.M_str_sqlcon);
                                        sqlCon2.Open();
                                        sql = " select " + str1[2] + " from systemset where kind=@kind";
                                        SqlCommand sqlCmd2 = new SqlCommand(sql, sqlCon2);
                                        sqlCmd2.Parameters.AddWithValue("@kind", str1[1]);
                                        SqlDataReader sqlDr = sqlCmd2.ExecuteReader();
                                        if (sqlDr.HasRows)
                                        {
                                            sqlDr.Close();
                                            // The reader only tests whether a row exists. The
                                            // command then runs again as a scalar to fetch the
                                            // bytes, which are decoded as a bitmap and drawn in a
                                            // 10 by 10 mm box.
                                            byte[] b3 = (byte[])sqlCmd2.ExecuteScalar();
                                            if (b3.Length > 0)
                                            {
                                                MemoryStream memory = new MemoryStream(b3, true);
                                                memory.Write(b3, 0, b3.Length);
                                                memory.Position = 0;
                                                Image image = new Bitmap(memory);
                                                g.DrawImage(image, Left, Top, 10, 10);
                                                memory.Close();
                                                memory.Dispose();
                                            }
                                        }
                                        sqlCon2.Close();
                                    }
                                    else
                                    {
                                       sql = " select " + str1[2] + " from systemset where kind='" + str1[1].Replace("'", "''") + "'";
                                 SqlDataReader dr3 = classsql.gettable(sql);
                                 if (dr3.HasRows)
                                 {
                                     dr3.Read();
                                     g.DrawString(Convert.ToString(dr3[0]), ft, Brushes.Black, Left, Top);

                                 }
                                 dr3.Close();
                                 classsql.con_close();
                                    }
                                    break;
                                case "custom":

                                  
                                   // Fixed text stored in column 13; an empty one skips the row.
                                   if (All[j][13] != "")
                                    {
                                        g.DrawString(All[j][13], ft, Brushes.Black, Left, Top);
                                    }
                                   else
                                   {
                                       continue;
                                   }
                                    break;

                                case "operator":

                                    if (NowOperator != "")
                                    {
                                        g.DrawString(NowOperator, ft, Brushes.Black, Left, Top);
                                    }
                                    else
                                    {
                                        continue;
                                    }
                                    break;

                                case "orderid":
                                    // Prints the factureno fetched above for this order, not the
                                    // orderID field.
                                    if(txt!="")
                                    {
                                        g.DrawString(txt, ft, Brushes.Black, Left, Top);
                                    }
                                    else
                                    {
                                        continue;
                                    }
                                    break;
                                    // 20121127
                                case "printtime":
                                    // Queries tb_mb on each call, so every printtime row on every
                                    // page reads the format again.
                                    string printTime = timelx();
                                    g.DrawString(printTime, ft, Brushes.Black, Left, Top);
                                    break;

                            }

                        }
                        else if (All[j][1] == "pic")
                        {

                            // pic rows draw only a 0.25 mm outline of their box.
                            RectangleF rf = new RectangleF(Left, Top, lineW, lineH);
                            Pen p = new Pen(Color.Black, 0.25f);
                            g.DrawRectangle(p,Left ,Top,lineW,lineH);
                            
                        }
                        else if (All[j][1] == "line")
                        {
                            if (lineH <= lineW)
                            {
                                Pen p2 = new Pen(Color.Black, lineH);

                                 float x1 = Left;
                                 float y1 = Top;
                                 float x2 = (Left) + lineW;
                                 float y2 = Top;

                                g.DrawLine(p2, x1, y1, x2, y2);
                            }
                            else
                            {
                                Pen p2 = new Pen(Color.Black, lineW);

                                float x1 = Left;
                                float y1 = Top;
                                float x2 = Left;
                                float y2 = (Top) + lineH;

                                g.DrawLine(p2, x1, y1, x2, y2);
                            }
                        }

                    }
                    // 20121121
                    MidList.RemoveAt(0);
                    // Each call of this handler prints only MidList[0] and then removes it, so the
                    // loop above never gets past its first pass. HasMorePages makes the print
                    // system call the handler again for the next order. After the last order,
                    // MidList is refilled from MidListCopy, so the next job prints the same orders.
                    if (MidList.Count <= 0)
                    {
                        // A new list is built so the removals on later pages leave MidListCopy
                        // untouched.
                        MidList = new List<string>(MidListCopy);
                        e.HasMorePages = false;
                        return;
                    }
                    else
                    {
                        e.HasMorePages = true;
                        return;
                    }

                    
                }
            #endregion
            }
        }
        #endregion
        #region
        /// <summary>
        /// 打印
        /// </summary>
        void Mdetail(float x, float y, string[] tops, Font toothFont, Graphics g)
        {

            // Draws one set of tooth codes as four groups around the point x, y. Each code is read
            // as tens = group and units = tooth: tops 11,13,25,41 give ups 1 and 3, bname 5 and
            // downs 1, while 51 or 61 only set the 上颌 or 下颌 marker. Codes with other tens digits
            // are ignored, and a non-numeric code makes Convert.ToInt32 throw.
            Pen p = new Pen(Brushes.Black,0.2f);
            string tname = "";
            string bname = "";
            string yname = "";
            string hname = "";
            List<int> ups = new List<int>();
            List<int> downs = new List<int>();
            string shangjia="";
            string xiajia = "";

            for (int k = 0; k < tops.Length; k++)
            {
               
                int top1 = Convert.ToInt32(tops[k]);
                switch (top1 / 10)
                {
                    case 1: ups.Add(top1 % 10); break;
                    // Groups 2 and 3 build up as strings in arrival order; groups 1 and 4 are
                    // sorted later by toothposition.
                    case 2: bname += top1 % 10; break;
                    case 3: yname += top1 % 10; break;
                    case 4: downs.Add(top1 % 10); break;
                    case 5: shangjia = "上颌"; break;
                    case 6: xiajia = "下颌"; break;
                }
            }

            tname = toothposition(ups);
            hname = toothposition(downs);

            bool b = false;
            SqlDataReader drs = null;
            // 20121120
            drs = classsql.gettable("select printcross from tb_mb where mbid='" +MBid + "' ");
            if (drs.HasRows)
            {
                drs.Read();
                if (Convert.ToString(drs[0]) == "True")
                {
                    b = true;
                }
            }
            drs.Close();
            classsql.con_close();
            // Line height in millimetres; every offset below scales with it.
            float Height = toothFont.GetHeight(g);
            
            if (b)
            {
                // The vertical stroke runs from one line height above y to one below, shifted 0.5
                // mm up. The horizontal stroke extends four heights left of x and five right.
                g.DrawLine(p, x, y - Height - 0.5F, x, y + Height - 0.5F);
                g.DrawLine(p, x - (Height * 4), y, x + (Height * 5), y);
            }
            // Upper-left group, moved left by 0.8 line heights per character so it ends near the
            // cross. For example, 31 in a 4 mm font starts 6.4 mm left of x.
            if (tname != "" && tname != null) g.DrawString(tname, toothFont, Brushes.Black, x - tname.Length * Height * 0.8F, y - Height-0.3F);
            // Drawn 1 mm right of x above the line when the group has digits or the upper marker
            // is set; && binds tighter than ||.
            if (bname != "" && bname != null || shangjia != "")
            {
                // 20120725
                g.DrawString(bname + shangjia, toothFont, Brushes.Black, x + 1, y - Height - 0.3F);
            }
            if (yname != "" && yname != null || xiajia != "")
            {
                // 20120725
                g.DrawString(yname + xiajia, toothFont, Brushes.Black, x + 1, y + 0.5F);
            }
            // Lower-left group, placed like the upper-left one but just below the horizontal line.
            if (hname != "" && hname != null) g.DrawString(hname, toothFont, Brushes.Black, x - hname.Length * Height * 0.8F, y + 0.5F);

        }
        #endregion
        #region
        /// <summary>
        /// Sorts the list in place in descending order with a bubble sort, then joins the digits:
        /// ups 1, 3 becomes 31. The caller's list is reordered, and an empty list gives an empty
        /// string.
        /// </summary>
        private string toothposition(List<int> n)
        {
            string yamet = "";
            for (int i = 0; i < n.Count - 1; i++)
            {
                for (int j = 0; j < n.Count - 1 - i; j++)
                {
                    if (n[j] < n[j + 1])
                    {
                        int temp;
                        temp = n[j];
                        n[j] = n[j + 1];
                        n[j + 1] = temp;
                    }
                }
            }
            for (int i = 0; i < n.Count; i++)
            {
                yamet += n[i];
            }
            return yamet;
        }

   

        #endregion
        #endregion
      
    }
}
