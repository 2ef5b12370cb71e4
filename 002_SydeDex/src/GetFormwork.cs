/*
 * Draws a configured print form onto the Graphics surface held in GetMBModel.gpi, using a template
 * whose layout rows are read from the database by Gmb.Mbid. Each public OrderDirect overload runs
 * the same sequence: formwork loads the template header (date format, price type, row pitch, cross
 * flag), then fixed text, lines, rectangles, a CODE128 barcode and a QR code of the order id, and
 * the company header are drawn. Then each field row is routed to order data, redo data, or
 * per-product columns and tooth charts. Font settings pass between steps through properties on
 * Gmb, and the four lost-tooth lists are instance fields refilled on each tooth chart. formwork
 * must run first because later steps read the header values it sets.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BarcodeLib;
using System.Drawing;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Data;
using System.IO;
using SydeDex;
using DentalLibrary;
namespace SydeDex
{
    /// <summary>
    /// Keeps one barcode encoder, one QR encoder and one ClassSQL for all drawing, so the encoders'
    /// settings and the lost-tooth lists carry over between calls on the same instance.
    /// </summary>
    public class GetFormwork 
    {
        /// <summary>
        /// 条形码
        /// </summary>
        BarcodeLib.Barcode bar = new BarcodeLib.Barcode();
        /// <summary>
        /// 二维码
        /// </summary>
        ThoughtWorks.QRCode.Codec.QRCodeEncoder Qrcode = new ThoughtWorks.QRCode.Codec.QRCodeEncoder();
        /// <summary>
        /// Every query in this class goes through this object; reader-based steps close their
        /// reader and then call con_close.
        /// </summary>
        ClassSQL Csql = new ClassSQL();
        /// <summary>
        /// Order matters: the position of a name here is the position of its value in the
        /// infoValues arrays built in both OrderDirect overloads, so both lists must gain or lose
        /// entries together. Positions 4, 5, 11, 15 and 16 are dates passed through TimeLX, and
        /// position 14 is the amount in words.
        /// </summary>
        string[] information = { "订单编号", "医院名称", "医生姓名", "患者姓名", "收模日期", "发货日期", "备注", "地区", "业务员", "盒号", "客户单号", "打印时间", "制单人", "合计", "大写金额", "计划交货时间", "制作完成时间" };
        /// <summary>
        /// The four lost lists hold the units digit, as text, of missing teeth for quadrants 1 to 4
        /// (tens digit of the tooth code); they are cleared and refilled at the start of each
        /// Mdetail call.
        /// </summary>
        List<string> firstlost = new List<string>();
        List<string> secondlost = new List<string>();
        List<string> thirdlost = new List<string>();
        List<string> fourthlost = new List<string>();

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        private string SqlText(object value)
        {
            // Each single quote is doubled so the value can sit inside a quoted SQL literal, e.g.
            // O'Neil becomes O''Neil; a null object becomes an empty string through
            // Convert.ToString.
            return Convert.ToString(value).Replace("'", "''");
        }

        private void formwork(GetMBModel Gmb)
        {
            // Reads the template header and keeps the query text in Gmb.PrintFormwork. Columns are
            // read by ordinal: 3 is Cross, 4 RowPicth, 5 TimeLX and 6 PriceLX, so the column order
            // of tb_mb has to match.
            Gmb.PrintFormwork = "select * from tb_mb where mbid='" + SqlText(Gmb.Mbid) + "'";
            DataSet DataS = new DataSet();
            DataS = Csql.getDataSet(Gmb.PrintFormwork, "tb_mb");
            // When no template row exists the four header values on Gmb keep whatever they held
            // before.
            if (DataS.Tables[0].Rows.Count > 0)
            {
                Gmb.PriceLX = Convert.ToString(DataS.Tables[0].Rows[0][6]);
                Gmb.RowPicth = Convert.ToSingle(DataS.Tables[0].Rows[0][4]);
                Gmb.TimeLX = Convert.ToString(DataS.Tables[0].Rows[0][5]);
                Gmb.Cross = Convert.ToInt32(DataS.Tables[0].Rows[0][3]);
            }
        }
        /// <summary>
        /// 打印自定义项目
        /// </summary>
        private void printZDY(GetMBModel Gmb)
        {
            // Rows named 自定义 are fixed captions; isnull supplies a placeholder caption when
            // othername is null.
            string SQLZDY = "select isnull(othername,'未知数据') as othername,X,Y,UNDERLINE,BOLD,ZTID,SIZE from v_dy" +
           " where MBID='" + SqlText(Gmb.Mbid) + "' and XMNAME='自定义'";
            DataSet DataZDY = new DataSet();
            DataZDY = Csql.getDataSet(SQLZDY, "v_zdy");
            for (int i = 0, ct = DataZDY.Tables[0].Rows.Count; i < ct; i++)
            {
                String ZDYValue = DataZDY.Tables[0].Rows[i]["othername"].ToString();
                float x = Convert.ToSingle(DataZDY.Tables[0].Rows[i]["x"]);   //X坐标
                float y = Convert.ToSingle(DataZDY.Tables[0].Rows[i]["y"]);   //Y坐标
                Gmb.FontName = DataZDY.Tables[0].Rows[i]["ztid"].ToString();  //字体
                Gmb.Bold = DataZDY.Tables[0].Rows[i]["bold"].ToString();   //粗体
                Gmb.Underline = DataZDY.Tables[0].Rows[i]["underline"].ToString();  //下划线
                Gmb.FontSize = Convert.ToSingle(DataZDY.Tables[0].Rows[i]["size"]);    //大小
                // fontStyle builds the Font from the FontName, FontSize, Bold and Underline just
                // written to Gmb, so these assignments must come before it.
                Font font = fontStyle(Gmb);
                // The stored X is passed as the vertical coordinate and Y as the horizontal one;
                // every drawing step in this class swaps them the same way.
                Gmb.gpi.DrawString(ZDYValue, font, Brushes.Black, y, x);
            }
        }

        ///<summary>
        ///打印线段
        ///</summary>
        private void printLine(GetMBModel Gmb)
        {
            // Each line row is a box of XMsizeH by XMSIZEW; the longer side sets the direction and
            // half of the shorter side sets the pen width.
            string SQLLine = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='line' and mbid='" + SqlText(Gmb.Mbid) + "'";
            DataSet DataBar = new DataSet();
            DataBar = Csql.getDataSet(SQLLine, "v_line");
            for (int i = 0, ct = DataBar.Tables[0].Rows.Count; i < ct; i++)
            {
                float x = Convert.ToSingle(DataBar.Tables[0].Rows[i][0]);	  //X坐标
                float y = Convert.ToSingle(DataBar.Tables[0].Rows[i][1]);	  //Y坐标
                float HRect = Convert.ToSingle(DataBar.Tables[0].Rows[i][2]); //高度
                float WRect = Convert.ToSingle(DataBar.Tables[0].Rows[i][3]); //宽度
                if (HRect <= WRect)
                {
                    Pen spen = new Pen(Brushes.Black, HRect / 2);
                    Gmb.gpi.DrawLine(spen, y, x, y + WRect, x);
                }
                else
                {
                    // Vertical case: runs downward from (Y, X) for HRect, with a pen half as wide
                    // as WRect.
                    Pen hpen = new Pen(Brushes.Black, WRect / 2);
                    Gmb.gpi.DrawLine(hpen, y, x, y, x + HRect);
                }

            }
        }
        ///<summary>
        ///打印矩形
        ///</summary>
        private void printRect(GetMBModel Gmb)
        {
            // Rectangles are drawn as outlines only, with a fixed 0.2 pen.
            string SQLPrintRect = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='pic' and mbid='" + SqlText(Gmb.Mbid) + "'";
            SqlDataReader readerDB = Csql.gettable(SQLPrintRect);
            if (readerDB.HasRows)  //hasRows不包括第一行
            {
                while (readerDB.Read())
                {
                    float x = Convert.ToSingle(readerDB["X"]);
                    float y = Convert.ToSingle(readerDB["Y"]);
                    float Height = Convert.ToSingle(readerDB["XMsizeH"]);
                    float Width = Convert.ToSingle(readerDB["XMSIZEw"]);
                    Pen rectPen = new Pen(Brushes.Black, 0.2F);
                    // The origin is swapped as elsewhere, but Width and Height are passed in their
                    // own order, so XMSIZEW is the horizontal extent.
                    Gmb.gpi.DrawRectangle(rectPen, y, x, Width, Height); //画矩形
                }
            }
            readerDB.Close();
            readerDB.Dispose();
            Csql.con_close();
        }
        /// <summary>
        /// 打印条形码
        /// </summary>
        private void TXM(GetMBModel Gmb, PrintOrderModel POrder)
        {
            // Each matching row draws one CODE128 barcode of POrder.OrderId at that row's
            // position.
            string SQLBarCode = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='条形码keywords' and mbid='" + SqlText(Gmb.Mbid) + "'";
            SqlDataReader readerDB = Csql.gettable(SQLBarCode);
            if (readerDB.HasRows)  //hasRows不包括第一行
            {
                while (readerDB.Read())
                {
                    float x = Convert.ToSingle(readerDB["x"]);
                    float y = Convert.ToSingle(readerDB["y"]);
                    // Sizes are rounded to whole numbers; XMsizeH becomes the image height and
                    // XMSIZEW the width in the Encode call below.
                    int p = Convert.ToInt32(readerDB["xmsizeh"]);
                    int q = Convert.ToInt32(readerDB["xmsizew"]);
                    bar.EncodedType = BarcodeLib.TYPE.CODE128;
                    // The bar field is reused for every row and every call, so its encoding type
                    // is set again before each Encode.
                    Image imgTXM = bar.Encode(bar.EncodedType, POrder.OrderId, Color.Black, Color.White, q, p);
                    Gmb.gpi.DrawImage(imgTXM, y, x);
                }
            }
            readerDB.Close();
            readerDB.Dispose();
            Csql.con_close();
        }
        /// <summary>
        /// 打印二维码
        /// </summary>
        private void EWM(GetMBModel Gmb, PrintOrderModel POrder)
        {
            // Each matching row draws one QR code of POrder.OrderId at that row's position.
            string SQLQRCode = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='二维码keywords' and mbid='" + SqlText(Gmb.Mbid) + "'";
            SqlDataReader readerDB = Csql.gettable(SQLQRCode);
            if (readerDB.HasRows)  //hasRows不包括第一行
            {
                while (readerDB.Read())
                {
                    float x = Convert.ToSingle(readerDB["x"]);
                    float y = Convert.ToSingle(readerDB["y"]);
                    Qrcode.QRCodeEncodeMode = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ENCODE_MODE.BYTE;//这个属性可以选择相应的二维码内容格式
                    Qrcode.QRCodeErrorCorrect = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ERROR_CORRECTION.L;//表示编码的错误纠正比例。
                    // With a fixed version 4 and scale 2, the image size follows from these
                    // settings rather than from the row's size columns.
                    Qrcode.QRCodeVersion = 4;//设置二维码的版本
                    Qrcode.QRCodeScale = 2;//设置的是二维码的缩放比例。
                    Image imgEWM = Qrcode.Encode(POrder.OrderId);
                    Gmb.gpi.DrawImage(imgEWM, y, x);
                }
            }
            readerDB.Close();
            readerDB.Dispose();
            Csql.con_close();
        }
      
        /// <summary>
        /// 打印公司抬头
        /// </summary>
        private void PrintCompany(GetMBModel Gmb)
        {
            Graphics gp = Gmb.gpi;
            // Header items (Lxid 2) keep in xmdata a dotted reference: after splitting on '.',
            // part 1 is the kind value looked up in systemset and part 2 is the column to read.
            // E.g. "a.公司.name" reads column name where kind='公司'.
            string companyProperty = "select xmname,xmdata,ztid,size,underline,X,Y,bold,mbid from tb_xmys as ys" +
            " join  tb_xm as xm on ys.XMID=xm.XMID where ys.MBID='" + SqlText(Gmb.Mbid) + "' and xm.Lxid = 2 ";
            SqlDataReader readerDB = Csql.gettable(companyProperty);
            // The lookups below open connections of their own in ClassSQL.MY_con, so this one is
            // kept to be closed after the rows.
            SqlConnection companyCon = ClassSQL.MY_con;
            if (readerDB.HasRows)//hasRows不包括第一行
            {
                while (readerDB.Read())
                {
                    // Rows with blank xmdata are skipped entirely.
                    if (Convert.ToString(readerDB["xmdata"]).Trim() != "" && readerDB["xmdata"] != null)
                    {
                        Gmb.FontName = readerDB["ztid"].ToString();
                        Gmb.FontSize = Convert.ToSingle(readerDB["size"]);
                        Gmb.Underline = readerDB["underline"].ToString();
                        Gmb.Bold = readerDB["bold"].ToString();
                        float y = Convert.ToSingle(readerDB["y"]);
                        float x = Convert.ToSingle(readerDB["x"]);
                        Font font = fontStyle(Gmb);
                        // xmdata needs at least three dot-separated parts, otherwise arr1[2]
                        // throws.
                        string[] arr1 = readerDB["xmdata"].ToString().Split('.');
                        // A logo item reads the first column of the systemset row as image bytes;
                        // any other item prints that column as text.
                        if (readerDB["xmname"].ToString() == "logo")
                        {
                            Image img;
                            companyProperty = " select " + arr1[2] + " from systemset where kind='" + SqlText(arr1[1]) + "'";
                            SqlDataReader readerBT = Csql.gettable(companyProperty);
                            if (readerBT.HasRows)
                            {
                                readerBT.Read();
                                Byte[] mybyte = new Byte[] { };
                                // The cast requires a binary value; a database null cannot be cast
                                // to a byte array.
                                mybyte = (Byte[])(readerBT[0]);
                                if (mybyte.Length > 0)
                                {
                                    // The stream wraps the array and is then written with the same
                                    // bytes, which leaves the content unchanged; Position is reset
                                    // to 0 so Bitmap reads from the start.
                                    MemoryStream stream = new MemoryStream(mybyte, true);
                                    stream.Write(mybyte, 0, mybyte.Length);// 将mybyte写到内存流中
                                    stream.Position = 0;
                                    img = new Bitmap(stream);
                                    // The logo is drawn at a fixed 10 by 10 size; drawing happens
                                    // before the stream is closed because a GDI+ Bitmap needs its
                                    // source stream to stay open while it is used.
                                    gp.DrawImage(img, y, x,10,10);
                                    stream.Close();
                                    stream.Dispose();
                                }
                            }
                            readerBT.Close();
                            readerBT.Dispose();
                            Csql.con_close();
                        }
                        else
                        {
                            // Only the first row of the result is printed, from its first column.
                            companyProperty = " select " + arr1[2] + " from systemset where kind='" + SqlText(arr1[1]) + "'";
                            SqlDataReader readerCP = Csql.gettable(companyProperty);
                            if (readerCP.HasRows)
                            {
                                readerCP.Read();
                                gp.DrawString(Convert.ToString(readerCP[0]), font, Brushes.Black, y, x);
                            }
                            readerCP.Close();
                            readerCP.Dispose();
                            Csql.con_close();
                        }
                    }
                }

            }
            readerDB.Close();
            readerDB.Dispose();
            // Closes the connection captured before the loop, since the inner lookups replace
            // ClassSQL.MY_con with their own.
            companyCon.Close();
        }

        //直接打印
        public void OrderDirect(GetMBModel Gmb, PrintOrderModel POrder, PrintRedoModel PReDo)
        {
            // formwork comes first because TimeLX, PriceLX, RowPicth and Cross are read by later
            // steps; items drawn later paint over earlier ones at the same place.
            formwork(Gmb);
            printZDY(Gmb);
            printLine(Gmb);
            printRect(Gmb);
            TXM(Gmb, POrder);
            EWM(Gmb, POrder);
            PrintCompany(Gmb);
            // This overload takes field items of Lxid 1 and 4; the internal-return overload uses 1
            // and 3.
            string SQLxmys = "select xmname,ztid,size,underline,X,Y,bold,mbid from tb_xmys as ys" +
            " join  tb_xm as xm on ys.XMID=xm.XMID where ys.MBID='" + SqlText(Gmb.Mbid) + "' and xm.Lxid in (1,4) ";
            SqlDataReader readerDB = Csql.gettable(SQLxmys);
            if (readerDB.HasRows)//hasRows不包括第一行
            {
                while (readerDB.Read())
                {
                    // Column 0 is xmname; a match in information means an order field, otherwise
                    // the name is tried as a redo field and then as a product column.
                    int index = Array.IndexOf(information, readerDB[0].ToString());
                    Gmb.FontName = readerDB["ztid"].ToString();
                    Gmb.FontSize = Convert.ToSingle(readerDB["size"]);
                    Gmb.Underline = readerDB["underline"].ToString();
                    Gmb.Bold = readerDB["bold"].ToString();
                    float x = Convert.ToSingle(readerDB["x"]);
                    float y = Convert.ToSingle(readerDB["y"]);

                    Font font = fontStyle(Gmb);
                    if (index >= 0)
                    {//如果是基本信息  比如"OrderId订单编号", "Hospital和诊所", "Doctor医生", "Patient患者", 
                        // Only the field on this row is converted, so a date or total that the
                        // template does not print may be empty.
                        if (index == 4) POrder.AcceptDate = TimeLX(POrder.AcceptDate, Gmb);
                        if (index == 16) POrder.FinishDateTime = TimeLX(POrder.FinishDateTime, Gmb);
                        if (index == 5) POrder.Sendtime = TimeLX(POrder.Sendtime, Gmb);
                        if (index == 15) POrder.PlanDateTime = TimeLX(POrder.PlanDateTime, Gmb);
                        if (index == 11) POrder.PrintdateTime = TimeLX(POrder.PrintdateTime, Gmb);
                        // The amount in words is built only when this row is printed, from
                        // POrder.AllCount.
                        if (index == 14) POrder.DXprice = DentalLibrary.DXzh.NumGetStr(Convert.ToDouble(POrder.AllCount));
                        // Built after the conversions above so the formatted value is printed; the
                        // converted values are also written back to POrder and stay there after
                        // printing.
                        Object[] infoValues = new Object[] {POrder.OrderId,POrder.Hospital,POrder .Doctor,POrder .Patient,
                            POrder .AcceptDate,POrder .Sendtime,POrder .Remark,POrder .District,POrder .Sendman,POrder .BoxNo,
                            POrder .CustomNum,POrder .PrintdateTime,POrder .Operators,POrder.AllCount,POrder.DXprice,POrder.PlanDateTime,POrder.FinishDateTime };
                        string content = Convert.ToString(infoValues[index]);
                        Gmb.gpi.DrawString(content, font, Brushes.Black, y, x);
                    }
                    else
                    {
                        string[] arr1 = new String[]{
                               "去向工序"
                               ,"外返类别"
                               ,"外返责任人"
                               ,"外返责任部门"
                               ,"外返备注"
                               ,"外返原因"
                       };
                        // The redo names map by position to the PReDo fields in arr2, e.g. 外返原因 at
                        // 5 takes RedoReason.
                        int index2 = Array.IndexOf(arr1, readerDB["xmname"].ToString());
                        if (index2 >= 0)
                        {
                            string[] arr2 = new String[]{
                               PReDo.NextDept,PReDo.RedoKind,PReDo.Ename,PReDo.Dept,PReDo.RedoRemark,PReDo.RedoReason
                            };
                            string content = arr2[index2];
                            // Remarks wrap inside a box as wide as five line heights and 100 high;
                            // with a line height of 4 the box is 20 wide.
                            if (Convert.ToString(readerDB["xmname"]) == "外返备注")
                            {
                                //设置备注打印换行后的文本框的大小
                                Gmb.gpi.DrawString(content, font, Brushes.Black, new RectangleF(y, x, font.GetHeight(Gmb.gpi) * 5, 100));
                            }
                            else
                            {
                                Gmb.gpi.DrawString(content, font, Brushes.Black, y, x);
                            }
                        }
                        else
                        {
                            //产品，牙位
                            PrintProInfo(readerDB["xmname"].ToString(), Gmb, POrder, y, x, font);
                        }
                    }


                }
            }
            readerDB.Close();
            readerDB.Dispose();
            Csql.con_close();
        }

        //内退单模板
        public void OrderDirect(GetMBModel Gmb, PrintOrderModel POrder, PrintInternalModel PInternal)
        {
            // Internal-return version: same drawing order, field items of Lxid 1 and 3, and
            // internal redo fields from PInternal.
            formwork(Gmb);
            printZDY(Gmb);
            printLine(Gmb);
            printRect(Gmb);
            TXM(Gmb, POrder);
            EWM(Gmb, POrder);
            PrintCompany(Gmb);
            string SQLxmys = "select xmname,ztid,size,underline,X,Y,bold,mbid from tb_xmys as ys" +
            " join  tb_xm as xm on ys.XMID=xm.XMID where ys.MBID='" + SqlText(Gmb.Mbid) + "' and xm.Lxid in (1,3) ";
            SqlDataReader readerDB = Csql.gettable(SQLxmys);
            if (readerDB.HasRows)//hasRows不包括第一行
            {
                while (readerDB.Read())
                {
                    int index = Array.IndexOf(information, readerDB[0].ToString());
                    Gmb.FontName = readerDB["ztid"].ToString();
                    Gmb.FontSize = Convert.ToSingle(readerDB["size"]);
                    Gmb.Underline = readerDB["underline"].ToString();
                    Gmb.Bold = readerDB["bold"].ToString();
                    float x = Convert.ToSingle(readerDB["x"]);
                    float y = Convert.ToSingle(readerDB["y"]);

                    Font font = fontStyle(Gmb);
                    if (index >= 0)
                    {//如果是基本信息  比如"医院名称", "医生姓名", "患者姓名", 
                        if (index == 4) POrder.AcceptDate = TimeLX(POrder.AcceptDate, Gmb);
                        if (index == 16) POrder.FinishDateTime = TimeLX(POrder.FinishDateTime, Gmb);
                        if (index == 5) POrder.Sendtime = TimeLX(POrder.Sendtime, Gmb);
                        if (index == 15) POrder.PlanDateTime = TimeLX(POrder.PlanDateTime, Gmb);
                        if (index == 11) POrder.PrintdateTime = TimeLX(POrder.PrintdateTime, Gmb);
                        if (index == 14) POrder.DXprice = DentalLibrary.DXzh.NumGetStr(Convert.ToDouble(POrder.AllCount));
                        Object[] infoValues = new Object[] {POrder.OrderId,POrder.Hospital,POrder .Doctor,POrder .Patient,
                            POrder .AcceptDate,POrder .Sendtime,POrder .Remark,POrder .District,POrder .Sendman,POrder .BoxNo,
                            POrder .CustomNum,POrder .PrintdateTime,POrder .Operators,POrder.AllCount,POrder.DXprice,POrder.PlanDateTime,POrder.FinishDateTime };
                        string content = Convert.ToString(infoValues[index]);
                        Gmb.gpi.DrawString(content, font, Brushes.Black, y, x);
                    }
                    else
                    {
                        //"内返类别","内返责任人","内返责任工序","内返原因", "内返接收工序", "内返接收人",  "内返时间" 
                        string[] arr1 = new String[]{
                               "内返类别"
                               ,"内返责任人"
                               ,"内返责任工序"
                               ,"内返原因"
                               ,"内返接收工序"
                               ,"内返接收人"
                               ,"内返时间"
                       };
                        // The internal names map by position to arr2, e.g. 内返时间 at 6 takes
                        // InternalDateTime.
                        int index2 = Array.IndexOf(arr1, readerDB["xmname"].ToString());
                        if (index2 >= 0)
                        {
                            // The date is reformatted on every matching row, not only for 内返时间,
                            // and written back, so later rows parse the already formatted text.
                            PInternal.InternalDateTime = TimeLX(PInternal.InternalDateTime, Gmb);//需转换为需要的格式
                            string[] arr2 = new String[]{
                              PInternal.InternalRedoKind,
                              PInternal.InternalReasonPerson,
                              PInternal.InternalDepartmentName,
                              PInternal.InternalReason,
                              PInternal.InternalProcessName,
                              PInternal.InternalEmployeeName,
                              PInternal.InternalDateTime
                            };
                            string content = arr2[index2];
                            Gmb.gpi.DrawString(content, font, Brushes.Black, y, x);
                        }
                        else
                        {
                            //产品，牙位
                            PrintProInfo(readerDB["xmname"].ToString(), Gmb, POrder, y, x, font);
                        }
                    }
                }
            }
            readerDB.Close();
            readerDB.Dispose();
            Csql.con_close();
        }
        /// <summary>
        /// 打印内容,如果为ZDname为产品||牙位||牙位汇总进行调用方法
        /// </summary>
        /// <param name="ZDname">配置库中的xmname</param>
        private void PrintProInfo(string ZDname, GetMBModel Gmb, PrintOrderModel POrder, float x, float y, Font f)
        {
            // Positions 0 to 5 are product columns passed to PrintProduct as an index into its
            // value array, 6 is the per-product tooth chart and 7 the summed tooth chart; names
            // not listed draw nothing.
            string[] arr1 = new String[]{
               "产品名称"
               ,"颜色"
               ,"数量"
               ,"小计"
               ,"单价"
               ,"说明"
               ,"牙位"
               ,"牙位合计"
       };
            // Redo-specific names are mapped onto the plain product names so they share the same
            // columns.
            if (ZDname == "外返产品" || ZDname == "内返产品") ZDname = "产品名称";
            if (ZDname == "外返牙位" || ZDname == "内返牙位") ZDname = "牙位";
            if (ZDname == "内返数量") ZDname = "数量";
            int index2 = Array.IndexOf(arr1, ZDname);
            if (index2 >= 0)
            {
                if (index2 == 6)
                {
                    PrintToothPos(x, y, f, Gmb, POrder);//牙位
                    return;
                }
                else if (index2 == 7)
                {
                    PrintToothSum(x, y, f, Gmb, POrder);//牙位汇总
                    return;
                }
                else
                {
                    // index2 is 0 to 5 here and selects the same position in PrintProduct's
                    // per-product array.
                    PrintProduct(index2, f, x, y, Gmb, POrder);
                    return;
                }
            }
        }
        /// <summary>
        /// Reformats a date by the template's date format, the first five without zero padding.
        /// 2024-03-05 gives "2024-3-5", "3-5-2024", "2024-3" or "3-5"; the others print as the
        /// designer names them, such as "2024/03/05" or "05-Mar-2024". "YYYY-MM-DD 0:00:00" returns
        /// the input unchanged, and an unknown format gives "9999-1-1". Null parses to
        /// DateTime.MinValue; an empty or unparsable string throws.
        /// </summary>
        private string TimeLX(string oldTime, GetMBModel Gmb)
        {
            DateTime time = Convert.ToDateTime(oldTime);
            // Entry 0 is a filler so months[time.Month] gives 1 as Jan and 12 as Dec; September is
            // written Sept.
            string[] months = { "0", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sept", "Oct", "Nov", "Dec" };
            string newTime = "9999-1-1";
            switch (Gmb.TimeLX)
            {
                case "YYYY-MM-DD":
                    newTime = time.Year + "-" + time.Month + "-" + time.Day;
                    break;
                case "YYYY-MM-DD 0:00:00":
                    // This format returns the input text as it was, without parsing output.
                    newTime = oldTime;
                    break;
                case "MM-DD-YYYY":
                    newTime = time.Month + "-" + time.Day + "-" + time.Year;
                    break;
                case "YYYY-MM":
                    newTime = time.Year + "-" + time.Month;
                    break;
                case "MM-DD":
                    newTime = time.Month + "-" + time.Day;
                    break;
                case "YYYY/MM/DD":
                    // The slashes are quoted so they print as '/' rather than as the culture's
                    // date separator.
                    newTime = time.Year + time.ToString("'/'MM'/'dd");
                    break;
                case "YYYY年MM月DD日":
                    newTime = time.Year + "年" + time.Month + "月" + time.Day + "日";
                    break;
                case "MM/DD/YYYY":
                    newTime = time.ToString("MM'/'dd'/'") + time.Year;
                    break;
                case "DD-MM-YYYY":
                    newTime = time.ToString("dd-MM-") + time.Year;
                    break;
                case "DD/MM/YYYY":
                    newTime = time.ToString("dd'/'MM'/'") + time.Year;
                    break;
                case "YYYYMMDD":
                    newTime = time.Year + time.ToString("MMdd");
                    break;
                case "YYMMDD":
                    // Keeps the year from its third character, so 2024 gives "24" and 2024-03-05
                    // gives "240305".
                    newTime = time.Year.ToString().Substring(2) + time.ToString("MMdd");
                    break;
                case "DD-英文月份-YYYY":
                    // E.g. 2024-03-05 gives "05-Mar-2024"; the day is zero-padded through the
                    // format string.
                    newTime = time.ToString("dd-") + months[time.Month] + "-" + time.Year;
                    break;
                case "DD/英文月份/YYYY":
                    newTime = time.ToString("dd'/'") + months[time.Month] + "/" + time.Year;
                    break;
                case "英文月份-DD-YYYY":
                    newTime = months[time.Month] + time.ToString("-dd-") + time.Year;
                    break;
                case "英文月份/DD/YYYY":
                    newTime = months[time.Month] + time.ToString("'/'dd'/'") + time.Year;
                    break;
                default: break;
            }
            return newTime;
        }
        /// <summary>
        /// Sets Gmb.UPrice for product i from the template's price type; any other type leaves
        /// UPrice as it was, possibly from the previous product.
        /// </summary>
        private void PriceLX(int i, GetMBModel Gmb, PrintOrderModel POrder)
        {
            switch (Gmb.PriceLX)
            {
                case "实价": //如果是实价
                    Gmb.UPrice = POrder.Product[i].ProSPrice;//订单查询界面中的实价单价
                    break;
                case "报价":
                    Gmb.UPrice = POrder.Product[i].ProBPrice;
                    break;//报价
                default: break;
            }
        }

        //打印牙位
        private void PrintToothPos(float x, float y, Font f, GetMBModel Gmb, PrintOrderModel POrder)
        {
            // Each product's chart is placed one row lower, by (line height + 1.75) × RowPicth per
            // product. E.g. height 4 and RowPicth 2 give 11.5, so the third product sits 23 below
            // the first.
            float heigth = f.GetHeight(Gmb.gpi);
            if (POrder.Product != null)
            {
                for (int i = 0; i < POrder.Product.Count; i++)
                {
                    // Passing i as pid makes Mdetail take the missing teeth of this product only.
                    Mdetail(x, y + (heigth + 1.75f) * Gmb.RowPicth * i, f, POrder.Product[i].TPosition, i, Gmb, POrder);
                }
            }
        }
        //打印基本信息除去牙位
        private void PrintProduct(int i, Font f, float x, float y, GetMBModel Gmb, PrintOrderModel POrder)
        {
            // Uses the same row spacing as PrintToothPos, so product columns line up with their
            // tooth charts.
            float heigth = f.GetHeight(Gmb.gpi);
            if (POrder.Product != null)
            {
                for (int j = 0; j < POrder.Product.Count; j++)
                {
                    // Must run before the array is built, since the unit price is read from
                    // Gmb.UPrice.
                    PriceLX(j, Gmb, POrder);
                    // Order matches positions 0 to 5 of arr1 in PrintProInfo: name, color,
                    // quantity, subtotal, unit price, remark.
                    string[] POrderProduct = new string[] { POrder.Product[j].ProductName, 
                      POrder.Product[j].Pcolor,
                      POrder.Product[j].ProNum,POrder.Product[j].SmallCount,Gmb.UPrice,POrder.Product[j].MRemark };
                    string produ = POrderProduct[i];
                    Gmb.gpi.DrawString(produ, f, Brushes.Black, x, y + (heigth + 1.75f) * Gmb.RowPicth * j);
                }
            }
        }
        /// <summary>
        /// 配置字体
        /// </summary>
        private Font fontStyle(GetMBModel Gmb)
        {
            FontStyle newFontStyle = FontStyle.Regular;
            // Only the exact text "True" turns a style on; any other value, including "true",
            // counts as off. The four conditions are exclusive, so exactly one applies.
            if (Gmb.Bold == "True" && Gmb.Underline == "True")
            {
                newFontStyle = newFontStyle | FontStyle.Bold | FontStyle.Underline;
            }
            if (Gmb.Bold == "True" && Gmb.Underline != "True")
            {
                newFontStyle = newFontStyle | FontStyle.Bold;
            }
            if (Gmb.Bold != "True" && Gmb.Underline == "True")
            {
                newFontStyle = newFontStyle | FontStyle.Underline;
            }
            if (Gmb.Bold != "True" && Gmb.Underline != "True")
            {
                newFontStyle = newFontStyle | FontStyle.Regular;
            }
            return new Font(Gmb.FontName, Gmb.FontSize, newFontStyle);
        }
        /// <summary>
        /// 打印牙位图
        /// </summary>
        private void Mdetail(float x, float y, Font toothFont, string[] tops, int pid, GetMBModel Gmb, PrintOrderModel POrder)
        {
            // Draws a four-quadrant tooth chart around (x, y): quadrant 1 above and left, 2 above
            // and right, 3 below and right, 4 below and left. Tooth codes are two digits, tens for
            // the quadrant and units for the tooth; codes in the 50s and 60s print 上颌 or 下颌.
            Graphics o = Gmb.gpi;
            // The lost lists are shared instance fields, so they are cleared before this chart's
            // missing teeth are loaded.
            firstlost.Clear(); secondlost.Clear(); thirdlost.Clear(); fourthlost.Clear();
            //牙位
            if (pid != -2) { lostTpostion(lost(pid, POrder)); }
            if (pid == -2) { lostTpostion(lostSum(POrder)); }

            Pen drawPen = new Pen(Brushes.Black, 0.15f);
            string topFirst = "", topSecond = "", topThird = "", topFourth = ""; String shangjia = "", xiajia = "";
            List<int> lstTop1 = new List<int>(); List<int> lsttop2 = new List<int>();
            List<int> lstTop3 = new List<int>(); List<int> lstTop4 = new List<int>();
            for (int i = 0; i < tops.Length; i++)
            {
                // Empty entries are skipped; any other entry must be numeric or Convert.ToInt32
                // throws.
                if (tops[i] != "")
                {
                    int num = Convert.ToInt32(tops[i]);
                    switch (num / 10)
                    {
                        case 1:
                            lstTop1.Add(num % 10); break;
                        case 2:
                            // Quadrants 2 and 3 keep digits in input order, while quadrants 1 and
                            // 4 are sorted below by toothposition.
                            lsttop2.Add(num % 10); topSecond = topSecond + (num % 10); break;
                        case 3:
                            lstTop3.Add(num % 10); topThird = topThird + (num % 10); break;
                        case 4:
                            lstTop4.Add(num % 10); break;
                        case 5:
                            shangjia = "上颌"; break;
                        case 6:
                            xiajia = "下颌"; break;
                        default:
                            break;
                    }
                }
            }
            // Sorting descending puts the lowest number nearest the midline on the left side, e.g.
            // 11, 13, 12 become "321".
            topFirst = toothposition(lstTop1);
            topFourth = toothposition(lstTop4);
            bool printdot = false;
            float h = toothFont.GetHeight(o);
            // Cross 1 draws the dividing lines: a vertical one from y-h-0.5 to y+h-0.5 and a
            // horizontal one from x-4h to x+5h.
            if (Gmb.Cross == 1)
            {
                printdot = true;
            }

            if (printdot)
            {
                o.DrawLine(drawPen, x, y - h - 0.5f, x, y + h - 0.5f);
                o.DrawLine(drawPen, x - h * 4f, y, x + h * 5f, y);
            }
            String lostMark = "/";  //需要打印/
            Pen drawnLine = new Pen(Brushes.Black, 0.4f);
            if (topFirst != "" && topFirst != null)
            {
                // Quadrant 1 text is placed left of x, about 0.6 line heights per digit, so it
                // ends near the vertical divider.
                o.DrawString(topFirst, toothFont, Brushes.Black, x - topFirst.Length * h * 0.6f, y - h - 0.3f);
                // Each bridge entry is a pair "a,b" in 1 to 32 numbering that split converts to
                // quadrant codes; a line joining the two teeth is drawn along the top of the
                // digits, about 0.5 line heights per digit position.
                string[] allbridge = bridge(POrder);
                for (int i = 0; i < allbridge.Length; i++)
                {
                    int[] newstring = split(allbridge[i]);
                    int num1 = newstring[0];//位置1~48
                    int num2 = newstring[1];
                    if (num2 <= 18 && num2 > 0)
                    {
                        int nowT1 = topFirst.IndexOf(Convert.ToString(num1 % 10));
                        int nowT2 = topFirst.IndexOf(Convert.ToString(num2 % 10));
                        if (nowT1 != -1 && nowT2 != -1)
                            o.DrawLine(drawnLine, x - topFirst.Length * h * 0.6f + 0.5f * h * nowT1 + 0.3f
                               , y - h - 0.5f, x - topFirst.Length * 0.6f * h + nowT2 * 0.5f * h + 0.3f * h, y - h - 0.5f);
                    }
                    // A bridge starting in quadrant 1 and ending in quadrant 2 is drawn across the
                    // divider to the matching digit in the quadrant 2 text.
                    if ((num1 / 10) == 1 && (num2 / 10) == 2)
                    {
                        int nowT1 = topFirst.IndexOf(Convert.ToString(num1 % 10));
                        int nowT2 = topSecond.IndexOf(Convert.ToString(num2 % 10));
                        if ((nowT1 >= 0) && (nowT2 >= 0))
                            o.DrawLine(drawnLine, x - topFirst.Length * h * 0.6f + 0.5f * h * nowT1 + 0.3f
                              , y - h - 0.5f, x + 1 + 0.5f * h * nowT2 + 0.3f * h, y - h - 0.5f);
                    }
                }
                // Each missing digit is replaced by "/" and the text is drawn again over the first
                // drawing; "/" is one character, so the text keeps its length and position.
                if (firstlost.Count > 0)
                {
                    for (int i = 0; i < firstlost.Count; i++)
                    {
                        topFirst = topFirst.Replace(firstlost[i], lostMark);
                    }
                    o.DrawString(topFirst, toothFont, Brushes.Black, x - topFirst.Length * h * 0.6f, y - h - 0.3f);
                }
            }
            // The quadrant 2 block also runs when only an upper-jaw code was given, printing 上颌
            // after any digits.
            if ((topSecond != "" && topSecond != null) || shangjia != "")
            {
                o.DrawString(topSecond + shangjia, toothFont, Brushes.Black, x + 1, y - h - 0.3f);
                string[] allbridge = bridge(POrder);
                for (int i = 0; i < allbridge.Length; i++)
                {
                    int[] newstring = split(allbridge[i]);

                    int num1 = newstring[0];//位置1~48
                    int num2 = newstring[1];

                    if (num1 > 18 && num2 <= 28)
                    {
                        int nowT1 = topSecond.IndexOf(Convert.ToString(num1 % 10));
                        int nowT2 = topSecond.IndexOf(Convert.ToString(num2 % 10));
                        if (nowT1 >= 0 && nowT2 >= 0)
                            o.DrawLine(drawnLine, x + 1 + 0.5f * h * nowT1, y - h - 0.5f, x + 1 + 0.5f * h * nowT2 + 0.3f * h + 0.3f, y - h - 0.5f);
                    }
                }
                if (secondlost.Count > 0)
                {
                    for (int i = 0; i < secondlost.Count; i++)
                    {
                        topSecond = topSecond.Replace(secondlost[i], lostMark);
                    }
                    o.DrawString(topSecond, toothFont, Brushes.Black, x + 1, y - h - 0.3f);
                }
            }
            // Quadrant 3 sits right of the divider just below the horizontal line; a lower-jaw
            // code appends 下颌.
            if ((topThird != "" && topThird != null) || xiajia != "")
            {
                o.DrawString(topThird + xiajia, toothFont, Brushes.Black, x + 1, y + 0.5f);
                string[] allbridge = bridge(POrder);
                for (int i = 0; i < allbridge.Length; i++)
                {
                    int[] newstring = split(allbridge[i]);

                    int num1 = newstring[0];//位置1~48
                    int num2 = newstring[1];
                    if (num1 > 28 && num2 <= 38)
                    {
                        int nowT1 = topThird.IndexOf(Convert.ToString(num1 % 10));
                        int nowT2 = topThird.IndexOf(Convert.ToString(num2 % 10));
                        if (nowT1 >= 0 && nowT2 >= 0)
                            o.DrawLine(drawnLine, x + 1 + 0.5f * h * nowT2 + 0.3f, y + 0.6f, x + 1 + 0.5f * h * nowT1 + 0.3f * h, y + 0.6f);
                    }
                    // A bridge starting in quadrant 3 and ending in quadrant 4 is drawn across the
                    // divider into the quadrant 4 text.
                    if (num1 > 28 && num1 <= 38 && num2 > 38)
                    {
                        int nowT1 = topThird.IndexOf(Convert.ToString(num1 % 10));
                        int nowT2 = topFourth.IndexOf(Convert.ToString(num2 % 10));
                        if (nowT1 >= 0 && nowT2 >= 0)
                            o.DrawLine(drawnLine, x + 1 + 0.5f * h * nowT1 + 0.3f * h, y + 0.6f + 0.3f, x - topFourth.Length * h * 0.5f + 0.5f * h * nowT2 + 0.3f * h, y + 0.6f);
                    }
                }
                if (thirdlost.Count > 0)
                {
                    for (int i = 0; i < thirdlost.Count; i++)
                    {
                        topThird = topThird.Replace(thirdlost[i], lostMark);
                    }
                    o.DrawString(topThird, toothFont, Brushes.Black, x + 1, y + 0.5f);
                }
            }
            if ((topFourth != "" && topFourth != null))
            {
                // Quadrant 4 is placed left of x at about 0.5 line heights per digit, narrower
                // than quadrant 1's 0.6.
                o.DrawString(topFourth, toothFont, Brushes.Black, x - topFourth.Length * h * 0.5f, y + 0.5f);
                string[] allbridge = bridge(POrder);
                for (int i = 0; i < allbridge.Length; i++)
                {
                    int[] newstring = split(allbridge[i]);

                    int num1 = newstring[0];//位置1~48
                    int num2 = newstring[1];
                    if (num1 > 38 && num2 <= 48)
                    {
                        int nowT1 = topFourth.IndexOf(Convert.ToString(num1 % 10));
                        int nowT2 = topFourth.IndexOf(Convert.ToString(num2 % 10));
                        if (nowT1 >= 0 && nowT2 >= 0)
                            o.DrawLine(drawnLine, x - topFourth.Length * h * 0.5f + 0.5f * h * nowT2 + 0.3f, y + 0.6f, x - topFourth.Length * h * 0.5f + 0.5f * h * nowT1 + 0.3f * h, y + 0.6f);
                    }
                }
                if (fourthlost.Count > 0)
                {
                    for (int i = 0; i < fourthlost.Count; i++)
                    {
                        topFourth = topFourth.Replace(fourthlost[i], lostMark);
                    }
                    o.DrawString(topFourth, toothFont, Brushes.Black, x - topFourth.Length * h * 0.5f, y + 0.5f);
                }

            }
        }
        /// <summary>
        /// 牙位排序
        /// </summary>
        private string toothposition(List<int> thenum)
        {
            // Bubble sort into descending order, done in place on the caller's list, then joined
            // into digits; e.g. [1, 3, 2] gives "321" and an empty list gives "".
            string result = ""; int j;
            for (int i = 0; i < thenum.Count - 1; i++)
            {
                for (j = 0; j < thenum.Count - 1 - i; j++)
                {
                    if (thenum[j] < thenum[j + 1])
                    {
                        int temp = thenum[j];
                        thenum[j] = thenum[(j + 1)];
                        thenum[(j + 1)] = temp;
                    }
                }
            }
            for (int i = 0; i < thenum.Count; i++)
            {
                result = result + thenum[i];
            }
            return result;

        }
        /// <summary>
        /// 具缺牙
        /// </summary>
        private string[] lost(int i, PrintOrderModel POrder)
        {
            // Returns the Lost array of product i, which may be null.
            return POrder.Product[i].Lost;
        }
        /// <summary>
        /// Sorts missing-tooth codes into the four lost lists by tens digit; a null array adds
        /// nothing, codes outside 10 to 49 are ignored, and a non-numeric entry throws.
        /// </summary>
        private void lostTpostion(String[] lost)
        {
            if (lost != null)
            {
                for (int i = 0; i < lost.Length; i++)
                {
                    int num = Convert.ToInt32(lost[i]);
                    switch (num / 10)
                    {
                        case 1:
                            firstlost.Add(Convert.ToString((num % 10))); break;
                        case 2:
                            secondlost.Add(Convert.ToString((num % 10))); break;
                        case 3:
                            thirdlost.Add(Convert.ToString((num % 10))); break;
                        case 4:
                            fourthlost.Add(Convert.ToString((num % 10))); break;
                        default:
                            break;
                    }
                }
            }
        }
        private string[] bridge(PrintOrderModel POrder)
        {
            return POrder.Bridge;
        }
        /// <summary>
        /// 输入的牙位和数据库牙位不一致,需要转换
        /// </summary>
        private int britooth(string tt)
        {
            // Converts 1 to 32 numbering to quadrant codes: 1 to 8 give 18 down to 11, 9 to 16
            // give 21 to 28, 17 to 24 give 38 down to 31, and 25 to 32 give 41 to 48. E.g. 8 has
            // remainder 0, taken as 8, so 9 - 8 + 10 = 11; numbers above 32 give 0.
            int result = 0;
            int number = Convert.ToInt32(tt);
            int str = (number - 1) / 8;
            int modder = number % 8;
            if (modder == 0) modder = 8;//等于0表示8
            switch (str)
            {
                case 0: result = 9 - modder + 10; break;
                case 1: result = modder + 20; break;
                case 2: result = 9 - modder + 30; break;
                case 3: result = modder + 40; break;
            }
            return result;
        }
        /// <summary>
        /// 分割数组里面的数
        /// </summary>
        private int[] split(string sAe)
        {
            //17,24换牙1到48
            int[] num = new int[2];
            // The entry must contain a comma with two numbers; e.g. "3,10" gives {16, 22}.
            string[] ssb = sAe.Split(',');
            num[0] = britooth(ssb[0]);
            num[1] = britooth(ssb[1]);
            return num;
        }
        /// <summary>
        /// 组织牙位汇总数据源
        /// </summary>
        private void AllToothPrint(PrintOrderModel POrder)
        {
            // Builds the union of all products' tooth positions into ToothPosSum, starting from
            // the first product's list. Each later position is removed and re-added, so a tooth
            // shared by products appears once, while a tooth listed twice in one product stays
            // twice. E.g. A {11,12} and B {12,21} give {11,12,21}.
            if (POrder.Product != null)
            {
                List<Product> Testop = new List<Product>(POrder.Product);
                List<string> allTop = new List<string>();
                allTop.AddRange(POrder.Product[0].TPosition);
                while (Testop.Count != 0)                //如果该集合不为空，则循环
                {
                    for (int i = 0; i < Testop[0].TPosition.Length; i++)
                    {
                        //判断该集合中第一个商品的数量是否为2，为2则remove掉该商品*2;

                        int num = HowMany(Testop[0].TPosition, Testop[0].TPosition[i]);//Testop为商品list,TPosition为某个产品的牙位数组
                        if (num == 2)//表示一个产品牙位有两个相同
                        {
                            //因为牙位相同所以只可以写成Testop[0].TPosition[i]
                            allTop.Remove(Testop[0].TPosition[i]);
                            allTop.Remove(Testop[0].TPosition[i]);
                            allTop.Add(Testop[0].TPosition[i]);
                            allTop.Add(Testop[0].TPosition[i]);
                        }
                        if (num == 1)
                        {
                            allTop.Remove(Testop[0].TPosition[i]);
                            allTop.Add(Testop[0].TPosition[i]);

                        }
                    }

                    Testop.RemoveAt(0);//从集合移走这个元素
                }
                POrder.ToothPosSum = allTop.ToArray();//将汇总的牙位赋给打印的牙位
            }
        }
        /// <summary>
        /// 判断某个牙位上商品数量
        /// </summary>
        private int HowMany(string[] s, string o)
        {
            // Counts exact string matches of o in s.
            int sum = 0;
            foreach (string str in s)
            {
                if (str == o)
                {
                    sum++;
                }
            }
            return sum;
        }
        /// <summary>
        /// 牙位汇总打印
        /// </summary>
        private void PrintToothSum(float x, float y, Font f, GetMBModel Gmb, PrintOrderModel POrder)
        {
            // ToothPosSum is rebuilt on every call, then drawn as one chart at (x, y) with pid -2
            // so missing teeth are merged across products.
            AllToothPrint(POrder);
            if (POrder.ToothPosSum != null)
            {
                Mdetail(x, y, f, POrder.ToothPosSum, -2, Gmb, POrder);
            }
        }
        /// <summary>
        /// 缺牙汇总打印
        /// </summary>
        private String[] lostSum(PrintOrderModel POrder)
        {
            // isFirst stays true until the first product with a non-null Lost list, whose entries
            // are copied whole. Later entries are removed and re-added, so a tooth missing in
            // several products appears once. For example, A {16} and B {16,26} give {16,26}. A
            // null Product returns null, which lostTpostion accepts.
            bool isFirst = true;
            if (POrder.Product != null)
            {
                List<String> LostSum = new List<String>(); List<Product> Testop = new List<Product>(POrder.Product);
                while (Testop.Count != 0)
                {
                    if (Testop[0].Lost != null)
                    {
                        if (isFirst == true) { isFirst = false; LostSum.AddRange(Testop[0].Lost); }//切记AddRange(Testop[0].Lost) 不能直接将第一个对象赋给LostSum.Add(Testop[0].Lost)
                        for (int i = 0; i < Testop[0].Lost.Length; i++)
                        {
                            LostSum.Remove(Testop[0].Lost[i]);
                            LostSum.Add(Testop[0].Lost[i]);
                        }
                    }
                    Testop.RemoveAt(0);//从集合移走这个元素
                }
                // The merged list keeps each missing tooth at the place of its last occurrence.
                return LostSum.ToArray();
            }
            return null;
        }
    }
}
