/*
 * Loads the print template picked in cmb_mb from the database and rebuilds its layout on panel as
 * labels and picture boxes. It then keeps those controls editable through barcode size and type
 * boxes, keyboard nudging, a ruler button drag, and context-menu items for custom and QR entries.
 * Template settings come from tb_mb and the v_mbzz and v_mbxm views into form controls. Each item
 * row becomes a control whose Tag, Name and Accessible* properties carry its stored position,
 * size, name and flags. The shared fields h, w and MR_bl are the inputs of WidthAndHeight, so they
 * are set before every call; mbid is filled by getMbid from txb_mbName, which must be set first.
 * Other handlers add or delete templates, import paper sizes from a text file and write update
 * rows to tb_xm.txt.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Drawing.Drawing2D;
using ThoughtWorks.QRCode.Codec;
using System.Data.SqlClient;
using System.IO;
using ThoughtWorks.QRCode.Codec.Data;
using BarcodeLib;
using System.Drawing.Printing;

namespace SydeDex
{
    public partial class FrmPrint : Form
    {
        /// <summary>
        /// Rebuilds the editor for the newly selected template. The removal loop counts down
        /// because each Remove shifts the later controls to lower indexes, and counting up would
        /// skip the control after every removed one. An empty combo text stops right after this
        /// clearing, before any query runs.
        /// </summary>
        private void cmb_mb_SelectedIndexChanged(object sender, EventArgs e)
        {
            //清空所有
            for (int idx = this.pl_sz.Controls.Count - 1; idx >= 0; idx--)
            {
                Control c = this.pl_sz.Controls[idx];
                // Every child of pl_sz is removed whatever its type; only the three controls with
                // these names survive.
                if (c.Name != "btnLeft" && c.Name != "msp" && c.Name != "btnRight")
                {
                    this.pl_sz.Controls.Remove(c);
                }
            }
            if (cmb_mb.Text.Trim() == "")
            {
                return;
            }
            // The previous template's items are dropped before the new ones are loaded, and cmb_bl
            // and txb_zz go back to their defaults on every selection.
            panel.Controls.Clear();
            this.cmb_bl.SelectedIndex = 0;
            this.txb_zz.Text = "无";
            // txb_mbName must hold the new name before getMbid, which reads the id from that box
            // and not from the combo.
            this.txb_mbName.Text = this.cmb_mb.SelectedItem.ToString();
            getMbid();
            string mb;
            // The isnull defaults mean no field comes back as DBNull. This covers templates
            // created with only a name.
            mb = "select Isnull(RowPicth,0) RowPicth,isnull(timelx,'') timelx,Isnull(PrintCross,0) PrintCross" +
                ",isnull(mblx,0) mblx,isnull(howmanytoothkind,0) howmanytoothkind,isnull(printdirection,0) printdirection,isnull(priceLX,'实价') priceLX";
            mb += ",isnull(sendTimeStyle,0) sendTimeStyle from tb_mb where mbid='" + mbid + "'";
            // Only the first row is read. With no row at all, every control below keeps the value
            // left by the previous template.
            SqlDataReader rd = CLsql.gettable(mb);
            if (rd.HasRows == true)
            {
                rd.Read();
                // Passing through float makes the stored number match the combo's item text: a
                // stored 2.0 becomes "2", and 1.5 stays "1.5".
                this.cmb_rowpitch.SelectedItem = Convert.ToSingle(rd["RowPicth"].ToString()).ToString();
                this.ckb_cross.Checked = false;
                // A bit column reads back as "True" and an integer column as "1", so both forms
                // are accepted.
                if (rd["printcross"].ToString() == "1" || rd["printcross"].ToString() == "True")
                {
                    this.ckb_cross.Checked = true;
                }
                this.ckbCard.Checked = false;
                if (rd["mblx"].ToString() == "1")
                {
                    ckbCard.Checked = true;
                }
                if (rd["printdirection"].ToString() == "1")
                {
                    ckbPrintDirection.Checked = true;
                }
                else
                {
                    ckbPrintDirection.Checked = false;
                }
                // isnull already turns null into 实价, so this branch is skipped only for a stored
                // empty string.
                if (rd["priceLX"].ToString() != "")
                {
                    cmb_price.SelectedItem = rd["priceLX"].ToString();
                }
                numericUpDown1.Value = Convert.ToInt16(rd["howmanytoothkind"]);
                if (rd["sendTimeStyle"].ToString() == "1")
                {
                    chkSendTime.Checked = true;
                }
                else
                {
                    chkSendTime.Checked = false;
                }
            }
            clos(rd);
            // The paper row gates the rest of the load: items, QR settings and product settings
            // are read only when v_mbzz has a row for this mbid.
            string zz = "select zzname from v_mbzz where mbid='" + mbid + "'";
            SqlDataReader zzrd = CLsql.gettable(zz);
            if (zzrd.HasRows == true)
            {
                zzrd.Read();
                string zss = Convert.ToString(zzrd["zzname"]);
                // Closed here, while con_close still closes this reader's connection; the queries
                // below open others.
                clos(zzrd);
                // Resetting to -1 first means a paper name that is missing from the list leaves
                // the combo empty, instead of keeping the previous template's paper.
                this.cmd_zz.SelectedIndex = -1;
                this.cmd_zz.SelectedItem = zss;
                DataSet ds = new DataSet();
                // The column order fixes the indexes addControlXM uses: 0 xmid, 1 ztid, 2 size, 3
                // underline, 4 x, 5 y, 6 bold, 7 xmname, 8 XMSIZEH, 9 XMSIZEW, 10 othername, 11
                // isnewline, 12 timeLX. count 13 must equal this column count.
                string xm = "select xmid,ztid,size,underline,x,y,bold,xmname,XMSIZEH,XMSIZEW,othername,";
                xm += " isnull(isnewline,0) isnewline,Isnull(timeLX,'') timeLX ";
                xm += " from v_mbxm where mbid='" + mbid + "' order by xmid";
                ds = CLsql.getDataSet(xm, "v_mbxm");
                int num = ds.Tables[0].Rows.Count;
                int count = 13;
                if (num != 0)
                {
                    // Each cell goes through Convert.ToString, so a DBNull cell becomes "" and bit
                    // cells become "True" or "False"; addControlXM compares against these strings.
                    string[][] uu = new string[num][];
                    for (int i = 0; i < num; i++)
                    {
                        uu[i] = new string[count];
                        for (int j = 0; j < count; j++)
                        {
                            uu[i][j] = Convert.ToString(ds.Tables[0].Rows[i][j]);
                        }
                    }
                    this.addControlXM(panel, num, uu);
                    // ERsize and version are written by addControlXM from the QR item's row, so
                    // these two lines must follow it. Without a QR item both keep their earlier
                    // values.
                    this.cboSize.SelectedItem = this.ERsize.ToString();
                    this.cboVersion.SelectedItem = this.version.ToString();
                    // productset packs a choice and a count. A value starting with 2 selects index
                    // 2 and its remaining digits fill NumProNum, so "25" gives index 2 and 5. Any
                    // other value is used directly as the index, so "1" selects index 1.
                    xm = "select isnull(ProductSet,0) productset ,isnull(LastYearKind,10) lastyearkind  from tb_mb where mbid=" + mbid;
                    zzrd = CLsql.gettable(xm);
                    if (zzrd.HasRows)
                    {
                        zzrd.Read();
                        if (Convert.ToString(zzrd["productset"]).IndexOf("2") == 0)
                        {
                            this.cmbProductSet.SelectedIndex = 2;
                            NumProNum.Value = Convert.ToInt32(Convert.ToString(zzrd["productset"]).Substring(1, Convert.ToString(zzrd["productset"]).Length - 1));
                        }
                        else
                        {
                            this.cmbProductSet.SelectedIndex = Convert.ToInt16(zzrd["productset"]);
                        }
                        // lastyearkind holds two flags. A first character of 1 checks rdbNYR,
                        // otherwise rdbN; the remaining text equal to "1" checks rdbMaxYear,
                        // otherwise rdbMinYear. The default 10 gives rdbNYR with rdbMinYear, and
                        // 11 gives rdbNYR with rdbMaxYear.
                        if (Convert.ToString(zzrd["lastyearkind"]).IndexOf("1") == 0)
                        {
                            rdbNYR.Checked = true;
                        }
                        else
                        {
                            rdbN.Checked = true;
                        }
                        if (Convert.ToString(zzrd["lastyearkind"]).Substring(1) == "1")
                        {
                            rdbMaxYear.Checked = true;
                        }
                        else
                        {
                            rdbMinYear.Checked = true;
                        }

                    }

                }
            }
            // Closes whichever reader zzrd holds at this point: the unread paper reader when
            // v_mbzz had no row, or the product-settings reader when that query ran.
            clos(zzrd);
        }

        #region 动态控件通用方法
        /// <summary>
        /// 组织select sql代码
        /// </summary>
        /// <param name="tb_name">表名</param>
        /// <param name="where">where 条件 不含where</param>
        /// <returns>返回sql 代码</returns>
        private string select(string tb_name, string where)
        {

            // Builds the statement by plain concatenation, with where inserted as given. For
            // example, select("tb_mb", "mbid=3") yields "select * from tb_mb where mbid=3".
            // Quoting of values is left to the caller.
            return "select * from " + tb_name + " where " + where;

        }
        /// <summary>
        /// Same pattern as select: rowname is the whole set list, for example "a=1,b=2", placed
        /// after "set".
        /// </summary>
        private string updata(string tb_name, string rowname, string where)
        {
            return "update " + tb_name + " set " + rowname + " where " + where;
        }
        /// <summary>
        /// values must carry both the column list and the values clause, for example "(mbname)
        /// values ('x')", because only the table name is put in front.
        /// </summary>
        private string insert(string tb_name, string values)
        {
            return "insert into " + tb_name + " " + values + " ";
        }

        #region 动态添加限定格式 xm
        /// <summary>
        /// 
        /// </summary>
        /// <param name="panel"></param>
        /// <param name="num">项目个数</param>
        /// <param name="style">样式</param>
        private void addControlXM(Control panel, int num, string[][] style)
        {
            // Turns each row of style into a control on panel, with columns in v_mbxm order.
            // Column 7 picks the kind: "pic" gives a PictureBox, "line" and "条形码keywords" give a
            // fixed-size label, and anything else gives an item label. lb gets a label for every
            // row, while pb gets a box only at picture rows.
            Label[] lb = new Label[num];
            PictureBox[] pb = new PictureBox[num];
            for (int i = 0; i < num; i++)
            {
                lb[i] = new Label();
                // Column 3 is underline and column 6 is bold, held as "True"/"False" strings. Both
                // true gives Underline|Bold; neither true keeps the label's default font style.
                FontStyle fontstyle = FontStyle.Regular;/*字体文件 3 6 0 bold underline*/
                if (style[i][3] == "True" && style[i][6] != "True")
                {
                    fontstyle = FontStyle.Underline;
                }
                else if (style[i][6] == "True" && style[i][3] != "True")
                {
                    fontstyle = FontStyle.Bold;
                }
                else if (style[i][3] == "True" && style[i][6] == "True")
                {
                    fontstyle = FontStyle.Underline | FontStyle.Bold;
                }
                else
                {
                    fontstyle = lb[i].Font.Style;
                }
                // h takes x (column 4) and w takes y (column 5) before WidthAndHeight(1), and its
                // two results become the control's Left and Top.
                MR_bl = 1;
                h = Convert.ToSingle(style[i][4]);
                w = Convert.ToSingle(style[i][5]);
                double[] xy = WidthAndHeight(1);
                lb[i].Location = new System.Drawing.Point(Convert.ToInt32(xy[0]), Convert.ToInt32(xy[1]));
                lb[i].AccessibleName = style[i][10];
                // The stored size ("H*W" mm), kept unless SizeChanged rewrites it: an autosize
                // label already at its size gets no SizeChanged, and the save reads this.
                lb[i].AccessibleDescription = style[i][8] + "*" + style[i][9];
                // Packs three parts into one string: the isnewline value, then a date-flag
                // character, then the time format. A plain item with isnewline 0 and an empty
                // timeLX gives "00". addZDYxm and the QR menu use the same layout, with
                // "00YYYY-MM-DD".
                lb[i].AccessibleDefaultActionDescription = style[i][11] + "0" + style[i][12];
                // Any name containing 日期 or 时间 gets flag 1, and YYYY-MM-DD when no format is
                // stored. For example, isnewline 1 gives "11YYYY-MM-DD".
                if (style[i][7].IndexOf("日期") > -1 || style[i][7].IndexOf("时间") > -1)
                {
                    if (style[i][12] == "")
                    {
                        lb[i].AccessibleDefaultActionDescription = style[i][11] + "1YYYY-MM-DD";
                    }
                    else
                    {
                        lb[i].AccessibleDefaultActionDescription = style[i][11] + "1" + style[i][12];
                    }
                }
                // For picture rows, the PictureBox is what goes onto the panel; lb[i] is never
                // added.
                if (style[i][7] == "pic")
                {
                    pb[i] = new PictureBox();

                    // The size comes first, from columns 8 and 9, then the location from 4 and 5.
                    // Both steps reuse h and w, so each WidthAndHeight call reads the values set
                    // just before it.
                    h = Convert.ToSingle(style[i][8]);
                    w = Convert.ToSingle(style[i][9]);
                    MR_bl = 1;
                    double[] n = WidthAndHeight(1);
                    pb[i].BackColor = System.Drawing.Color.Transparent;
                    pb[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                    pb[i].Size = new System.Drawing.Size(Convert.ToInt32(Convert.ToSingle(n[0])), Convert.ToInt32(Convert.ToSingle(n[1])));

                    h = Convert.ToSingle(style[i][4]);
                    w = Convert.ToSingle(style[i][5]);
                    double[] o = WidthAndHeight(1);
                    pb[i].Location = new System.Drawing.Point(Convert.ToInt32(o[0]), Convert.ToInt32(o[1]));
                    // Tag keeps the stored x*y strings, not the converted pixel position.
                    pb[i].Tag = (style[i][4] + "*" + style[i][5]);
                    pb[i].AccessibleName = "";
                    pb[i].MouseClick += new System.Windows.Forms.MouseEventHandler(this.pbE_MouseClick);
                    pb[i].MouseDown += new System.Windows.Forms.MouseEventHandler(this.pbE_MouseDown);
                    pb[i].MouseMove += new System.Windows.Forms.MouseEventHandler(this.pbE_MouseMove);
                    pb[i].SizeChanged += new System.EventHandler(this.pbE_SizeChange);
                    // Unlike the labels, the box records its size as column 9 * column 8.
                    pb[i].AccessibleDescription = (style[i][9] + "*" + style[i][8]);
                    pb[i].Name = (style[i][0]);
                    pb[i].ContextMenuStrip = this.CMS_DEL;
                    pb[i].AccessibleName = ("矩形");
                }
                else if (style[i][7] == "line" || style[i][7] == "条形码keywords")
                {
                    // A line row becomes a borderless black label, sized from columns 8 and 9
                    // through WidthAndHeight.
                    if (style[i][7] == "line")
                    {
                        lb[i].Text = ("line");
                        lb[i].BackColor = Color.Black;
                        lb[i].BorderStyle = BorderStyle.None;

                        h = Convert.ToSingle(style[i][8]);
                        w = Convert.ToSingle(style[i][9]);
                        MR_bl = 1;
                        double[] kk = WidthAndHeight(1);
                        lb[i].Size = new Size(Convert.ToInt32(Convert.ToSingle(kk[0])), Convert.ToInt32(Convert.ToSingle(kk[1])));
                        lb[i].AccessibleName = ("线条");
                    }
                    else
                    {
                        #region 条形码
                        // BarcodeText marks a label as a barcode; the width, height and code
                        // handlers find barcodes by comparing Text to it.
                        lb[i].Text = BarcodeText;
                        Font fo = new Font(style[i][1], 12F, FontStyle.Bold);
                        lb[i].Font = fo;
                        lb[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                        // Barcodes are sized through InterFaceHUnit and InterFaceWUnit rather than
                        // WidthAndHeight. Height comes from column 9 and width from column 8. Each
                        // string goes through float and then Int32, so "12.6" becomes 13.
                        h = Convert.ToSingle(InterFaceHUnit(Convert.ToInt32(Convert.ToSingle(style[i][9]))));
                        w = Convert.ToSingle(InterFaceWUnit(Convert.ToInt32(Convert.ToSingle(style[i][8]))));
                        lb[i].Size = new System.Drawing.Size(Convert.ToInt32(w), Convert.ToInt32(h));

                        // Setting these boxes fires txb_crossH/W_TextChanged, and cboCode
                        // fires cboCode_SelectedIndexChanged. Those handlers act on every barcode
                        // already on the panel, so earlier barcodes take this row's size and type.
                        // This label is added only afterwards, so they do not touch it.
                        txb_crossH.Text = style[i][9];
                        txb_crossW.Text = style[i][8];
                        // In barcode rows, column 1 holds the barcode type. It is used as the font
                        // family, as AccessibleName and as the cboCode selection.
                        lb[i].AccessibleName = style[i][1];
                        this.cboCode.SelectedItem = (style[i][1]);
                        #endregion
                    }
                    // Line and barcode labels use the peL_ handlers for move, down and resize;
                    // only the click handler is shared with item labels.
                    lb[i].AutoSize = false;
                    lb[i].MouseClick += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseClick);
                    lb[i].MouseMove += new System.Windows.Forms.MouseEventHandler(this.peL_MouseMove);
                    lb[i].SizeChanged += new System.EventHandler(this.peL_SizeChanged);
                    lb[i].MouseDown += new System.Windows.Forms.MouseEventHandler(this.peL_MouseDown);

                    // Line and barcode labels keep no size in AccessibleDescription. Their Name
                    // holds the size as column 9 * column 8, in place of the xmid.
                    lb[i].AccessibleDescription = "";
                    lb[i].Name = style[i][9] + "*" + style[i][8];//span*width
                    lb[i].Tag = (style[i][4] + "*" + style[i][5]);
                    lb[i].ContextMenuStrip = this.CMS_DEL;
                    lb[i].BringToFront();
                    panel.Controls.Add(lb[i]);
                }
                else
                {
                    // Item labels: the switch sets text, look and sizing from column 7, and the
                    // font and handlers below are then applied to every label of this branch.
                    switch (style[i][7])
                    {
                        case "自定义":
                            lb[i].Text = (style[i][10]);
                            lb[i].BackColor = System.Drawing.Color.Yellow;
                            lb[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                            // Custom labels are named by the running counter ZDYlab rather than by
                            // xmid. The counter advances, so the next custom label, whether loaded
                            // or added from the menu, gets a different name.
                            lb[i].Name = (this.ZDYlab.ToString());
                            lb[i].ContextMenuStrip = this.CMS_DEL;
                            lb[i].AutoSize = true;
                            lb[i].AccessibleName = "自定义";
                            this.ZDYlab += 1;
                            break;
                        case "二维码keywords":
                            lb[i].Text = ("二维码");
                            lb[i].ForeColor = Color.Red;
                            lb[i].AccessibleName = "二维码";
                            lb[i].AutoSize = true;
                            // In the QR row, columns 8 and 9 hold the version and the size, so
                            // "3.0" becomes 3. With more than one QR row, the last one wins.
                            version = Convert.ToInt16( Convert.ToDouble(style[i][8]));
                            ERsize = Convert.ToInt16(Convert.ToDouble(style[i][9]));
                            break;
                        default:
                            lb[i].Text = (style[i][7]);
                            lb[i].AccessibleName = "元素";
                            // These free-text names get a fixed, bordered box sized from columns 8
                            // and 9, with that size kept as H*W. Every other name autosizes to its
                            // text.
                            if (style[i][7] == "备注" ||
                                style[i][7] == "随单附件" ||
                                style[i][7] == "外返备注" ||
                                style[i][7] == "内返原因" ||
                                style[i][7] == "医生习惯" ||
                                style[i][7] == "医院备注" ||
                                style[i][7] == "上次制作人" ||
                                style[i][7] == "设计要求" ||
                                style[i][7] == "发货地址" ||
                                style[i][7] == "设计图1" ||
                                style[i][7] == "设计图2" 

                                )
                            {
                                h = Convert.ToSingle(style[i][8]);
                                w = Convert.ToSingle(style[i][9]);
                                MR_bl = 1;
                                double[] kk = WidthAndHeight(1);
                                lb[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                                lb[i].AutoSize = false;
                                lb[i].Size = new System.Drawing.Size(Convert.ToInt32(Convert.ToSingle(kk[0])), Convert.ToInt32(Convert.ToSingle(kk[1])));
                                lb[i].AccessibleDescription = (style[i][8] + "*" + style[i][9]);
                            }
                            else
                            {
                                lb[i].AutoSize = true;
                            }
                            break;
                    }
                   // Custom labels keep their counter name; every other item label is named by its
                   // xmid.
                   if (style[i][7]!="自定义") lb[i].Name = (style[i][0]);

                    #region  与 item元素相同特性 宋体  字体  下划线  位置
                    // Column 1 is the font family and column 2 the point size, read as an integer.
                    // The handlers are wired only after text, size and font are set, so those
                    // first changes never reach lab_Y_SizeChanged.
                    lb[i].Font = new Font(style[i][1], Convert.ToInt32(style[i][2]), fontstyle);
                    lb[i].MouseClick += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseClick);
                    lb[i].MouseMove += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseMove);
                    lb[i].SizeChanged += new System.EventHandler(this.lab_Y_SizeChanged);
                    lb[i].MouseDown += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseDown);
                    lb[i].Tag = (style[i][4] + "*" + style[i][5]);
                    lb[i].BringToFront();
                    panel.Controls.Add(lb[i]);

                    #endregion
                }

            }
            // The boxes are added in one call after the loop, so all picture boxes follow the
            // labels in panel.Controls.
            panel.Controls.AddRange(pb);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="panel">待加载的面板</param>
        /// <param name="num">数量</param>
        /// <param name="style">样式（默认参数）</param>
        private void addPic(Control panel, int num, string[][] style)
        {
            for (int i = 0; i < num; i++)
            {
            }

        }
        #endregion
        #endregion 动态控件通用方法

        #region 自定义项目
        /// <summary>
        /// 自定义控件项目编写
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cmb_mb_KeyPress(object sender, KeyPressEventArgs e)
        {
        }
        /// <summary>
        /// Sets mbid from the name in txb_mbName, with quotes doubled for the SQL literal. mbid is
        /// reset to 0 first, so a name with no row leaves 0. When several rows share the name, the
        /// first row read wins.
        /// </summary>
        private void getMbid()
        {
            mbid = 0;
            SqlDataReader rd = CLsql.gettable("select mbid from tb_mb where mbname='" + txb_mbName.Text.Replace("'", "''") + "'");
            if (rd.HasRows == true)
            {
                rd.Read();
                mbid = Convert.ToInt32(rd[0].ToString());
            }

            clos(rd);
        }
        private void cmb_mb_SelectionChangeCommitted(object sender, EventArgs e)
        {
        }
        private void txb_othername_Leave(object sender, EventArgs e)
        {
        }

        #endregion

        #region pl_sz 右键添加属性
        /// <summary>
        /// 右键添加自定义项目
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void 自定义项目ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            #region
            // addZDYxm names the new label from ZDYlab, and the counter is advanced only
            // afterwards, so the next custom label gets a different name.
            this.addZDYxm();
            // This prompt is erased again by txb_othername_MouseDown when the box is clicked.
            this.txb_othername.Text = "在此输入自定义项目名称";
            this.txb_othername.Font = new Font("宋体", 9F, FontStyle.Italic);
            ZDYlab += 1;
            #endregion
        }
        /// <summary>
        /// 抽象自定义项目
        /// </summary>
        private void addZDYxm()
        {
            #region
            // The new custom label starts at the panel origin, matching Tag 0*0, with a 20*20 size
            // record and the packed flags "00YYYY-MM-DD". Unlike custom labels loaded by
            // addControlXM, it gets no SizeChanged handler.
            Label zLab = new Label();
            zLab.Name = this.ZDYlab.ToString();
            zLab.Tag = ("0*0");
            zLab.AccessibleName = ("自定义");
            zLab.AccessibleDescription = ("20*20");
            zLab.AccessibleDefaultActionDescription = ("00YYYY-MM-DD");
            zLab.Text = ("请在文本框中输入");
            zLab.Font = new Font("宋体", 9F, FontStyle.Regular);
            zLab.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseClick);
            zLab.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseDown);
            zLab.MouseMove += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseMove);
            zLab.ContextMenuStrip = this.CMS_DEL;
            zLab.BackColor = System.Drawing.Color.Yellow;
            zLab.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            zLab.AutoSize = true;
            panel.Controls.Add(zLab);
            #endregion
        }
        #endregion

        private void txb_othername_MouseDown(object sender, MouseEventArgs e)
        {
            #region
            // The trimmed text is compared with the prompt, so only the prompt is erased and a
            // name already typed is kept.
            if (this.txb_othername.Text.Trim() == "在此输入自定义项目名称")
            {
                this.txb_othername.Text = "";
            }
            #endregion
        }
        /// <summary>
        /// 右键添加条形码
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void 条形码ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            panel.Controls.Add(Addpanel("", 4, ""));
        }
        private void txb_crossW_TextChanged(object sender, EventArgs e)
        {
            #region 更改条形码宽度
            // Every barcode takes the same width. The empty check keeps Convert from running on a
            // box that is being cleared. "30" gives InterFaceWUnit(30), and "12.6" is first
            // rounded to 13.
            foreach (Control c in panel.Controls)
            {
                if (c.Text == BarcodeText && txb_crossW.Text != "" && txb_crossW.Text != null)
                {
                    c.Width = Convert.ToInt32(InterFaceWUnit(Convert.ToInt32(Convert.ToSingle(this.txb_crossW.Text))));
                }
            }
            #endregion
        }
        private void txb_crossH_TextChanged(object sender, EventArgs e)
        {
            #region  根据数字更改条形码高度
            // Works like the width handler, applied to Height through InterFaceHUnit.
            foreach (Control c in panel.Controls)
            {
                if (c.Text == BarcodeText && txb_crossH.Text != "" && txb_crossH.Text != null)
                {
                    c.Height = Convert.ToInt32(InterFaceHUnit(Convert.ToInt32(Convert.ToSingle(this.txb_crossH.Text))));
                }
            }
            #endregion
        }
        private void cboCode_SelectedIndexChanged(object sender, EventArgs e)
        {
            #region 改变条形码值
            // Each barcode label takes the selected type as its AccessibleName, the same property
            // addControlXM fills from column 1.
            foreach (Control c in panel.Controls)
            {
                if (c.Text == BarcodeText)
                {
                    c.AccessibleName = (this.cboCode.SelectedItem.ToString());
                }
            }
            #endregion
        }

        #region 数字控制
        /// <summary>
        /// Filters a key press for a box whose current text is s. With n 0 only digits are
        /// accepted; with n 1 a single decimal point is accepted too, but not as the first
        /// character. Enter ('\r') and backspace (8) pass in both modes, and any other n filters
        /// nothing.
        /// </summary>
        public void Estimate_Key(KeyPressEventArgs e, string s, int n)
        {//n 控制的类型 0  数字 1 小数
            if (n == 0)
            {
                if (e.KeyChar > '9' || e.KeyChar < '0')//数字
                {
                    if (e.KeyChar != '\r' && e.KeyChar != 8)
                    {
                        e.Handled = true;
                    }
                }
            }
            if (n == 1)
            {
                if (e.KeyChar > '9' || e.KeyChar < '0')//数字
                {
                    if (e.KeyChar != '.')
                    {
                        if (e.KeyChar != '\r' && e.KeyChar != 8)
                        {
                            e.Handled = true;
                            return;
                        }
                    }
                }
                // A dot is rejected when s is empty or already contains one: s "" rejects it,
                // "1.5" rejects a second dot, and "12" accepts it.
                if (e.KeyChar == '.')
                {
                    if (s == "")
                    {
                        e.Handled = true;
                        return;
                    }
                    if (s.Length > 0)
                    {
                        if (s.IndexOf(".") > -1)
                        {
                            e.Handled = true;
                        }
                    }

                }
            }
        }
        #endregion
        /// <summary>
        /// Both barcode size boxes accept whole numbers only; a decimal point is rejected.
        /// </summary>
        private void txb_crossW_KeyPress(object sender, KeyPressEventArgs e)
        {
            #region  按键控制
            Estimate_Key(e, this.txb_crossW.Text.Trim(), 0);
            #endregion
        }
        private void txb_crossH_KeyPress(object sender, KeyPressEventArgs e)
        {
            Estimate_Key(e, this.txb_crossH.Text.Trim(), 0);
        }
        private void label19_Click(object sender, EventArgs e)
        {
        }
        private void cmb_mb_Leave(object sender, EventArgs e)
        {
            // Hides the message shown by txb_mbName_KeyDown as soon as the combo loses focus.
            this.lab_secssed.Visible = false;
        }
        private void cmb_mb_KeyDown(object sender, KeyEventArgs e)
        {
        }
        private void txb_mbName_KeyDown(object sender, KeyEventArgs e)
        {
            #region  增加模板
            // Enter with a non-empty name does one of two things. When IsmbNameRight returns
            // false, the name is reported as taken and copied into cmb_mb. Otherwise a tb_mb row
            // holding only the name is inserted, with quotes doubled, the name is added to the
            // combo and the panel is cleared for the new layout.
            if (e.KeyCode == Keys.Return && txb_mbName.Text.Trim() != "")
            {
                if (!this.IsmbNameRight())
                {
                    this.lab_secssed.Text = "已有相同模板名";
                    this.cmb_mb.Text = txb_mbName.Text.Trim();
                    this.lab_secssed.Visible = true;
                }
                else
                {
                    string line = "insert into tb_mb (mbname) values ('" + txb_mbName.Text.Trim().Replace("'", "''") + "')";
                    CLsql.getsqlcom(line);
                    cmb_mb.Text = txb_mbName.Text.Trim();
                    cmb_mb.Items.Add(txb_mbName.Text.Trim());
                    this.lab_secssed.Text = "模板名有效";
                    panel.Controls.Clear();
                    this.lab_secssed.Visible = true;
                }
            }
            #endregion
        }
        private void txb_mbName_TextChanged(object sender, EventArgs e)
        {
        }
        private void companyitem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
        }

        private void 清空ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Only the on-screen items are cleared, after confirmation; nothing in the database is
            // changed here.
            if (panel.Controls.Count != 0)
            {
                DialogResult dr = MessageBox.Show("您确定要清空所有项目？", "是否清空？", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
                if (dr == DialogResult.OK)
                {
                    panel.Controls.Clear();
                }
            }
        }
        private void toolStripMenuItem4_Click(object sender, EventArgs e)
        {

        }
        private void lab_dr_Click(object sender, EventArgs e)
        {
            #region 从自定义文档中导入
            #region
            // Runs only while lab_dr shows 导入纸张. 纸张.txt is read from the working directory, and
            // each non-empty line must have the form name>A*B.
            if (lab_dr.Text == "导入纸张")
            {
                StreamReader reader = new StreamReader("纸张.txt");
                string str = reader.ReadToEnd();
                if (str != "")
                {
                    try
                    {
                        string data = str;
                        string[] content = data.Split(Convert.ToChar('\n'));
                        for (int i = 0; i < content.Length; i++)
                        {
                            if (content[i] != "")
                            {
                                // Each line is split on '>' and its second part on '*'. The whole
                                // trimmed line becomes zzname, B goes to ZSIZEW and A to ZSIZEH,
                                // so "X>297*210" stores ZSIZEW 210 and ZSIZEH 297. A trailing '\r'
                                // from CRLF files is accepted by Convert.ToInt32 as trailing white
                                // space.
                                string[] each = content[i].Split(Convert.ToChar('>'));
                                string[] mm = each[1].Split(Convert.ToChar('*'));
                                string line = "insert into tb_paper (zzname,ZSIZEW,ZSIZEH) values ('" + content[i].Trim().Replace("'", "''") + "','" + (Convert.ToInt32(mm[1])) + "','" + (Convert.ToInt32(mm[0])) + "')";
                                CLsql.getsqlcom(line);
                                this.cmd_zz.Items.Add(content[i].Trim());
                            }

                        }
                        // lab_dr is hidden only when every line was inserted. A line lacking '>'
                        // or '*', or holding a non-number, throws: the loop stops with the earlier
                        // lines already inserted, and the message is shown.
                        lab_dr.Visible = false;
                    }
                    catch (Exception ae)
                    {
                        MessageBox.Show(ae.Message);
                    }
                }
                reader.Dispose();
            }
            #endregion
            #endregion
        }

        #region 方向键操作
        private void txt_WT_KeyDown(object sender, KeyEventArgs e)
        {
            // Arrow keys move the selected control and Delete or Backspace removes it. The
            // selected control is the one whose "Top*Left" equals linename; for example, Top 40
            // and Left 25 give "40*25".
            if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down || e.KeyCode == Keys.Left || e.KeyCode == Keys.Right || e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
            {


                string name;
                int Ivalue;


                #region  假如点击 则坐标调整并坐标框显示 在焦点位置上 按住shift 坐标增减
                foreach (Control c in panel.Controls)
                {

                    name = c.Top.ToString() + "*" + c.Left.ToString();
                    if (name == linename)
                    {
                        // Each key press moves the control by exactly one pixel.
                        Ivalue = 1;
                        switch (e.KeyCode)
                        {
                            case Keys.Up:
                                c.Top = c.Top - Ivalue;
                                // linename is rebuilt after every move so the next key press still
                                // finds the control; Up turns "40*25" into "39*25". xytag then
                                // refreshes the read-out and the Tag.
                                linename = c.Top.ToString() + "*" + c.Left.ToString();
                                xytag(c);
                                break;
                            case Keys.Down:
                                c.Top = c.Top + Ivalue;
                                linename = c.Top.ToString() + "*" + c.Left.ToString();
                                xytag(c);
                                break;
                            case Keys.Left:
                                c.Left = c.Left - Ivalue;
                                linename = c.Top.ToString() + "*" + c.Left.ToString();
                                xytag(c);
                                break;
                            case Keys.Right:
                                c.Left = c.Left + Ivalue;
                                linename = c.Top.ToString() + "*" + c.Left.ToString();
                                xytag(c);
                                break;
                            case Keys.Delete:
                                panel.Controls.Remove(c);
                                break;
                            case Keys.Back:
                                panel.Controls.Remove(c);
                                break;
                        }


                    }
                }
                #endregion

            }

            // Shift sets Open. Escape calls Restore, empties More and clears panel's tooltip.
            if (e.KeyCode == Keys.ShiftKey)
            {
                this.Open = true;
            }
            if (e.KeyCode == Keys.Escape)
            {
                this.Restore();
                More.Clear();
                toolTip1.SetToolTip(panel, "");
            }
        }

        /// <summary>
        /// Sets h to Left and w to Top before WidthAndHeight(2), then rounds the pair. The result
        /// is shown with "mm" in lab_X and lab_Y and stored in Tag as "X*Y", the same x*y form
        /// addControlXM reads from columns 4 and 5.
        /// </summary>
        private void xytag(Control C)
        {
            h = C.Left;
            w = C.Top;
            double[] p0 = WidthAndHeight(2);
            this.lab_X.Text = (Convert.ToInt32(p0[0])).ToString() + "mm";
            this.lab_Y.Text = Convert.ToInt32(p0[1]).ToString() + "mm";
            C.Tag = (Convert.ToInt32(p0[0])) + "*" + (Convert.ToInt32(p0[1]));
        }
        #endregion
        private void 二维码ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            #region 插入二维码
            // Addpanel's result is cast to Label. It then gets the same red text and 二维码
            // AccessibleName that addControlXM gives a loaded QR item, plus the default packed
            // flags.
            Label pic = (Label)Addpanel("二维码", 1, "66");
            pic.ForeColor = Color.Red;
            pic.Font = new Font("宋体", 9F, FontStyle.Bold);
            pic.ContextMenuStrip = this.CMS_DEL;
            pic.AccessibleDefaultActionDescription = "00YYYY-MM-DD";
            pic.AccessibleName = "二维码";
            panel.Controls.Add(pic);
            #endregion
        }

        private void lab_update_Click(object sender, EventArgs e)
        {
            // DoEvents on both sides lets picbox be painted before the update query blocks the UI
            // thread.
            Application.DoEvents();
            this.picbox.Visible = true;
            Application.DoEvents();
            try
            {
                // When IsUpdate returns rows and the user accepts, IsUpdate runs a second time and
                // DTtoTXT writes those rows to tb_xm.txt. UPdateTBxm then receives the row count,
                // and the form closes. With no rows, the busy image is hidden and the label
                // changes to 已是最新.
                if (this.IsUpdate().Rows.Count > 0)
                {
                    DialogResult dr = MessageBox.Show("系统数据已经更新，是否进行数据更新？", "是否升级？", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
                    if (dr == DialogResult.OK)
                    {
                        int n = this.DTtoTXT(this.IsUpdate());
                        this.UPdateTBxm(n);
                        MessageBox.Show("恭喜您更新成功！请重新进入窗体"); Close();
                    }
                }
                else
                {
                    this.picbox.Visible = false;
                    this.lab_update.Text = "已是最新";
                }
            }
            catch (Exception ae)
            {
                MessageBox.Show(ae.Message);
            }
        }

        private void btnDEL_Click(object sender, EventArgs e)
        {
            try
            {
                if (txb_mbName.Text.Trim() != "")
                {
                    // getMbid runs before the dialog, using the current name, so the deleted rows
                    // are those of that name's id.
                    getMbid(); //只删掉当前模板
                    DialogResult dr = MessageBox.Show("是否确定删除？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    if (dr == DialogResult.OK)
                    {
                        // The template row and its tb_xmys rows are both deleted. cmbAdd then
                        // refills cmb_mb, and selecting the first entry fires
                        // cmb_mb_SelectedIndexChanged, which loads that template.
                        string line = "delete from tb_mb where mbid='" + mbid + "'";
                        CLsql.getsqlcom(line);
                        line = "delete from tb_xmys where mbid='" + mbid + "'";
                        CLsql.getsqlcom(line);
                        CLsql.cmbAdd(cmb_mb, "tb_mb", 1);
                        // SelectedIndex 0 on an empty list throws ArgumentOutOfRangeException. The
                        // catch then clears the combo, takes the canvas off the ruler panel and
                        // clears the name; any other failure is shown.
                        this.cmb_mb.SelectedIndex = 0;
                    }
                }
            }
            catch (ArgumentOutOfRangeException) when (cmb_mb.Items.Count == 0)
            {
                cmb_mb.Items.Clear();
                pl_sz.Controls.Remove(panel);
                txb_mbName.Text = "";
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }

        }

        private void btnLeft_MouseDown(object sender, MouseEventArgs e)
        {
            // btn remembers the dragged button. pl_sz_MouseMove is attached to btnLeft.MouseMove
            // only while the button is held, and btnLeft_MouseUp removes it again. Removing
            // through a new delegate works because delegates to the same method and target compare
            // equal.
            this.btn = (Button)sender;
            btnLeft.MouseMove += new MouseEventHandler(this.pl_sz_MouseMove);
        }
        private void btnLeft_MouseMove(object sender, MouseEventArgs e)
        {
        }
        private void pl_sz_MouseMove(object sender, MouseEventArgs e)
        {
            // Moves btn along the top while the left button is held and X lies between 0 and
            // panel.Width - 8. The distance to the nearer side goes into w with h set to 0, and
            // WidthAndHeight(2)'s first result is shown in the tooltip with "mm". With a 400-pixel
            // panel, X 100 gives w 108 and X 300 gives w 92.
            if (e.Button == System.Windows.Forms.MouseButtons.Left && e.X >= 0 && e.X < panel.Width - 8)
            {
                btn.Top = 0;
                btn.Left = e.X;


                if (e.X <= panel.Width / 2 )//距左距
                {
                    h = 0;
                    w = (e.X) + 8;
                }
                else
                {
                    h = 0;
                    w =  (panel.Width - (e.X)) -8;
                }
                double[] tx = WidthAndHeight(2);
                string dd = Convert.ToString(Convert.ToInt32(tx[0])) + "mm";
                toolTip1.SetToolTip(btn, dd);

            }
        }
        private void btnLeft_MouseUp(object sender, MouseEventArgs e)
        {
            btnLeft.MouseMove -= new MouseEventHandler(this.pl_sz_MouseMove);
        }

    

        //将指定的datatable的数据写入到txt文件中
        public int DTtoTXT(DataTable dt)
        {
            // Writes one line per row to tb_xm.txt in the working directory as
            // XMID|XMNAME|XMdata|Lxid|xmNUM, for example "7|A|B|2|1", and returns the row count.
            // The old file is deleted and an empty one created first, so the appending writer
            // never keeps lines from an earlier run.
            FileInfo f1;
            if (File.Exists("tb_xm.txt"))
            {
                f1 = new FileInfo("tb_xm.txt");
                f1.Delete();
            }
            //创建可读性的文本数据文件
            FileStream f = new FileStream("tb_xm.txt", FileMode.Create);
            f.Close();
            StreamWriter sw = new StreamWriter("tb_xm.txt", true);
            if (dt != null)
            {
                //写入数据
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    string line = Convert.ToString(dt.Rows[i]["XMID"]);
                    line = line + "|" + Convert.ToString(dt.Rows[i]["XMNAME"]);
                    line = line + "|" + Convert.ToString(dt.Rows[i]["XMdata"]);
                    line = line + "|" + Convert.ToString(dt.Rows[i]["Lxid"]);
                    line = line + "|" + Convert.ToString(dt.Rows[i]["xmNUM"]);
                    sw.WriteLine(line);
                }
            }
            sw.Close();
            return dt.Rows.Count;
        }

    }
}
