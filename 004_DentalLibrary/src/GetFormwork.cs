using System;
using System.Collections.Generic;
using System.Linq;
using DentalLibrary;
using System.Drawing;
using System.Data.SqlClient;
using System.IO;

///自定义模板名称：C#
///功能说明：打印机打印
///注：模板打印通用方法 
namespace DentalLibrary
{
    /// <summary>
    /// Holds one database helper, one barcode encoder, one QR encoder and four per-quadrant failure
    /// lists that Mdetail reuses, so an instance carries state from one call, and one tooth chart,
    /// to the next.
    /// </summary>
    public class GetFormwork
    {
        /// <summary>
        /// Every query in this class goes through this one ClassSQL instance; DataSet queries need
        /// no closing, while each reader is closed and then followed by a connection close.
        /// </summary>
        ClassSQL Csql = new ClassSQL();

        /// <summary>
        /// 条码设置
        /// </summary>
        BarcodeLib.Barcode bar = new BarcodeLib.Barcode();
        /// <summary>
        /// Shared by all QR items; EWM sets its mode, error correction, version and scale again for
        /// every row before encoding, so no item relies on settings left by the previous one.
        /// </summary>
        ThoughtWorks.QRCode.Codec.QRCodeEncoder Qrcode = new ThoughtWorks.QRCode.Codec.QRCodeEncoder();


        /// <summary>
        /// Template item names that map to single order fields. The position of each name is the
        /// index both OrderDirect methods use to pick from their values1 arrays, so the two lists
        /// must keep the same order and length of 31 entries. Indexes 4, 5, 11, 15 and 16 are the
        /// date fields run through TimeLX, and index 14 is the field refilled from AllCount.
        /// </summary>
        string[] information = new string[] {"订单编号","医院名称", "医生姓名",
             "患者姓名","收模日期","发货日期","备注","地区" ,"业务员","盒号" ,"客户单号" ,"打印时间", "制单人" , "合计","大写金额","计划交货时间" ,
                                    "制作完成时间","随单附件","患者年龄","医生备注","订单类型","试戴类型","医院地址","医院电话","医院备注","设计要求","医院编码","模型数量","付款类型","公司编码","订单批号"};
        /// <summary>
        /// Digits of failed teeth for quadrant 1 (the next three lists hold quadrants 2 to 4),
        /// stored as one-character strings; lostTpostion fills them and Mdetail clears them at its
        /// start, then replaces those digits in its tooth rows with a slash.
        /// </summary>
        List<string> firstlost = new List<string>();
        List<string> secondlost = new List<string>();
        List<string> thirdlost = new List<string>();
        List<string> fourthlost = new List<string>();
        /// <summary>
        /// Used by PrintProduct to fetch the three extra values printed on a product's material
        /// row.
        /// </summary>
        ClassAddControl cac = new ClassAddControl();
      #region 打印份数
        /// <summary>
        /// Reads the template row for Gmb.Mbid and stores four settings on Gmb by column position:
        /// column 6 as the price type, 4 as the row pitch, 5 as the time format and 3 as the cross
        /// flag. These positions depend on the column order of tb_mb; with no matching row Gmb
        /// keeps whatever values it already had.
        /// </summary>
        private void formwork(GetMBModel Gmb)
        {
            //获取模板对应的所有内容
            Gmb.PrintFormwork = "select * from tb_mb where mbid='" + SqlLiteral(Gmb.Mbid) + "'";//固定

            System.Data.DataSet ds = new System.Data.DataSet();
            // The query text stays in Gmb.PrintFormwork, and the DataSet created above is replaced
            // by the one getDataSet returns.
            ds = Csql.getDataSet(Gmb.PrintFormwork, "tb_mb");

            // Only the first matching row is used; any further rows with the same mbid are
            // ignored.
            if (ds.Tables[0].Rows.Count > 0)
            {
                Gmb.PriceLX = Convert.ToString(ds.Tables[0].Rows[0][6]);
                // Convert.ToSingle and Convert.ToInt32 throw on a value that does not convert, so
                // these columns of the template row must be filled with numbers.
                Gmb.RowPicth = Convert.ToSingle(ds.Tables[0].Rows[0][4]);
                Gmb.TimeLX = Convert.ToString(ds.Tables[0].Rows[0][5]);
                Gmb.Cross = Convert.ToInt32(ds.Tables[0].Rows[0][3]);
                
            }
        }


        #region 内容打印
            #region 标注打印

              #region 自定义

              /// <summary>
              /// Draws every free-text item of the template (XMNAME '自定义'). A null othername prints
              /// as '未知数据' because of the isnull in the query, and each row brings its own font,
              /// position and style.
              /// </summary>
              private void printZDY(GetMBModel Gmb)
              {
                  string v_zdy = "select isnull(othername,'未知数据') as othername,X,Y,UNDERLINE,BOLD,ZTID,SIZE from v_dy where MBID='" + SqlLiteral(Gmb.Mbid) + "' and XMNAME='自定义'";//固定

                  System.Data.DataSet dszdy = new System.Data.DataSet();
                  dszdy = Csql.getDataSet(v_zdy, "v_zdy");
                  int ZDYlen = dszdy.Tables[0].Rows.Count;   //自定义长度

                  for (int i = 0; i < ZDYlen; i++)
                  {
                      string Contenet = dszdy.Tables[0].Rows[i]["othername"].ToString();
                      float zdyX = Convert.ToSingle(dszdy.Tables[0].Rows[i]["x"]);
                      float zdyY = Convert.ToSingle(dszdy.Tables[0].Rows[i]["y"]);
                      // Font settings are written onto Gmb first because fontStyle builds the Font
                      // only from Gmb's FontName, FontSize, Bold and Underline.
                      Gmb.FontName = dszdy.Tables[0].Rows[i]["ztid"].ToString();
                      Gmb.Bold = dszdy.Tables[0].Rows[i]["bold"].ToString();
                      Gmb.Underline = dszdy.Tables[0].Rows[i]["underline"].ToString();
                      Gmb.FontSize = Convert.ToSingle(dszdy.Tables[0].Rows[i]["size"]);
                      Font drawFont = fontStyle(Gmb);
                      // The y column is passed as the horizontal position and x as the vertical
                      // one, as in every other drawing method here.
                      Gmb.gpi.DrawString(Contenet, drawFont, Brushes.Black, zdyY, zdyX);
                  }

              }
              #endregion

              #region 画线
              /// <summary>
              /// Draws the template's line items. Column 2 is the height and column 3 the width;
              /// the larger one decides the direction and length, and the other one, halved, is the
              /// pen thickness.
              /// </summary>
              private void printLine(GetMBModel Gmb)
              {
                  string v_line = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='line' and mbid='" + SqlLiteral(Gmb.Mbid) + "'";//固定

                  System.Data.DataSet dsline = new System.Data.DataSet();
                  dsline = Csql.getDataSet(v_line, "v_line");
                  int Linelen = dsline.Tables[0].Rows.Count;
                  for (int i = 0; i < Linelen; i++)
                  {
                      if (Convert.ToSingle(dsline.Tables[0].Rows[i][3]) >= Convert.ToSingle(dsline.Tables[0].Rows[i][2]))
                      {
                          // In the query column 0 is X and column 1 is Y, so lineY takes X and
                          // lineX takes Y.
                          float lineY = Convert.ToSingle(dsline.Tables[0].Rows[i][0]);
                          float lineX = Convert.ToSingle(dsline.Tables[0].Rows[i][1]);
                          float LineH = Convert.ToSingle(dsline.Tables[0].Rows[i][2]);
                          float LineW = Convert.ToSingle(dsline.Tables[0].Rows[i][3]);
                          Pen pen_ = new Pen(Brushes.Black, (LineH / 2));
                          Gmb.gpi.DrawLine(pen_, lineX, lineY, lineX + LineW, lineY);  //线条方向向右（X变化，Y无改变）
                      }
                      else
                      {
                          float lineY = Convert.ToSingle(dsline.Tables[0].Rows[i][0]);
                          float lineX = Convert.ToSingle(dsline.Tables[0].Rows[i][1]);
                          float LineH = Convert.ToSingle(dsline.Tables[0].Rows[i][2]);
                          float LineW = Convert.ToSingle(dsline.Tables[0].Rows[i][3]);
                          Pen pen_ = new Pen(Brushes.Black, (LineW / 2));
                          Gmb.gpi.DrawLine(pen_, lineX, lineY, lineX, lineY + LineH);//线条方向向下（X不变化，Y有改变）
                      }

                  }
              }
              #endregion

              #region 画框

              /// <summary>
              /// Draws each 'pic' item as an unfilled rectangle outline with a 0.2 pen, its
              /// top-left corner at (Y, X) and its size taken from XMSIZEW and XMsizeH.
              /// </summary>
              private void printRect(GetMBModel Gmb)
              {
                  string v_rect = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='pic' and mbid='" + SqlLiteral(Gmb.Mbid) + "'";//固定

                  // A reader is used here; it is closed and Csql.con_close is called before the
                  // method returns, so the next drawing step starts with no reader open.
                  SqlDataReader dr_v_rect = Csql.gettable(v_rect);
                  if (dr_v_rect.HasRows)
                  {
                      while (dr_v_rect.Read())
                      {

                          float rectY = Convert.ToSingle(dr_v_rect["X"]);
                          float rectX = Convert.ToSingle(dr_v_rect["Y"]);
                          float rectH = Convert.ToSingle(dr_v_rect["XMsizeH"]);
                          float rectW = Convert.ToSingle(dr_v_rect["XMSIZEw"]);
                          Pen pen_ = new Pen(Brushes.Black, 0.2F);
                          Gmb.gpi.DrawRectangle(pen_, rectX, rectY, rectW, rectH);

                      }
                  }
                  dr_v_rect.Close();
                  dr_v_rect.Dispose();
                  Csql.con_close();
              }
              #endregion

              #region 条形码

              /// <summary>
              /// Draws a Code128 barcode of POrder.OrderId at each barcode item's position, sized
              /// from the item's XMsizeH and XMSIZEW values; one image is encoded per item row.
              /// </summary>
              private void TXM(GetMBModel Gmb, PrintOrderModel POrder)
              {
                  string v_tiaoxingma = "select X,Y,XMsizeH,XMSIZEW from v_dy where XMNAME='条形码keywords' and mbid='" + SqlLiteral(Gmb.Mbid) + "'";//固定

                  SqlDataReader dr_v_tiaoxingma = Csql.gettable(v_tiaoxingma);
                  if (dr_v_tiaoxingma.HasRows)
                  {
                      while (dr_v_tiaoxingma.Read())
                      {


                          float TxmY = Convert.ToSingle(dr_v_tiaoxingma["x"]);
                          float TxmX = Convert.ToSingle(dr_v_tiaoxingma["y"]);
                          // Convert.ToInt32 rounds fractional sizes to the nearest whole number,
                          // halves going to the even one, because the encoder takes integer
                          // dimensions.
                          int txmw = Convert.ToInt32(dr_v_tiaoxingma["xmsizew"]);
                          int txmh = Convert.ToInt32(dr_v_tiaoxingma["xmsizeh"]);
                          bar.EncodedType = BarcodeLib.TYPE.CODE128;
                          Image img = bar.Encode(bar.EncodedType, POrder.OrderId, Color.Black, Color.White, txmh, txmw);
                          Gmb.gpi.DrawImage(img, TxmX, TxmY);

                      }
                  }
                  dr_v_tiaoxingma.Close();
                  dr_v_tiaoxingma.Dispose();
                  Csql.con_close();
              }
              #endregion

              #region 二维码

              /// <summary>
              /// Draws a QR code for each QR item of the template; the encoded text is what
              /// ClassAddControl.UrlEwm returns for POrder.MID.
              /// </summary>
              private void EWM(GetMBModel Gmb, PrintOrderModel POrder)
              {


                  string v_erweima = "select X,Y,XMsizeH,XMSIZEW,othername from v_dy where XMNAME='二维码keywords' and mbid='" + SqlLiteral(Gmb.Mbid) + "'";//固定

                  SqlDataReader dr_v_erweima = Csql.gettable(v_erweima);
                  if (dr_v_erweima.HasRows)
                  {
                      while (dr_v_erweima.Read())
                      {

                          float ewmY = Convert.ToSingle(dr_v_erweima["x"]);
                          float ewmX = Convert.ToSingle(dr_v_erweima["y"]);

                          // Byte mode and the lowest error-correction level, L, are set again for
                          // every row.
                          Qrcode.QRCodeEncodeMode = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ENCODE_MODE.BYTE;
                          Qrcode.QRCodeErrorCorrect = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ERROR_CORRECTION.L;
                          // XMsizeH is the QR version with a floor of 5: 3 becomes 5 while 7 stays
                          // 7. A higher version holds more data in a denser symbol. XMSIZEW
                          // becomes the scale, the size of each module.
                          Qrcode.QRCodeVersion = Convert.ToInt16(dr_v_erweima["xmsizeh"]) <= 5 ? 5 : Convert.ToInt32(dr_v_erweima["xmsizeh"]);
                          Qrcode.QRCodeScale = Convert.ToInt16(dr_v_erweima["xmsizew"]);
                          Image img;
                          string str = "";
                          ClassAddControl addControl = new ClassAddControl();
                          str = addControl.UrlEwm(POrder.MID);
                          img = Qrcode.Encode(str);
                          Gmb.gpi.DrawImage(img, ewmX, ewmY);

                      }
                  }
                  dr_v_erweima.Close();
                  dr_v_erweima.Dispose();
                  Csql.con_close();
              }
              #endregion
          #endregion

          #region 格式化

        /// <summary>
        /// Builds one line of order text from the parts whose keys appear in s, always in this
        /// order: doctor, patient and hospital names, product names, tooth positions and finish
        /// date. For s = "Dname,Toothkind" with doctor D and one product P the result is "医生姓名：D P
        /// ".
        /// </summary>
        private string GLdate(string s, PrintOrderModel POrder)
        {
            string ss = "";
            // The first match assigns rather than appends, which gives the same result because ss
            // is still empty here.
            if (ISchecked(s, "Dname"))
            { ss = "医生姓名：" + POrder.Doctor + " "; }
            if (ISchecked(s, "Pname"))
            { ss = ss + "患者姓名：" + POrder.Patient + " "; }
            if (ISchecked(s, "Hname"))
            { ss = ss + "医院名称：" + POrder.Hospital + " "; }
            // When both Toothkind and TPosition are set, each product's name is followed by its
            // own tooth positions.
            if (ISchecked(s, "Toothkind"))
            {
                bool temp = false;
                if (ISchecked(s, "TPosition"))
                    temp = true;
                if (POrder.Product != null && POrder.Product.Count != 0)
                {
                    for (int i = 0; i < POrder.Product.Count; i++)
                    {

                        if (temp)
                        { ss = ss + POrder.Product[i].ProductName + " " + ArrayToString(POrder.Product[i].TPosition) + " "; }
                        else
                        { ss = ss + POrder.Product[i].ProductName + " "; }
                    }
                }
            }
             // Tooth positions print on their own only when product names are not requested, so
             // they are not written twice.
             if (ISchecked(s, "TPosition") && !ISchecked(s, "Toothkind"))
             {
                 if (POrder.Product != null && POrder.Product.Count != 0)
                 {
                     for (int i = 0; i < POrder.Product.Count; i++)
                     {
                         ss = ss + ArrayToString(POrder.Product[i].TPosition) + " ";
                     }
                 }
             }
            if (ISchecked(s, "FinishDate"))
            { ss = ss + POrder.FinishDateTime; }
            
            return ss;
        }

        /// <summary>
        /// 判断信息是否被珊所选中
        /// </summary>
        private bool ISchecked(string s, string v)
        {
            // A plain substring test, so a key also matches inside a longer word: s containing
            // "TPositions" still counts as TPosition. The string overload of IndexOf compares with
            // the current culture, and a null s throws.
            if (s.IndexOf(v) >= 0)
                return true;
            else
                return false;
        }
        /// <summary>
        /// SQL字符串常量内容（单引号转义）
        /// </summary>
        private static string SqlLiteral(object v)
        {
            // Doubles each single quote so the value can sit between quotes in the SQL text: a'b
            // becomes a''b. Convert.ToString turns a null object into an empty string, so null
            // gives ''.
            return Convert.ToString(v).Replace("'", "''");
        }
        /// <summary>
        /// SQL列名（方括号界定）
        /// </summary>
        private static string SqlColumn(string name)
        {
            // Trims the name and wraps it in brackets, doubling any closing bracket inside:
            // "col]x" becomes "[col]]x]". A null name throws.
            return "[" + name.Trim().Replace("]", "]]") + "]";
        }
        /// <summary>
        /// 转换为字符串
        /// </summary>
        private string ArrayToString(string[] s)
        {
            // Each element is followed by one space, so {"11","12"} gives "11 12 "; a null or
            // empty array gives "".
            string ss = "";
            if (s != null && s.Length != 0)
            {
                for (int i = 0; i < s.Length; i++)
                {
                    ss = ss + s[i] + " ";
                }
            }
            return ss;
        }





        #endregion


              #region 公司
              /// <summary>
              /// Draws the template's company items (Lxid 2). Each item's xmdata names a systemset
              /// value in three dot-separated parts: part 1 is the kind to match and part 2 the
              /// column to read, while part 0 is not used. Items named 'logo' read an image from
              /// that column, all others read text.
              /// </summary>
              private void PrintCompany(GetMBModel Gmb)
              {
                  Graphics g = Gmb.gpi;
                  string sd = "select xmname,xmdata,ztid,size,underline,X,Y,bold,mbid from tb_xmys as ys join  tb_xm as xm on ys.XMID=xm.XMID where ys.MBID='" + SqlLiteral(Gmb.Mbid) + "' and xm.Lxid = 2 ";//固定
                  SqlDataReader dr_company = Csql.gettable(sd);
                  // The lookups below open connections of their own in ClassSQL.MY_con, so this one
                  // is kept to be closed after the rows.
                  SqlConnection companyCon = ClassSQL.MY_con;


                  while (dr_company.Read())
                  {
                      // Blank xmdata is skipped; Convert.ToString turns a database null into "",
                      // so null values are already caught by the first test.
                      if (Convert.ToString(dr_company["xmdata"]).Trim() != "" && dr_company["xmdata"] != null)
                      {
                          Gmb.FontName = dr_company["ztid"].ToString();
                          Gmb.FontSize = Convert.ToSingle(dr_company["size"]);
                          Gmb.Underline = dr_company["underline"].ToString();
                          Gmb.Bold = dr_company["bold"].ToString();
                          float cY = Convert.ToSingle(dr_company["y"]);
                          float cX = Convert.ToSingle(dr_company["x"]);
                          // The font is built before the lookup so text items use this row's
                          // settings; logo items do not use it.
                          Font font_ = fontStyle(Gmb);
                          {
                              string ztr = dr_company["xmdata"].ToString();
                              // "a.K.C" selects column C of the systemset row whose kind is 'K';
                              // an xmdata with fewer than three parts makes strr[2] throw.
                              string[] strr = ztr.Split('.');
                              if (dr_company["xmname"].ToString() == "logo")
                              {
                                  // The column name is bracketed by SqlColumn and the kind quoted
                                  // by SqlLiteral, so both template values land in the query as a
                                  // column name and a string literal.
                                  sd = " select " + SqlColumn(strr[2]) + " from systemset where kind='" + SqlLiteral(strr[1]) + "'";
                                  SqlDataReader dr_com = Csql.gettable(sd);
                                  if (dr_com.HasRows)
                                  {
                                      // Only the first row of the lookup is used.
                                      dr_com.Read();
                                      byte[] mphoto;
                                      // The cast requires the column to hold binary data; a
                                      // database null there throws instead of skipping the logo.
                                      mphoto = (byte[])dr_com[0];
                                      if (mphoto.Length > 0)
                                      {
                                          MemoryStream ms;
                                          // The stream is built over the same array and then
                                          // rewritten with its own bytes, which leaves the content
                                          // unchanged but moves Position to the end; resetting
                                          // Position to 0 lets Bitmap read from the start.
                                          ms = new MemoryStream(mphoto, true);
                                          ms.Write(mphoto, 0, mphoto.Length);
                                          ms.Position = 0;
                                          Image image;
                                          image = new Bitmap(ms);
                                          // The logo is scaled to a fixed 10 by 10 box at (y, x),
                                          // whatever size the template item has.
                                          g.DrawImage(image, cY, cX, 10, 10);
                                          ms.Close();
                                          ms.Dispose();
                                      }
                                  }
                                  // Each inner lookup is closed and followed by con_close before
                                  // the outer reader moves on to its next row.
                                  dr_com.Close();
                                  dr_com.Dispose();
                                  Csql.con_close();
                              }
                              else
                              {
                                  sd = " select " + SqlColumn(strr[2]) + " from systemset where kind='" + SqlLiteral(strr[1]) + "'";
                                  SqlDataReader dr_zt = Csql.gettable(sd);
                                  if (dr_zt.HasRows)
                                  {
                                      dr_zt.Read();
                                      // Only the first value of the lookup is drawn, as text at
                                      // (y, x).
                                      g.DrawString(Convert.ToString(dr_zt[0]), font_, Brushes.Black, cY, cX);
                                  }
                                  dr_zt.Close();
                                  dr_zt.Dispose();
                                  Csql.con_close();
                              }
                          }
                      }
                  }
                  dr_company.Close();
                  dr_company.Dispose();
                  companyCon.Close();
              }
              #endregion
        #endregion
        #region  外返
        /// <summary>
        /// Returns oldnum from the Mechanic row whose id is POrder.MID, or a single space when no
        /// row is found.
        /// </summary>
        private string Redoinfo(PrintOrderModel Porder)
        {
            string oldnum = " ";
            string sd = "select oldnum from Mechanic where id='" + Porder.MID + "'";//固定
            SqlDataReader dr_num = Csql.gettable(sd);
            if (dr_num.HasRows)
            {
                dr_num.Read();
                oldnum = Convert.ToString(dr_num[0]);
            }
            dr_num.Close();
            dr_num.Dispose();
            Csql.con_close();
            return oldnum;
        }

        /// <summary>
        /// Joins every distinct EName of the MDDetail rows for mid after a leading space, each name
        /// followed by a space: names A and B give " A B ". With no rows the result is " ".
        /// </summary>
        private string LastPreson(int mid)
        {
            string Lastperson = " ";
            string sd = "select distinct EName from MDDetail where MID='" + mid + "'";
            SqlDataReader dr_LastPerson = Csql.gettable(sd);
            if (dr_LastPerson.HasRows)
            {
                while (dr_LastPerson.Read())
                {
                    Lastperson = Lastperson + Convert.ToString(dr_LastPerson["ename"]) + " ";
                }
            }
            dr_LastPerson.Close();
            dr_LastPerson.Dispose();
            Csql.con_close();
            return Lastperson;
        }
        #endregion

        #region 通用模板

        /// <summary>
        /// Finds the hospital whose name matches POrder.Hospital, a null name being searched as
        /// empty, and copies address, remark, phone and code from the first row onto POrder. With
        /// no match these fields keep their current values; because of the join, a hospital only
        /// matches if some Mechanic row carries its name.
        /// </summary>
        private void HospitalInfo(PrintOrderModel POrder)
        {
            string sd = "select  Hospital.Address,Hospital.Remark,Hospital.Tel,Hospital.NameCode from Hospital join Mechanic as m on m.HName=Hospital.Name where m.Hname='" + (POrder.Hospital ?? "").Replace("'", "''") + "'";//固定
            SqlDataReader dr_Hospital = Csql.gettable(sd);
            if (dr_Hospital.HasRows)
            {
                dr_Hospital.Read();
                POrder.HAddress = Convert.ToString(dr_Hospital["Address"]);
                POrder.HRemark = Convert.ToString(dr_Hospital["Remark"]);
                POrder.Htel = Convert.ToString(dr_Hospital["Tel"]);
                POrder.HospotalNum = Convert.ToString(dr_Hospital["NameCode"]);
            }
            dr_Hospital.Close();
            dr_Hospital.Dispose();
            Csql.con_close();
        }
        /// <summary>
        /// 外返打印
        /// </summary>
        /// <param name="Gmb">选中的模板</param>
        /// <param name="POrder">订单对象</param>
        public void OrderDirect(GetMBModel Gmb, PrintOrderModel POrder, PrintRedoModel PReDo)
        {
            // Prints the template for an external redo ('外返'). Hospital details are loaded first
            // so that the address, phone, remark and code items can print them.
            HospitalInfo(POrder);
            formwork(Gmb);   //打印份数
            printZDY(Gmb);       //自定义
            printLine(Gmb);  //画线  
            printRect(Gmb);  //画矩形
            TXM(Gmb, POrder);//条形码
            EWM(Gmb, POrder);//二维码
            PrintCompany(Gmb);

            // This overload prints item types 1 and 4; each row gives the item name, font,
            // position and box size.
            string sd = "select xmname,ztid,size,underline,X,Y,xmsizeh,xmsizew,bold,mbid from tb_xmys as ys join  tb_xm as xm on ys.XMID=xm.XMID where ys.MBID='" + SqlLiteral(Gmb.Mbid) + "' and xm.Lxid in (1,4) ";//固定
            SqlDataReader dr_v_zhuyi = Csql.gettable(sd);
            if (dr_v_zhuyi.HasRows)
            {
                while (dr_v_zhuyi.Read())
                {
                    // index is the position of the name in information, or -1 when it is not an
                    // order field; -1 sends the item on to the redo names and then to
                    // PrintProInfo.
                    int index = Array.IndexOf(information, dr_v_zhuyi[0].ToString());
                    Gmb.FontName = dr_v_zhuyi["ztid"].ToString();
                    Gmb.FontSize = Convert.ToSingle(dr_v_zhuyi["size"]);
                    Gmb.Underline = dr_v_zhuyi["underline"].ToString();
                    Gmb.Bold = dr_v_zhuyi["bold"].ToString();
                    // x goes into TYY and y into TYX, so TYX is the horizontal position when
                    // drawing.
                    float TYY = Convert.ToSingle(dr_v_zhuyi["x"]);
                    float TYX = Convert.ToSingle(dr_v_zhuyi["y"]);
                    float sizeh = Convert.ToSingle(dr_v_zhuyi["xmsizeh"]);
                    float sizew = Convert.ToSingle(dr_v_zhuyi["xmsizew"]);
                    Font font_ = fontStyle(Gmb);


                    if (index >= 0)
                    {
                        switch (index)
                        {
                            // Date items rewrite their POrder field through TimeLX before values1
                            // is built, so the reformatted text is what gets drawn; TimeLX throws
                            // if the field does not parse as a date.
                            case 4:
                                POrder.AcceptDate = TimeLX(POrder.AcceptDate, Gmb);
                                break;
                            case 5:
                                POrder.Sendtime = TimeLX(POrder.Sendtime, Gmb);
                                break;
                            case 11:
                                POrder.PrintdateTime = TimeLX(POrder.PrintdateTime, Gmb);
                                break;
                            case 15:
                                POrder.PlanDateTime = TimeLX(POrder.PlanDateTime, Gmb);
                                break;
                            case 16:
                                POrder.FinishDateTime = TimeLX(POrder.FinishDateTime, Gmb);
                                break;


                            case 14:
                                // DXprice is refilled from AllCount through DXzh.NumGetStr each
                                // time item 14 is printed; AllCount must parse as a double or this
                                // throws.
                                POrder.DXprice = DXzh.NumGetStr(Convert.ToDouble(POrder.AllCount));
                                break;
                            case 12: break;
                            case 13: break;
                            default:
                                break;

                        }


                        // Built again for every item so it picks up a value changed just above;
                        // its order must match information entry for entry.
                        string[] values1 = { POrder.OrderId, POrder.Hospital, POrder.Doctor, POrder.Patient, POrder.AcceptDate, POrder.Sendtime, POrder.Remark, POrder.District, POrder.Sendman, POrder.BoxNo, POrder.CustomNum, POrder.PrintdateTime, POrder.Operators, POrder.AllCount, POrder.DXprice, POrder.PlanDateTime, POrder.FinishDateTime, POrder.Annex, POrder.PatientAge, POrder.DRemark, POrder.OrderType, POrder.TryType, POrder.HAddress, POrder.Htel, POrder.HRemark, POrder.Instruction, POrder.HospotalNum, POrder.ModleNum, POrder.PayKind, POrder.CompanyNo, POrder.OrderNo };
                        string OrderAdd = values1[index];
                        switch (index)
                        {
                            // Remark-like fields, indexes 6, 17, 19, 24 and 25, are drawn inside a
                            // sizew by sizeh rectangle so long text wraps and is clipped to the
                            // box; other fields print on one line from the point.
                            case 6:
                            case 17:
                            case 19:
                            case 24:
                            case 25:
                                Gmb.gpi.DrawString(OrderAdd, font_, Brushes.Black, new RectangleF(TYX, TYY, sizew, sizeh));
                                break;

                            default:
                                Gmb.gpi.DrawString(OrderAdd, font_, Brushes.Black, TYX, TYY); break;

                        }
                    }
                    else
                    {
                        // Redo item names, matched to values2 by position.
                        string[] strings = { "去向工序", "外返类别", "外返责任人", "外返责任部门", "外返备注", "外返原因", "原单号", "上次制作人" };
                        int indexr = Array.IndexOf(strings, dr_v_zhuyi["xmname"].ToString());
                        if (indexr >= 0)
                        {
                            // Both lookups run again for every redo item in the template, so a
                            // template with three redo items makes six extra queries.
                            PReDo.OldOrderid = Redoinfo(POrder);
                            PReDo.Lastpreson = LastPreson(POrder.MID);
                            string[] values2 = { PReDo.NextDept, PReDo.RedoKind, PReDo.Ename, PReDo.Dept, PReDo.RedoRemark, PReDo.RedoReason, PReDo.OldOrderid, PReDo.Lastpreson };
                            string R_Info = values2[indexr];
                            // The redo remark and the last-maker list (indexes 4 and 7) wrap
                            // inside the item's box; the other redo values print on one line.
                            if (Convert.ToString(dr_v_zhuyi["xmname"]) == "外返备注" || indexr == 7)
                            {
                                Gmb.gpi.DrawString(R_Info, font_, Brushes.Black, new RectangleF(TYX, TYY, sizew, sizeh));
                            }
                            else
                                Gmb.gpi.DrawString(R_Info, font_, Brushes.Black, TYX, TYY);
                        }
                        else
                        {
                            // Any other name is tried as a product column or tooth chart; a name
                            // PrintProInfo does not know draws nothing.
                            PrintProInfo(dr_v_zhuyi["xmname"].ToString(), Gmb, POrder, TYX, TYY, font_);
                        }
                    }
                }
            }

            dr_v_zhuyi.Close();
            dr_v_zhuyi.Dispose();
            Csql.con_close();

        }
        /// <summary>
        /// Prints the template for an internal redo ('内返') in the same steps as the external
        /// overload, but with item types 1 and 3 and the internal redo fields. It does not call
        /// HospitalInfo, so hospital items print whatever POrder already holds.
        /// </summary>
        public void OrderDirect(GetMBModel Gmb, PrintOrderModel POrder, PrintInternalModel PInternal)
        {

            #region 固定
            formwork(Gmb);   //打印份数
            printZDY(Gmb);       //自定义
            printLine(Gmb);  //画线  
            printRect(Gmb);  //画矩形
            TXM(Gmb, POrder);//条形码
            EWM(Gmb, POrder);//二维码
            PrintCompany(Gmb);
            #endregion

            #region 内容打印
            string sd = "select xmname,ztid,size,underline,X,Y,xmsizeh,xmsizew,bold,mbid from tb_xmys as ys join  tb_xm as xm on ys.XMID=xm.XMID where ys.MBID='" + SqlLiteral(Gmb.Mbid) + "' and xm.Lxid in (1,3) ";//固定
            SqlDataReader dr_Inside = Csql.gettable(sd);

            // With no rows Read returns false at once, so the loop simply does not run.
            while (dr_Inside.Read())
            {

                int index = Array.IndexOf(information, dr_Inside[0].ToString());
                Gmb.FontName = dr_Inside["ztid"].ToString();
                Gmb.FontSize = Convert.ToSingle(dr_Inside["size"]);
                Gmb.Underline = dr_Inside["underline"].ToString();
                Gmb.Bold = dr_Inside["bold"].ToString();
                float TYY = Convert.ToSingle(dr_Inside["x"]);
                float TYX = Convert.ToSingle(dr_Inside["y"]);
                float sizeh = Convert.ToSingle(dr_Inside["xmsizeh"]);
                float sizew = Convert.ToSingle(dr_Inside["xmsizew"]);
                Font font_ = fontStyle(Gmb);

                ///内返信息
                if (index >= 0)
                {
                    switch (index)
                    {
                        case 4:
                            POrder.AcceptDate = TimeLX(POrder.AcceptDate, Gmb);
                            break;
                        case 5:
                            POrder.Sendtime = TimeLX(POrder.Sendtime, Gmb);
                            break;
                        case 11:
                            POrder.PrintdateTime = TimeLX(POrder.PrintdateTime, Gmb);
                            break;
                        case 15:
                            POrder.PlanDateTime = TimeLX(POrder.PlanDateTime, Gmb);
                            break;
                        case 16:
                            POrder.FinishDateTime = TimeLX(POrder.FinishDateTime, Gmb);
                            break;


                        case 14:
                            POrder.DXprice = DXzh.NumGetStr(Convert.ToDouble(POrder.AllCount));
                            break;
                        case 12: break;
                        case 13: break;
                        default:
                            break;

                    }


                    // Every order field is drawn on one line here, including the remark-like ones
                    // that the external overload wraps in a box.
                    string[] values1 = { POrder.OrderId, POrder.Hospital, POrder.Doctor, POrder.Patient, POrder.AcceptDate,POrder.Sendtime, POrder.Remark, POrder.District, POrder.Sendman, POrder.BoxNo, POrder.CustomNum, POrder.PrintdateTime, POrder.Operators, POrder.AllCount, POrder.DXprice, POrder.PlanDateTime, POrder.FinishDateTime, POrder.Annex, POrder.PatientAge, POrder.DRemark, POrder.OrderType, POrder.TryType, POrder.HAddress, POrder.Htel, POrder.HRemark, POrder.Instruction, POrder.HospotalNum, POrder.ModleNum, POrder.PayKind, POrder.CompanyNo, POrder.OrderNo };
                    string OrderAdd = values1[index];
                    Gmb.gpi.DrawString(OrderAdd, font_, Brushes.Black, TYX, TYY);
                }
                else
                {
                    // Internal redo item names, matched to values2 by position.
                    string[] strings = { "内返类别", "内返责任人", "内返责任工序", "内返原因", "内返接收工序", "内返接收人", "内返时间" };
                    int indexr = Array.IndexOf(strings, dr_Inside["xmname"].ToString());
                    if (indexr >= 0)
                    {
                        // InternalDateTime on PInternal is rewritten through TimeLX each time an
                        // internal item is drawn, before values2 is built.
                        PInternal.InternalDateTime = TimeLX(PInternal.InternalDateTime, Gmb);
                        string[] values2 = { PInternal.InternalRedoKind, PInternal.InternalReasonPerson, PInternal.InternalDepartmentName, PInternal.InternalReason, PInternal.InternalProcessName, PInternal.InternalEmployeeName, PInternal.InternalDateTime };
                        string R_info = values2[indexr];
                        // Only the reason, index 3, wraps inside the item's box.
                        if (indexr == 3)
                        {
                            Gmb.gpi.DrawString(R_info, font_, Brushes.Black, new RectangleF(TYX, TYY, sizew, sizeh));
                        }
                        else
                            Gmb.gpi.DrawString(R_info, font_, Brushes.Black, TYX, TYY);
                    }
                    else
                    {
                        PrintProInfo(dr_Inside["xmname"].ToString(), Gmb,POrder, TYX, TYY,font_);
                    }
                }
            }
            dr_Inside.Close();
            dr_Inside.Dispose();
            Csql.con_close();
            #endregion
        }
        #endregion
        /// <summary>
        /// Routes a product item by name. The redo and internal aliases are mapped to the shared
        /// names first; then index 7 (牙位) draws one tooth chart per product, 8 (牙位合计) one combined
        /// chart, and 0 to 6 print one product column. An unknown name draws nothing.
        /// </summary>
        private void PrintProInfo(string ZDname, GetMBModel Gmb, PrintOrderModel POrder, float x, float y,Font f)
        {
            // Positions 0 to 6 must match the strings array PrintProduct builds for each product.
            string[] strings = { "产品名称", "颜色", "数量", "小计", "单价", "说明" ,"单位","牙位","牙位合计"};
            if (ZDname == "外返产品" || ZDname == "内返产品")
            {
                ZDname = "产品名称";
            }
            if (ZDname == "外返牙位" || ZDname == "内返牙位")
            {
                ZDname = "牙位";
            }
            if (ZDname == "内返数量")
            {
                ZDname = "数量";
            }

            int indexp = Array.IndexOf(strings, ZDname);
            if (indexp >= 0)
            {
                if (indexp == 7)
                {
                    PrintToothPos(x, y, f, Gmb, POrder);
                }
                else
                    if (indexp == 8)
                    {
                        PrintToothSum(x, y, f, Gmb, POrder);
                    }
                    else
                    {
                        PrintProduct(indexp, f, x, y, Gmb, POrder);
                    }
            }
        }

        /// <summary>
        /// 时间类型
        /// </summary>
        private string TimeLX(string oldTime, GetMBModel Gmb)
        {
            // The time string must parse as a date, otherwise this throws. In the first five
            // formats parts are not zero-padded: month 3 day 7 in "MM-DD" gives "3-7". The others
            // print as ClassAddControl's timelx does.
            DateTime t = Convert.ToDateTime(oldTime);



            // Returned as it is when Gmb.TimeLX is not one of the listed formats.
            string Time = "9999-1-1";
            switch (Gmb.TimeLX)
            {
                case "YYYY-MM-DD":
                    Time = t.Year + "-" + t.Month + "-" + t.Day;//年月日
                    break;

                // This format returns the input text unchanged, though it still had to parse as a
                // date above.
                case "YYYY-MM-DD 0:00:00":
                    Time = oldTime;
                    break;
                case "MM-DD-YYYY":
                    Time = t.Month + "-" + t.Day + "-" + t.Year;
                    break;
                case "MM-DD"://月日
                    Time = t.Month + "-" + t.Day;
                    break;
                case "YYYY-MM"://年月
                    Time = t.Year + "-" + t.Month;
                    break;
                case "YYYY/MM/DD":
                    // The slashes are quoted in the custom format so they print as '/' rather than
                    // the current culture's date separator; the other slash formats below do the
                    // same.
                    Time = t.Year + t.ToString("'/'MM'/'dd");
                    break;
                case "YYYY年MM月DD日":
                    Time = t.Year + "年" + t.Month + "月" + t.Day + "日";
                    break;
                case "MM/DD/YYYY":
                    Time = t.ToString("MM'/'dd'/'") + t.Year;
                    break;
                case "DD-MM-YYYY":
                    Time = t.ToString("dd-MM-") + t.Year;
                    break;
                case "DD/MM/YYYY":
                    Time = t.ToString("dd'/'MM'/'") + t.Year;
                    break;
                case "YYYYMMDD":
                    Time = t.Year + t.ToString("MMdd");
                    break;
                case "YYMMDD":
                    // Substring(2) keeps the last two digits of a four-digit year.
                    Time = t.Year.ToString().Substring(2) + t.ToString("MMdd");
                    break;
                case "DD-英文月份-YYYY":
                    // The month text comes from ClassAddControl.CtoEn.
                    Time = t.ToString("dd-") + ClassAddControl.CtoEn(t.Month) + "-" + t.Year;
                    break;
                case "DD/英文月份/YYYY":
                    Time = t.ToString("dd'/'") + ClassAddControl.CtoEn(t.Month) + "/" + t.Year;
                    break;
                case "英文月份-DD-YYYY":
                    Time = ClassAddControl.CtoEn(t.Month) + t.ToString("-dd-") + t.Year;
                    break;
                case "英文月份/DD/YYYY":
                    Time = ClassAddControl.CtoEn(t.Month) + t.ToString("'/'dd'/'") + t.Year;
                    break;

            }
            return Time;
        }
        /// <summary>
        /// 价格类型
        /// </summary>
        private void PriceLX(int i, GetMBModel Gmb, PrintOrderModel POrder)
        {

            // Picks the real or quoted unit price into Gmb.UPrice and sets the product's subtotal
            // to price × quantity, e.g. 120.1 × 3 → "360.3". Any other price type leaves both as they
            // were, so the previous product's unit price would be reused.
            switch (Gmb.PriceLX)
            {
                case "实价":
                    Gmb.UPrice = POrder.Product[i].ProSPrice;
                    POrder.Product[i].SmallCount = Convert.ToString(Convert.ToDouble(POrder.Product[i].ProSPrice) * Convert.ToDouble(POrder.Product[i].ProNum));
                    break;
                case "报价":
                    Gmb.UPrice = POrder.Product[i].ProBPrice;
                    POrder.Product[i].SmallCount = Convert.ToString(Convert.ToDouble(POrder.Product[i].ProBPrice) * Convert.ToDouble(POrder.Product[i].ProNum));
                    break;
                default: break;
            }
        }

        /// <summary>
        /// 将牙位数组里的缺失牙和失败烤瓷加上
        /// </summary>
        private void TopsAndLost(PrintOrderModel POrder)
        {
            // For each product, appends every failed tooth in Lost that TPosition lacks, so failed
            // teeth appear in the chart and can be slashed out: TPosition {11,12} with Lost
            // {12,13} becomes {11,12,13}. Running it again adds nothing, products with a null Lost
            // are left alone, and a null TPosition throws.
            for (int i = 0; i < POrder.Product.Count; i++)
            {
                List<string> Tposcopy = new List<string>(POrder.Product[i].TPosition);
                if (POrder.Product[i].Lost != null)
                {
                    for (int j = 0; j < POrder.Product[i].Lost.Length; j++)
                    {
                        int result = HowMany(POrder.Product[i].TPosition, POrder.Product[i].Lost[j]);
                        if (result == 0)
                            Tposcopy.Add(POrder.Product[i].Lost[j]);
                    }
                    POrder.Product[i].TPosition = Tposcopy.ToArray();
                }

            }
        }
        /// <summary>
        /// Draws one tooth chart per product, stacked downward; row j sits (font height + 1.75) ×
        /// RowPicth × j below y, so with height 4 and pitch 1 the rows start at y, y + 5.75, and so
        /// on.
        /// </summary>
        private void PrintToothPos(float x, float y, Font f, GetMBModel Gmb, PrintOrderModel POrder)
        {
            float _height = f.GetHeight(Gmb.gpi);
            if (POrder.Product != null)
            {
                // Failed teeth are merged into TPosition first, and that change stays on the
                // products.
                TopsAndLost(POrder);
                int j = 0;
                for (int i = 0; i < POrder.Product.Count; i++)
                {
                    Mdetail(x, y + (_height + 1.75f) * Gmb.RowPicth * j, f, POrder.Product[i].TPosition, i, Gmb, POrder);
                    j++;
                    // A product whose Material is anything but the empty string, null included,
                    // skips one extra row to match the material row PrintProduct prints under it,
                    // so charts and product columns stay aligned.
                    if (POrder.Product[i].Material != "")
                    {

                        j++;
                    }//增加金属材质
                }
            }
        }
        /// <summary>
        /// 产品信息打印
        /// </summary>
        private void PrintProduct(int i, Font f, float x, float y, GetMBModel Gmb, PrintOrderModel POrder)
        {

            // Prints column i (0 name, 1 color, 2 quantity, 3 subtotal, 4 unit price, 5 remark, 6
            // unit) for every product, one row each, with the same spacing as PrintToothPos.
            int j = 0;
            float _height = f.GetHeight(Gmb.gpi);
            if (POrder.Product != null)
            {
                for (int s = 0; s < POrder.Product.Count; s++)
                {
                    // PriceLX must run first for each product: it sets Gmb.UPrice and the
                    // product's SmallCount, which the array below reads.
                    PriceLX(s, Gmb, POrder);
                    string[] strings = { POrder.Product[s].ProductName, POrder.Product[s].Pcolor, POrder.Product[s].ProNum, POrder.Product[s].SmallCount, Gmb.UPrice, POrder.Product[s].MRemark, POrder.Product[s].Unit };
                    string ss = strings[i];
                    Gmb.gpi.DrawString(ss, f, Brushes.Black, x, y + (_height + 1.75f) * Gmb.RowPicth * j);
                    j++;
                    // Products with a material get a second row, printed only for columns 0, 2, 3
                    // and 4: the material name, or entries 1, 2 and 0 of what cac.GuiJin returns.
                    // GuiJin is called for every such product whichever column is printing.
                    if (POrder.Product[s].Material != "")
                    {
                        string[] strings1 = cac.GuiJin(POrder.MID, POrder.Product[s].ProductName, POrder.Product[s].Material);
                        switch (i)
                        {
                            case 0:
                                Gmb.gpi.DrawString(POrder.Product[s].Material, f, Brushes.Black, x, y + (_height + 1.75f) * Gmb.RowPicth * j);
                                break;
                            case 2:
                                Gmb.gpi.DrawString(strings1[1], f, Brushes.Black, x, y + (_height + 1.75f) * Gmb.RowPicth * j);
                                break;
                            case 3:
                                Gmb.gpi.DrawString(strings1[2], f, Brushes.Black, x, y + (_height + 1.75f) * Gmb.RowPicth * j);
                                break;
                            case 4:
                                Gmb.gpi.DrawString(strings1[0], f, Brushes.Black, x, y + (_height + 1.75f) * Gmb.RowPicth * j);
                                break;
                            default:
                                break;


                        }
                        // The material row is counted even for columns that print nothing on it,
                        // so every column keeps the same row grid.
                        j++;
                    }
                }
            }
        }
        #endregion

        #region  牙齿绘制

        /// <summary>
        /// 设置字型
        /// </summary>


        private Font fontStyle(GetMBModel Gmb)
        {
            // Bold and Underline are compared with the exact text "True", so "true" or "1" count
            // as off. The three tests are exclusive and give bold, underline, both or neither.
            FontStyle Style = FontStyle.Regular;
            if (Gmb.Bold == "True" && Gmb.Underline == "True")
            { Style |= FontStyle.Bold | FontStyle.Underline; }
            if (Gmb.Bold == "True" && Gmb.Underline != "True")
            { Style |= FontStyle.Bold; }
            if (Gmb.Bold != "True" && Gmb.Underline == "True")
            { Style |= FontStyle.Underline; }
            // A new Font is made on every call from Gmb's current name and size.
            return new Font(Gmb.FontName, Gmb.FontSize, Style);
        }
        /// <summary>
        /// 画出一个牙齿
        /// </summary>
        /// <param name="Gmb">模板信息</param>
        private void Mdetail(float x, float y, System.Drawing.Font toothFont, string[] tops, int pid, GetMBModel Gmb, PrintOrderModel POrder)
        {
            // Draws one tooth chart around (x, y): quadrant 1 upper left, 2 upper right, 3 lower
            // right and 4 lower left, each a row of position digits. pid chooses whose failures
            // are slashed out: a product index, or -2 for the combined chart.
            Graphics g = Gmb.gpi;
            // The quadrant lists are shared fields, so they are emptied before this chart's
            // failures are loaded; otherwise the previous chart's failures would carry over.
            firstlost.Clear();
            secondlost.Clear();
            thirdlost.Clear();
            fourthlost.Clear();
            // pid -2 takes failures from all products through lostSum; any other value must be a
            // valid product index.
            if (pid != -2)
            {
                lostTpostion(lost(pid, POrder));
            }
            if (pid == -2)
            {
                lostTpostion(lostSum(POrder));
            }

            ///多牙合计处理

            Pen pen = new Pen(Brushes.Black, 0.15F);  //绘制一条横线和一条竖线,牙齿的数量比较
            string jj = "";///左上牙冠
            string kk = "";///右上牙冠
            string mm = "";///左右下牙冠
            string nn = "";///右下牙冠

            List<int> array1 = new List<int>();
            List<int> array2 = new List<int>();
            List<int> array3 = new List<int>();
            List<int> array4 = new List<int>();

            string shangye = "";
            string xiaye = "";
            // Each code's tens digit picks the quadrant and its units digit the position, so "13"
            // adds 3 to quadrant 1. Codes in the 50s or 60s only set the 上颌 or 下颌 label, and other
            // tens digits are ignored. Empty entries are skipped; a non-numeric entry throws.
            for (int i = 0; i < tops.Length; i++)
            {
                if (tops[i] != "")
                {
                    int num = System.Convert.ToInt32(tops[i]);
                    switch (num / 10)
                    {
                        case 1:
                            // Quadrants 1 and 4 are sorted descending below, 2 and 3 ascending.
                            array1.Add(num % 10);
                            break;
                        case 2:
                            array2.Add(num % 10);
                            break;
                        case 3:
                            array3.Add(num % 10);
                            break;
                        case 4:
                            array4.Add(num % 10);
                            break;
                        case 5:
                            shangye = "上颌";
                            break;
                        case 6:
                            xiaye = "下颌";
                            break;
                        default:
                            break;

                    }
                }
            }
            array1.Sort();
            array2.Sort();
            array3.Sort();
            array4.Sort();
            // string.Concat on the sorted ints gives one string of digits: [1,4,6] becomes "146".
            kk = string.Concat(array2);
            mm = string.Concat(array3);
            ///获取排序好的牙齿排序
            jj = toothposition(array1);
            nn = toothposition(array4);
            ///美化画笔
            bool cross = false;
            // The font height w is the layout unit; each digit is taken to be about 0.48 to 0.5 w
            // wide when placing rows and bridge lines.
            float w = toothFont.GetHeight(g);
            if (Gmb.Cross == 1)
                cross = true;


            // With the cross flag set, a vertical line through x and a horizontal line through y
            // separate the quadrants; the horizontal one runs from 4w left of x to 5w right of it.
            if (cross)
            {
                g.DrawLine(pen, x, y - w - 0.5f, x, y + w - 0.5f);
                g.DrawLine(pen, x - w * 4, y, x + w * 5f, y);
            }
            string sta = "/";
            Pen xline = new Pen(Brushes.Black, 0.4F);

            if (jj != "" && jj != null)
            {
                // Quadrant 1 is right-aligned by estimate: it starts jj.Length × 0.48w + 2.3 left
                // of x, so three digits with w = 5 start 9.5 left of x.
                g.DrawString(jj, toothFont, Brushes.Black, x - jj.Length * w * 0.48f - 1.5f - 0.8f, y - w - 0.3f);
                // Each Bridge entry holds two running numbers that split turns into tooth codes;
                // when both ends are found in the row, a line is drawn above the digits between
                // them.
                string[] bridge = POrder.Bridge;
                if (bridge != null)
                {

                    for (int i = 0; i < bridge.Length; i++)
                    {
                        if (bridge[i] != "")
                        {

                            int[] tops1 = split(bridge[i]);
                            int left1 = tops1[0];
                            int right1 = tops1[1];

                            // Both ends lie in quadrant 1 when right1 is at most 18; each end is
                            // located by its units digit in jj.
                            if (right1 <= 18 && right1 > 0)
                            {

                                int detaa = jj.IndexOf(Convert.ToString(left1 % 10));
                                int detab = jj.IndexOf(Convert.ToString(right1 % 10));
                                if (detaa != -1 && detab != -1)
                                {
                                    g.DrawLine(xline, x - jj.Length * w * 0.48f + 0.5f * w * detaa + 0.3f - 1.5f - 0.8f, y - w - 0.5f, x - jj.Length * 0.48f * w + detab * 0.5f * w + 0.3f * w - 1.5f, y - w - 0.5f);
                                }
                            }
                            // A bridge from quadrant 1 into quadrant 2 crosses the midline, so its
                            // line runs from a digit in jj to one in kk.
                            if (left1 / 10 == 1 && right1 / 10 == 2)
                            {

                                int detaj = jj.IndexOf(Convert.ToString(left1 % 10));
                                int detak = kk.IndexOf(Convert.ToString(right1 % 10));
                                if (detaj >= 0 && detak >= 0)
                                {

                                    g.DrawLine(xline, x - jj.Length * w * 0.48f + 0.5f * w * detaj + 0.3f - 1.5f - 0.8f, y - w - 0.5f, x + 1f + 0.48f * w * detak + 0.3f * w - 1.5f, y - w - 0.5f);
                                }
                            }


                        }
                    }
                }
                // The quadrant lists are never set to null, so this always runs: each failed digit
                // in jj becomes '/' and the row is drawn again at the same place over the first
                // drawing. With jj "321" and failure "2" the overprint is "3/1".
                if (firstlost != null)
                {
                    for (int i = 0; i < firstlost.Count; i++)
                    {
                        jj = jj.Replace(firstlost[i], sta);
                    }
                    g.DrawString(jj, toothFont, Brushes.Black, x - jj.Length * w * 0.48f - 1.5f - 0.8f, y - w - 0.3f);
                }
            }
            // Quadrant 2 starts just right of x; the upper-jaw label, when set, follows its digits
            // and also makes the row draw when kk is empty.
            if (kk != "" && kk != null || shangye != "")
            {
                g.DrawString(kk + shangye, toothFont, Brushes.Black, x + 0.2f + 1.5f, y - w - 0.3f);
                string[] bridge = POrder.Bridge;
                if (bridge != null)
                {

                    for (int i = 0; i < bridge.Length; i++)
                    {
                        if (bridge[i] != "")
                        {

                            int[] tops1 = split(bridge[i]);
                            int left1 = tops1[0];
                            int right1 = tops1[1];

                            // Bridges with left1 above 18 and right1 up to 28 are treated as lying
                            // within quadrant 2.
                            if (left1 > 18 && right1 <= 28)
                            {

                                int detaa = kk.IndexOf(Convert.ToString(left1 % 10));
                                int detab = kk.IndexOf(Convert.ToString(right1 % 10));
                                if (detaa >= 0 && detab >= 0)
                                {

                                    g.DrawLine(xline, x + 0.2f + 0.5f * w * detaa + 1.5f, y - w - 0.5f, x + 0.2f + 0.5f * w * detab + 0.3f * w + 0.3f - 0.8f + 1.5f, y - w - 0.5f);
                                }
                            }
                        }
                    }
                }
                if (secondlost != null)
                {
                    for (int i = 0; i < secondlost.Count; i++)
                    {
                        kk = kk.Replace(secondlost[i], sta);
                    }
                    // The overprint uses kk alone, without the jaw label drawn before it.
                    g.DrawString(kk, toothFont, Brushes.Black, x + 0.2f + 1.5f, y - w - 0.3f);
                }
            }

            // Quadrant 3 and the lower-jaw label are drawn just below y, to the right of x.
            if (mm != "" && mm != null || xiaye != "")
            {
                g.DrawString(mm + xiaye, toothFont, Brushes.Black, x + 0.2f + 1.5f, y + 0.5f);
                string[] bridge = POrder.Bridge;
                if (bridge != null)
                {
                    for (int i = 0; i < bridge.Length; i++)
                    {
                        if (bridge[i] != "")
                        {

                            int[] tops1 = split(bridge[i]);
                            int left1 = tops1[0];
                            int right1 = tops1[1];

                            //31 32  33 34  35 36 37 38
                            if (left1 > 28 && right1 <= 38)
                            {

                                int detaa = mm.IndexOf(Convert.ToString(left1 % 10));
                                int detab = mm.IndexOf(Convert.ToString(right1 % 10));
                                if (detaa >= 0 && detab >= 0)
                                {

                                    g.DrawLine(xline, x + 0.2f + 0.5f * w * detab + 0.3f + 1.5f, y + 0.5f + 0.1f, x + 0.2f + 0.5f * w * detaa + 0.3f * w + 1.5f, y + 0.5f + 0.1f);
                                }
                            }

                            // A bridge from quadrant 3 into quadrant 4 crosses the midline below,
                            // so its line runs from a digit in mm to one in nn.
                            if (left1 > 28 && left1 <= 38 && right1 > 38)
                            {

                                int detaa = mm.IndexOf(Convert.ToString(left1 % 10));
                                int detab = nn.IndexOf(Convert.ToString(right1 % 10));
                                if (detaa >= 0 && detab >= 0)
                                {

                                    g.DrawLine(xline, x + 0.2f + 0.5f * w * detaa + 0.3f * w + 1.5f, y + 0.5f + 0.1f + 0.3f, x - nn.Length * w * 0.5f + 0.5f * w * detab + 0.3f * w - 0.8f + 1.5f, y + 0.5f + 0.1f);
                                }
                            }
                        }
                    }
                }
                if (thirdlost != null)
                {
                    for (int i = 0; i < thirdlost.Count; i++)
                    {
                        mm = mm.Replace(thirdlost[i], sta);
                    }
                    g.DrawString(mm, toothFont, Brushes.Black, x + 0.2f + 1.5f, y + 0.5f);
                }
            }

            // Quadrant 4 is right-aligned below y, mirroring quadrant 1 above.
            if (nn != "" && nn != null)
            {
                g.DrawString(nn, toothFont, Brushes.Black, x - nn.Length * w * 0.48f - 1.5f - 0.8f, y + 0.5f);
                string[] bridge = POrder.Bridge;
                if (bridge != null)
                {
                    for (int i = 0; i < bridge.Length; i++)
                    {
                        if (bridge[i] != "")
                        {

                            int[] tops1 = split(bridge[i]);
                            int left1 = tops1[0];
                            int right1 = tops1[1];
                            // Bridges with left1 above 38 and right1 up to 48 are treated as lying
                            // within quadrant 4.
                            if (left1 > 38 && right1 <= 48)
                            {

                                int detaa = nn.IndexOf(Convert.ToString(left1 % 10));
                                int detab = nn.IndexOf(Convert.ToString(right1 % 10));
                                if (detaa >= 0 && detab >= 0)
                                {
                                    g.DrawLine(xline, x - nn.Length * w * 0.48f + 0.5f * w * detab + 0.3f - 1.5f - 0.8f, y + 0.5f + 0.1f, x - nn.Length * w * 0.5f + 0.5f * w * detaa + 0.3f * w - 1.5f, y + 0.5f + 0.1f);
                                }
                            }
                        }
                    }
                }
                if (fourthlost != null)
                {
                    for (int i = 0; i < fourthlost.Count; i++)
                    {
                        nn = nn.Replace(fourthlost[i], sta);
                    }
                    g.DrawString(nn, toothFont, Brushes.Black, x - nn.Length * w * 0.48f - 1.5f - 0.8f, y + 0.5f);
                }
            }
        }
        /// <summary>
        /// 牙齿排序拼接
        /// </summary>
        private string toothposition(List<int> a)
        {
            // Bubble-sorts the list in place from high to low and joins the digits: [1,3,5] gives
            // "531". The caller's list ends up reordered too.
            string str = "";
            for (int i = 0; i < a.Count - 1; i++)
            {
                for (int j = 0; j < a.Count - 1 - i; j++)
                {
                    if (a[j] < a[j + 1])
                    {
                        int temp = a[j];
                        a[j] = a[j + 1];
                        a[j + 1] = temp;
                    }
                }
            }
            for (int i = 0; i < a.Count; i++)
            {
                str = str + a[i];
            }
            return str;
        }
        /// <summary>
        /// 获取当前失败牙位
        /// </summary>
        private string[] lost(int i, PrintOrderModel POrder)
        {
            // Returns the failed teeth of product i, which may be null.
            return POrder.Product[i].Lost;
        }
        /// <summary>
        /// 将失败的牙位转换成7，7的形式
        /// </summary>
        private void lostTpostion(string[] lost)
        {
            // Sorts failed tooth codes into the quadrant lists by tens digit, storing the units
            // digit as text: "23" adds "3" to secondlost. Codes outside the 10s to 40s are
            // ignored, a null array adds nothing and a non-numeric code throws; the lists are only
            // appended to, so Mdetail empties them first.
            if (lost != null)
            {
                for (int i = 0; i < lost.Length; i++)
                {
                    int tt = Convert.ToInt32(lost[i]);
                    switch (tt / 10)
                    {
                        case 1: firstlost.Add(Convert.ToString(tt % 10)); break;
                        case 2: secondlost.Add(Convert.ToString(tt % 10)); break;
                        case 3: thirdlost.Add(Convert.ToString(tt % 10)); break;
                        case 4: fourthlost.Add(Convert.ToString(tt % 10)); break;
                        default: break;
                    }
                }
            }
        }


        #region 统一数量打印
        /// <summary>
        /// 统一数量标记的牙齿，不加区分的
        /// </summary>
        private string[] bridge(PrintOrderModel POrder)
        {
            // Returns POrder.Bridge as it is.
            return POrder.Bridge;
        }
        /// <summary>
        /// 将下排牙齿翻转
        /// </summary>
        private int britooth(string tt)
        {
            // Turns a running number from 1 to 32 into a two-digit tooth code, walking the upper
            // row left to right and the lower row right to left: 1 to 8 give 18 down to 11, 9 to
            // 16 give 21 to 28, 17 to 24 give 38 down to 31, and 25 to 32 give 41 to 48.
            int ss = 0;
            int tt1 = Convert.ToInt32(tt);
            // (n - 1) / 8 picks the block of eight and n % 8 the place in it, 0 read as 8: 16
            // gives block 1, place 8, code 28; 17 gives block 2, place 1, code 9 - 1 + 30 = 38.
            int ss1 = (tt1 - 1) / 8;
            int ss2 = tt1 % 8;
            if (ss2 == 0)
                ss2 = 8;
            // Numbers above 32 match no case and return 0.
            switch (ss1)
            {
                case 0: ss = 9 - ss2 + 10; break;
                case 1: ss = ss2 + 20; break;
                case 2: ss = 9 - ss2 + 30; break;
                case 3: ss = ss2 + 40; break;
            }
            return ss;
        }
        private int[] split(string sAe)
        {
            // Splits "a,b" at the comma and converts both ends, so "9,11" gives [21, 23]; an entry
            // without a comma throws when tops1[1] is read.
            int[] str = new int[2];
            string dd = sAe;
            string[] tops1 = dd.Split(',');
            str[0] = britooth(tops1[0]);
            str[1] = britooth(tops1[1]);
            return str;
        }

        /// <summary>
        /// 将多个产品中的牙位合并，有相同的就标记为1位2，2位4，3位6，4位8，
        /// </summary>

        private void AllToothPrint(PrintOrderModel POrder)
        {
            // Combines the tooth positions of all products into POrder.ToothPosSum, then appends
            // failed teeth from lostSum that are not yet present. Products {11,12} and {12,13}
            // give {11,12,13}: a tooth already collected is removed and re-added, keeping its
            // count and moving to the end, while a new tooth is added.
            if (POrder.Product != null)
            {
                List<Product> ps = new List<Product>(POrder.Product);

                List<string> strs = new List<string>();
                // Starts from the first product's positions, so Product must hold at least one
                // product.
                strs.AddRange(POrder.Product[0].TPosition);
                while (ps.Count != 0)
                {
                    for (int j = 0; j < ps[0].TPosition.Length; j++)
                    {
                        // The count is taken within the current product's own array, not within
                        // strs, and only counts of 1 and 2 change strs; a tooth listed twice in
                        // one product is kept twice.
                        int result = HowMany(ps[0].TPosition, ps[0].TPosition[j]);
                        if (result == 2)
                        {
                            strs.Remove(ps[0].TPosition[j]);
                            strs.Remove(ps[0].TPosition[j]);
                            strs.Add(ps[0].TPosition[j]);
                            strs.Add(ps[0].TPosition[j]);
                        }
                        if (result == 1)
                        {
                            strs.Remove(ps[0].TPosition[j]);
                            strs.Add(ps[0].TPosition[j]);
                        }
                    }
                    ps.RemoveAt(0);
                }
                // Failed teeth of all products are appended only where strs lacks them, so the
                // combined chart can slash them out.
                string[] new_lost = lostSum(POrder);
                List<string> loststrs = new List<string>(strs);
                if (lostSum(POrder) != null)
                {
                    for (int i = 0; i < lostSum(POrder).Length; i++)
                    {
                        int result = HowMany(strs, new_lost[i]);
                        if (result == 0)
                            loststrs.Add(new_lost[i]);

                    }

                }

                POrder.ToothPosSum = loststrs.ToArray();
            }
        }
        /// <summary>
        /// 判断当前数组中某个牙齿出现的次数
        /// </summary>
        private int HowMany(string[] s, string o)
        {
            // Counts exact, case-sensitive matches of o; a null array throws.
            int ss = 0;
            foreach (string str in s)
            {
                if (str == o)
                {
                    ss++;
                }
            }
            return ss;
        }
        private int HowMany(List<string> s, string o)
        {
            // The same count for a List, used when checking the collected positions.
            int ss = 0;
            foreach (string str in s)
            {
                if (str == o)
                {
                    ss++;
                }
            }
            return ss;
        }
        private void PrintToothSum(float x, float y, Font f, GetMBModel Gmb, PrintOrderModel POrder)
        {
            // The combined positions are rebuilt on every call, then drawn as one chart with pid
            // -2 so Mdetail takes failures from lostSum.
            AllToothPrint(POrder);
            if (POrder.ToothPosSum != null)
                Mdetail(x, y, f, POrder.ToothPosSum, -2, Gmb, POrder);

        }
        /// <summary>
        /// 合计的缺失牙
        /// </summary>

        private string[] lostSum(PrintOrderModel POrder)
        {
            // Merges the Lost arrays of all products: the first non-null one is copied whole, and
            // each failed tooth is then removed and re-added, so teeth already present keep their
            // count while new ones are appended. Lost {12} and {12,14} give {12,14}. Returns an
            // empty array when no product has failures, and null only when Product is null.
            bool flag = true;

            if (POrder.Product != null)
            {
                List<string> strs = new List<string>();
                List<Product> ps = new List<Product>(POrder.Product);
                while (ps.Count != 0)
                {
                    if (ps[0].Lost != null)
                    {
                        if (flag)
                        {
                            flag = false;
                            strs.AddRange(ps[0].Lost);
                        }

                        for (int j = 0; j < ps[0].Lost.Length; j++)
                        {
                            strs.Remove(ps[0].Lost[j]);
                            strs.Add(ps[0].Lost[j]);
                        }

                    }
                    ps.RemoveAt(0);
                }
                return strs.ToArray();
            }
            else
                return null;
        }
        #endregion

        #endregion

    }

}
