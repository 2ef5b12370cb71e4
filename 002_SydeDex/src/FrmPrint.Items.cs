/*
 * Lets the user edit a print-template layout on the design panel and then saves it or prints from
 * it. A control counts as selected when its "Top*Left" position string matches the linename key
 * that the mouse-down handlers store. That key drives the font, new-line and delete commands. Drag
 * and resize handlers load pixel values into the shared h and w fields and pass them through
 * WidthAndHeight(2). The results, shown with an "mm" suffix, are kept in each control's Tag, Name
 * or AccessibleDescription. newLocation reads those values back when cmb_bl changes the zoom, and
 * btn_save reads them when it writes tb_mb and one tb_xmys row per control in a single
 * transaction. PrintD_PrintPage steps through ClassAddControl.MidList one page per id.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Drawing.Printing;
using PickBoxTest;
using System.Drawing.Drawing2D;
using ThoughtWorks.QRCode.Codec;
using DentalLibrary;
namespace SydeDex
{
    public partial class FrmPrint : Form
    {
        /// <summary>
        /// Applies the font family chosen in cmb_zt to the selected text label. A label matches
        /// when its "Top*Left" string equals linename and its text equals txb_XMname. For example,
        /// a label at Top 40, Left 120 matches linename "40*120". Nothing happens until
        /// label_name_selected is non-zero and txb_XMname is filled.
        /// </summary>
        private void cmb_zt_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmb_zt.SelectedItem != null && txb_XMname.Text != "" && label_name_selected != 0)
            {
                string Xname;
                foreach (Control C in panel.Controls)
                {
                    Xname = C.Top + "*" + C.Left;
                    if (linename == Xname && C.Text == txb_XMname.Text)
                    {
                        ChangeF(C, 1);
                    }
                }
            }
        }
        /// <summary>
        /// Uses the same matching as the font-family handler, but applies the size chosen in
        /// cmb_ztsize through ChangeF mode 2.
        /// </summary>
        private void cmb_ztsize_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmb_ztsize.SelectedItem != null && txb_XMname.Text != "" && label_name_selected != 0)
            {
                string Xname;
                foreach (Control C in panel.Controls)
                {
                    Xname = C.Top + "*" + C.Left;
                    if (linename == Xname && C.Text == txb_XMname.Text)
                    {
                        ChangeF(C, 2);
                    }
                }
            }
        }
        /// <summary>
        /// 修改字体
        /// </summary>
        /// <param name="C">修改的控件</param>
        /// <param name="i">修改样式</param>
        private void ChangeF(Control C, int i)
        {
            // Each mode builds a new Font from the current one with one property changed and
            // assigns it back. Font properties are read-only, so a new object is the only way to
            // change them. Any mode other than 1 to 4 leaves the control untouched.
            Font font = C.Font;
            switch (i)
            {
                case 1:
                    // Mode 1 keeps the current size and style and swaps in the family named by
                    // cmb_zt.
                    Font font1 = new Font(cmb_zt.SelectedItem.ToString(), font.Size, font.Style);
                    C.Font = font1;
                    break;
                case 2:
                    // Mode 2 parses the chosen size as a whole number, so "12" gives a 12-point
                    // font in the same family and style.
                    Font font2 = new Font(font.FontFamily, Convert.ToInt32(cmb_ztsize.SelectedItem.ToString()), font.Style);
                    C.Font = font2;
                    break;
                case 3:
                    // XOR toggles only the Bold flag. Bold|Underline becomes Underline, and
                    // Regular becomes Bold, so running mode 3 twice restores the original style.
                    FontStyle CKB = FontStyle.Bold ^ font.Style;
                    Font font3 = new Font(font.FontFamily, font.Size, CKB);
                    C.Font = font3;
                    break;
                case 4:
                    // Same toggle as mode 3, applied to the Underline flag.
                    FontStyle CKBXHX = FontStyle.Underline ^ font.Style;
                    Font font4 = new Font(font.FontFamily, font.Size, CKBXHX);
                    C.Font = font4;
                    break;
            }
        }
        /// <summary>
        /// 判断配置名称是否已经存在
        /// </summary>
        /// <param name="sqlstr"></param>
        /// <returns></returns>
        private bool unNull(string sqlstr)
        {
            // Returns true only when the query yields no row at all. The reader is closed with
            // clos before the result is returned.
            bool UN = false;
            SqlDataReader Sd = CLsql.gettable(sqlstr);
            if (!Sd.Read())
            {
                UN = true;
            }
            clos(Sd);
            return UN;
        }
        /// <summary>
        /// 加粗
        /// </summary>
        private void ckb_jc_CheckedChanged(object sender, EventArgs e)
        {
            // Toggles bold on the selected label, but only while ckbchecked is true; otherwise
            // checking the box changes no font. The loop stops after the first match so that the
            // XOR toggle is applied to one control only.
            if (cmb_zt.SelectedItem != null && txb_XMname.Text != "" && label_name_selected != 0)
            {
                string Xname;
                foreach (Control C in panel.Controls)
                {
                    if (ckbchecked)
                    {
                        Xname = C.Top + "*" + C.Left;
                        if (linename == Xname && C.Text == txb_XMname.Text)
                        {
                            ChangeF(C, 3);
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// 下划线
        /// </summary>
        private void ckb_xhx_CheckedChanged(object sender, EventArgs e)
        {
            // Toggles underline the same way as the bold handler. Unlike the bold handler, it does
            // not test txb_XMname for emptiness, though the label's text must still equal it.
            if (cmb_zt.SelectedItem != null && label_name_selected != 0)
            {
                string Xname;

                foreach (Control C in panel.Controls)
                {
                    if (ckbchecked)
                    {
                        Xname = C.Top + "*" + C.Left;
                        if (linename == Xname && C.Text == txb_XMname.Text)
                        {
                            ChangeF(C, 4);
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// 是否换行
        /// </summary>
        private void chkIsNewLine_CheckedChanged(object sender, EventArgs e)
        {
            // Stores the new-line choice in the first character of
            // AccessibleDefaultActionDescription, which btn_save turns into isnewline. The second
            // character is always written as '0', so a label set here saves an empty timeLX.
            if (cmb_zt.SelectedItem != null && label_name_selected != 0)
            {
                string Xname;
                foreach (Control C in panel.Controls)
                {
                    Xname = C.Top + "*" + C.Left;
                    if (linename == Xname && C.Text == txb_XMname.Text)
                    {
                        if (chkIsNewLine.Checked)
                        {
                            C.AccessibleDefaultActionDescription = "10YYYY-MM-DD";
                        }
                        else
                        {
                            C.AccessibleDefaultActionDescription = "00YYYY-MM-DD";
                        }
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// 添加水平直线
        /// </summary>
        private void 添加水平直线ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Adds an Addpanel control of kind 2 with empty text and name; the menu item labels it
            // a horizontal line.
            panel.Controls.Add(Addpanel("", 2, ""));
        }
        /// <summary>
        /// 直线移动
        /// </summary>
        /// <param name="sender" Label></param>
        /// <param name="e"></param>
        private void peL_MouseMove(object sender, MouseEventArgs e)
        {
            // While a line is dragged with the left button, its Left and Top go into h and w and
            // through WidthAndHeight(2). The two results are rounded and stored in Tag as "X*Y",
            // which newLocation and btn_save later read as the position. Convert.ToInt32 rounds
            // halves to even, so 12.5 gives 12 and 13.5 gives 14.
            Label peL = (Label)sender;
            if (e.Button == MouseButtons.Left)
            {
                h = peL.Left;
                w = peL.Top;
                double[] hAndw = WidthAndHeight(2);
                lab_X.Text = Convert.ToInt32(hAndw[0]) + "mm";
                lab_Y.Text = Convert.ToInt32(hAndw[1]) + "mm";
                peL.Tag = Convert.ToInt32(hAndw[0]) + "*" + Convert.ToInt32(hAndw[1]);
                lab_len.Text = peL.Tag.ToString();
            }
        }
        /// <summary>
        /// 多选图片
        /// </summary>
        private void pbE_MouseClick(object sender, MouseEventArgs e)
        {
            // Multi-select only works while Open is true.
            if (Open)
            {
                PictureBox pbE = (PictureBox)sender;
                int i;
                // A picture is added to More and tinted light blue only when addList returns
                // something other than 1.
                i = addList(pbE);
                if (i != 1)
                {
                    More.Add(pbE);
                    pbE.BackColor = Color.LightBlue;
                }
                // The panel tooltip shows the running count of selected pictures.
                if (More != null)
                {
                    toolTip1.SetToolTip(panel, "已选中" + More.Count);
                }
            }
        }
        /// <summary>
        /// 选中直线
        /// </summary>
        private void peL_MouseDown(object sender, MouseEventArgs e)
        {
            Label lab = (Label)sender;
            // Records the clicked line's "Top*Left" key so the delete and other handlers can find
            // it again.
            linename = lab.Top + "*" + lab.Left;

            // Attaches the shared pb handle object to the label. The font combo boxes and
            // checkboxes are disabled while a line is selected, and focus moves to txt_WT.
            pb.WireControl(lab);
            cmb_zt.Enabled = false;
            cmb_ztsize.Enabled = false;
            ckb_jc.Enabled = false;
            ckb_xhx.Enabled = false;
            txt_WT.Focus(); //焦点
        }
        /// <summary>
        /// 选中图片
        /// </summary>
        private void pbE_MouseDown(object sender, MouseEventArgs e)
        {
            // The local variable pb hides the form field of the same name, which is why the next
            // line has to write this.pb.
            PictureBox pb = (PictureBox)sender;
            linename = pb.Top + "*" + pb.Left;

            this.pb.WireControl(pb);
            cmb_zt.Enabled = false;
            cmb_ztsize.Enabled = false;
            ckb_jc.Enabled = false;
            ckb_xhx.Enabled = false;
            txt_WT.Focus(); //焦点
        }
        /// <summary>
        /// 图片移动
        /// </summary>
        private void pbE_MouseMove(object sender, MouseEventArgs e)
        {
            // Same position handling as line dragging: the rounded millimetre X and Y go into Tag
            // as "X*Y".
            PictureBox peL = (PictureBox)sender;
            if (e.Button == MouseButtons.Left)
            {
                h = peL.Left;
                w = peL.Top;
                double[] hAndw = WidthAndHeight(2);
                lab_X.Text = Convert.ToInt32(hAndw[0]) + "mm";
                lab_Y.Text = Convert.ToInt32(hAndw[1]) + "mm";
                peL.Tag = Convert.ToInt32(hAndw[0]) + "*" + Convert.ToInt32(hAndw[1]);
                lab_len.Text = peL.Tag.ToString();
            }
        }
        /// <summary>
        /// 图片大小改变
        /// </summary>
        private void pbE_SizeChange(object sender, EventArgs e)
        {
            // On resize, Height goes into h and Width into w. hAndw[1] fills the length box and
            // hAndw[0] fills the width box. AccessibleDescription is then set to "width*length",
            // the order that newLocation and btn_save expect for PictureBoxes.
            PictureBox peL = (PictureBox)sender;
            h = peL.Height;
            w = peL.Width;
            double[] hAndw = WidthAndHeight(2);
            txb_lineL.Text = (Convert.ToSingle(hAndw[1])).ToString(); //行长
            txb_width.Text = (Convert.ToSingle(hAndw[0])).ToString(); //行宽
            peL.AccessibleDescription = txb_width.Text + "*" + txb_lineL.Text;

        }

        /// <summary>
        /// 添加矩形
        /// </summary>
        private void 添加矩形ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Adds an Addpanel control of kind 3 captioned as a rectangle.
            panel.Controls.Add(Addpanel("", 3, "矩形"));
        }
        /// <summary>
        /// 设置比例
        /// </summary>
        private void cmb_bl_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The two values from lAndw are loaded into h and w before the scale is applied. MR_bl
            // is the zoom factor, so "150%" sets 1.5.
            float[] La = lAndw();
            h = La[0];
            w = La[1];
            if (cmb_bl.SelectedItem != null)
            {
                // Only the four listed percentages do anything; any other item leaves MR_bl
                // unchanged, after h and w have already been loaded.
                switch (cmb_bl.SelectedItem.ToString())
                {
                    case "25%":
                        {
                            MR_bl = (double)25 / 100;
                            // When ISzz is true, newLocation resizes and collects the controls
                            // before ChangePanel runs, and they are added to panel afterwards.
                            // When it is false, only ChangePanel is added to pl_sz.
                            if (ISzz)
                            {
                                Control[] CL = newLocation();
                                pl_sz.Controls.Add(ChangePanel());
                                panel.Controls.AddRange(CL);
                            }
                            else pl_sz.Controls.Add(ChangePanel());
                            break;
                        }
                    case "50%":
                        {
                            MR_bl = (double)50 / 100;
                            if (ISzz)
                            {
                                Control[] CL = newLocation();
                                pl_sz.Controls.Add(ChangePanel());
                                panel.Controls.AddRange(CL);
                            }
                            else pl_sz.Controls.Add(ChangePanel());
                            break;
                        }
                    case "150%":
                        {
                            MR_bl = (double)150 / 100;
                            if (ISzz)
                            {
                                Control[] CL = newLocation();
                                pl_sz.Controls.Add(ChangePanel());
                                panel.Controls.AddRange(CL);
                            }
                            else pl_sz.Controls.Add(ChangePanel());
                            break;
                        }
                    case "100%":
                        {
                            MR_bl = (double)100 / 100;
                            if (ISzz)
                            {
                                Control[] CL = newLocation();
                                pl_sz.Controls.Add(ChangePanel());
                                panel.Controls.AddRange(CL);
                            }
                            else pl_sz.Controls.Add(ChangePanel());
                            break;
                        }
                }
            }
        }

        private void txb_name_TextChanged(object sender, EventArgs e)
        {

        }
        private void cmb_glsx_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
        /// <summary>
        /// 直线移动
        /// </summary>
        /// <param name="sender" Label></param>
        /// <param name="e"></param>
        private void lab_Y_MouseMove(object sender, MouseEventArgs e)
        {
            Label peL = (Label)sender;
            if (e.Button == MouseButtons.Left)
            {
                h = peL.Left;
                w = peL.Top;
                double[] hAndw = WidthAndHeight(2);
                lab_X.Text = Convert.ToInt32(hAndw[0]) + "mm";
                lab_Y.Text = Convert.ToInt32(hAndw[1]) + "mm";
                peL.Tag = Convert.ToInt32(hAndw[0]) + "*" + Convert.ToInt32(hAndw[1]);
                lab_len.Text = peL.Tag.ToString();
            }
        }
        /// <summary>
        /// 改变比例时改变label的size
        /// </summary>
        private Control[] newLocation()
        {
            // Rebuilds the size and location of each visible control from the millimetre strings
            // it carries, passing them through WidthAndHeight(1). The returned array is as long as
            // panel.Controls. Slots are filled in order, so any slots left over stay null.
            int ii = 0;
            Control[] CLS = new Control[panel.Controls.Count];
            if (panel.Controls.Count != 0)
            {
                foreach (Control c in panel.Controls)
                {
                    if (c.Visible)
                    {
                        // Controls that are invisible or exactly 4 by 4 pixels are skipped
                        // entirely, so their Tag is never read.
                        if (c.Size != new Size(4, 4))
                        {
                            // Every kept control must carry a Tag of the form "X*Y"; it supplies
                            // the new location further down.
                            string[] arr = c.Tag.ToString().Split(Convert.ToChar('*'));
                            #region 判断控件类型 设置控件位置



                            if (c.Text == "line")//直线
                            {
                                // A line's Name holds "width*length" as written by
                                // peL_SizeChanged, so size[1] goes into h and size[0] into w.
                                string[] size = c.Name.Split(Convert.ToChar('*'));
                                h = Convert.ToSingle(size[1]);
                                w = Convert.ToSingle(size[0]);
                                double[] hAndw = WidthAndHeight(1);
                                c.Size = new Size(Convert.ToInt32(hAndw[0]), Convert.ToInt32(hAndw[1]));
                                CLS[ii] = c;

                            }
                            else if (c.Text == BarcodeText)//二维码
                            {
                                string[] size = c.Name.Split(Convert.ToChar('*'));
                                h = Convert.ToSingle(size[0]);
                                w = Convert.ToSingle(size[1]);
                                // Name holds the barcode's height*width in millimetres, scaled as
                                // txb_crossH/txb_crossW do.
                                c.Size = new Size(Convert.ToInt32(InterFaceWUnit(Convert.ToInt32(w))), Convert.ToInt32(InterFaceHUnit(Convert.ToInt32(h))));
                            }
                            else//矩形
                            {
                                // Size comes from AccessibleDescription: "W*H" for rectangles
                                // (pbE_SizeChange), "H*W" for text labels (lab_Y_SizeChanged).
                                string[] size = c.AccessibleDescription.Split(Convert.ToChar('*'));
                                h = Convert.ToSingle(size[0]);
                                w = Convert.ToSingle(size[1]);
                                double[] hAndw = WidthAndHeight(1);
                                // The two kinds store their sizes in opposite orders. A PictureBox
                                // therefore takes hAndw[1] as its width and a label takes
                                // hAndw[0], which gives both kinds the same width-and-height
                                // mapping.
                                c.Size = c is PictureBox ? new Size(Convert.ToInt32(hAndw[1]), Convert.ToInt32(hAndw[0])) : new Size(Convert.ToInt32(hAndw[0]), Convert.ToInt32(hAndw[1]));
                                CLS[ii] = c;
                            }

                            #endregion
                            // The Tag position is converted through WidthAndHeight(1) into
                            // Location, and ii advances once for each kept control.
                            h = Convert.ToSingle(arr[0]);
                            w = Convert.ToSingle(arr[1]);
                            double[] a;
                            a = WidthAndHeight(1);
                            c.Location = new Point(Convert.ToInt32(a[0]), Convert.ToInt32(a[1]));
                            ii++;
                        }
                    }
                }
            }
            return CLS;
        }
        /// <summary>
        /// 右键牵的删除菜单
        /// </summary>
        private void 删除ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Removes the control whose "Top*Left" equals linename, matching on position only,
            // regardless of its text.
            string Xname;
            foreach (Control C in panel.Controls)
            {
                Xname = C.Top + "*" + C.Left;
                if (Xname == linename)
                {
                    panel.Controls.Remove(C);
                }
            }
        }
        /// <summary>
        /// 线条大小改变
        /// </summary>
        private void peL_SizeChanged(object sender, EventArgs e)
        {
            Label peL = (Label)sender;
            // Resizing a line rewrites its Name as "width*length" in millimetres, which is read
            // again by newLocation and btn_save.
            if (peL.Text == "line")
            {
                h = peL.Height;
                w = peL.Width;
                double[] hAndw = WidthAndHeight(2);
                txb_lineL.Text = (Convert.ToSingle(hAndw[1])).ToString(); //行长
                txb_width.Text = (Convert.ToSingle(hAndw[0])).ToString(); //行宽
                peL.Name = txb_width.Text + "*" + txb_lineL.Text;
            }
            // For a barcode, Name is taken from the txb_crossH and txb_crossW boxes rather than
            // from the computed sizes. cboCode is set to the control's AccessibleName, which
            // btn_save writes as ztid.
            if (peL.Text == BarcodeText)
            {
                h = peL.Height;
                w = peL.Width;
                double[] hAndw = WidthAndHeight(2);
                txb_lineL.Text = (Convert.ToSingle(hAndw[1])).ToString(); //行长
                txb_width.Text = (Convert.ToSingle(hAndw[0])).ToString(); //行宽
                peL.Name = txb_crossH.Text + "*" + txb_crossW.Text;
                this.cboCode.SelectedItem = peL.AccessibleName;
            }
        }
        /// <summary>
        /// 矩形大小改变
        /// </summary>
        private void lab_Y_SizeChanged(object sender, EventArgs e)
        {
            // Mono resizes an autosize label when it is parented, before Load has set the DPI.
            if (DPI_x == 0) return;
            Label peL = (Label)sender;
            // Text labels round their millimetre size to whole numbers, unlike lines and
            // rectangles, and store it as "length*width" in AccessibleDescription.
            h = peL.Height;
            w = peL.Width;
            double[] hAndw = WidthAndHeight(2);
            txb_lineL.Text = (Convert.ToInt32(hAndw[1])).ToString(); //行长
            txb_width.Text = (Convert.ToInt32(hAndw[0])).ToString(); //行宽
            peL.AccessibleDescription = txb_lineL.Text + "*" + txb_width.Text;
        }
        /// <summary>
        /// The index in MidList of the id the next page of PrintD prints.
        /// </summary>
        private int printIndex;
        /// <summary>
        /// 打印操作
        /// </summary>
        private void PrintD_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            try
            {
                // Each id in MidList gets its own page and factureno lookup, and orderID and MID
                // are set for that page.
                if (ClassAddControl.MidList.Count > 0)
                {
                    // Each call handles only the id at printIndex and returns inside the first
                    // loop pass; the printing system raises PrintPage again while HasMorePages is
                    // true. With three ids, printIndex moves from 0 to 1 to 2, then back to 0 with
                    // HasMorePages false, so the job ends after three pages.
                    for (int i = printIndex; i < ClassAddControl.MidList.Count; i++)
                    {

                        using (SqlConnection SqlCon = new SqlConnection(ClassSQL.M_str_sqlcon))
                        {
                            // Looks up factureno for the current id into orderID, and parses the
                            // same id as an integer into MID.
                            SqlCommand sqlcon = new SqlCommand("use heng9 select factureno from Mechanic where id = @id", SqlCon);
                            sqlcon.Parameters.AddWithValue("@id", ClassAddControl.MidList[i]);
                            SqlCon.Open();
                            ClassAddControl.orderID = (string)sqlcon.ExecuteScalar();
                            ClassAddControl.MID = Convert.ToInt32(ClassAddControl.MidList[i]);
                            // The next page goes on with the next id; the job ends after the last.
                            printIndex = i + 1 < ClassAddControl.MidList.Count ? i + 1 : 0;
                            e.HasMorePages = printIndex > 0;
                            SqlCon.Close();
                            return;
                        }
                    }
                }
                else MessageBox.Show("空ID");
                // With an empty MidList, HasMorePages stays at its default of false, so the job
                // ends after this page.
                return;
            }
            catch (Exception ex)
            {
                // Resetting printIndex on an error makes the next job start again from the first
                // id.
                printIndex = 0;
                MessageBox.Show(ex.Message);
            }

        }
        /// <summary>
        /// 保存纸张信息
        /// </summary>
        private void btn_save_Click(object sender, EventArgs e)
        {
            // A non-empty paper entry must have the form "name>W*H", with exactly one '>' and
            // exactly one '*' after it; for example, "Label>80*50" passes. An empty entry skips
            // this check.
            if (txb_zz.Text.Trim() != "")
            {
                if (txb_zz.Text.Split('>').Length != 2)
                {
                    MessageBox.Show("请选择正确的纸张");
                    return;
                }
                if (txb_zz.Text.Split('>')[1].Split('*').Length != 2)
                {
                    MessageBox.Show("请选择正确的纸张");
                    return;
                }
            }
            // If IsmbNameRight reports the name as taken, the user must confirm overwriting, and
            // getMbid is called. If the name is new and mbid is 0, a new tb_mb row is inserted and
            // added to cmb_mb before getMbid is called. mbid is then used by every statement
            // below.
            if (!IsmbNameRight())
            {
                DialogResult dir = MessageBox.Show("模板[" + txb_mbName.Text.Trim() + "]已存在,是否更改并保存此模板？\r点击【是】修改此模板并保存,【否】则取消保存", "模板名已存在", MessageBoxButtons.YesNo);
                if (dir == DialogResult.No) return;
                getMbid();
            }
            else if (mbid == 0)
            {
                string str = "insert into tb_mb (mbname) values ('" + txb_mbName.Text.Trim().Replace("'", "''") + "')";
                CLsql.getsqlcom(str);
                cmb_mb.Text = txb_mbName.Text.Trim();
                cmb_mb.Items.Add(txb_mbName.Text.Trim());
                getMbid();
            }
            if (txb_mbName.Text.Trim() != "")
            {
                // Everything below runs in one transaction: old layout rows are deleted, tb_mb is
                // updated, and one row is inserted per control. A SqlException rolls all of it
                // back, so the previous layout survives.
                SqlConnection SqlCon = new SqlConnection(XMLRead.SQLconn_str);
                SqlCon.Open();
                SqlTransaction Sqlta = SqlCon.BeginTransaction();
                SqlCommand sqlcom = new SqlCommand();
                sqlcom.Connection = SqlCon;
                sqlcom.Transaction = Sqlta;
                try
                {
                    // The template's tb_xmys rows are deleted first so that the inserts below
                    // replace the layout instead of adding to it.
                    string Ys = "delete from tb_xmys where mbid='" + mbid + "'";
                    sqlcom.CommandText = Ys;
                    sqlcom.ExecuteNonQuery();


                    string sqltbmb = "update tb_mb set zzid=(select top 1 zzid from tb_paper where zzname=@zzname) where MBID='" + mbid + "' ";//指定相应的纸张
                    // All statements share one SqlCommand, so parameters accumulate on it; each
                    // statement references only its own parameter names.
                    sqlcom.Parameters.AddWithValue("@zzname", txb_zz.Text.Trim());
                    sqlcom.CommandText = sqltbmb;
                    sqlcom.ExecuteNonQuery();
                    string sqltb_mbPrice = "update tb_mb set pricelx=@pricelx where MBID='" + mbid + "'";//指定相同的价格体系
                    sqlcom.Parameters.AddWithValue("@pricelx", cmb_price.SelectedItem.ToString());
                    sqlcom.CommandText = sqltb_mbPrice;
                    sqlcom.ExecuteNonQuery();
                    int pcross;//判断打印十字架的情况
                    if (ckb_cross.Checked)
                    {
                        pcross = 1;
                    }
                    else
                    {
                        pcross = 0;
                    }
                    int PCard;//打印卡片类型
                    if (ckbCard.Checked)
                    {
                        PCard = 1;
                    }
                    else
                    {
                        PCard = 0;
                    }
                    // YearKind's tens digit is 1, or 2 when rdbN is checked; the units digit adds
                    // 1 for rdbMaxYear and 2 for rdbMinYear. rdbN with rdbMaxYear gives 21, and
                    // neither year option gives 10.
                    int YearKind = 10;//判断年存储方式
                    if (rdbN.Checked)
                    {
                        YearKind = 20;
                    }
                    if (rdbMaxYear.Checked)
                    {
                        YearKind += 1;
                    }
                    if (rdbMinYear.Checked)
                    {
                        YearKind += 2;
                    }
                    // Product set index 2 is combined with NumProNum as text: a value of 5 saves
                    // 25, and a value of 12 saves 212.
                    int proSet = 0;
                    proSet = cmbProductSet.SelectedIndex;
                    if (proSet == 2)
                    {
                        proSet = Convert.ToInt32("2" + NumProNum.Value);
                    }
                    int PrintDirection = 0;//打印方向
                    if (ckbPrintDirection.Checked)
                    {
                        PrintDirection = 1;
                    }
                    int sendtimeStyle = 0;//发送时间格式
                    if (chkSendTime.Checked)
                    {
                        sendtimeStyle = 1;
                    }
                    //修改mb
                    string InUpDate2 = "update tb_mb set PrintCross='" + pcross +
                        "',mblx='" + PCard +
                         "',howmanytoothkind=" + numericUpDown1.Value +
                         " ,LastYearKind=" + YearKind +
                         ",ProductSet=" + proSet +
                         ",PrintDirection=" + PrintDirection +
                         ",sendtimeStyle=" + sendtimeStyle +
                         ",mbname=@mbname where mbid='" + mbid + "'";
                    sqlcom.Parameters.AddWithValue("@mbname", txb_mbName.Text.Trim());
                    sqlcom.CommandText = InUpDate2;
                    sqlcom.ExecuteNonQuery();
                    //修改行距
                    string InUpDate3 = "update tb_mb set rowpicth='" + Convert.ToSingle(cmb_rowpitch.SelectedItem.ToString()) +
                       "' where mbid='" + mbid + "'";
                    sqlcom.CommandText = InUpDate3;
                    sqlcom.ExecuteNonQuery();
                    //修改tb_xmys表，先删除mbid的条件
                    foreach (Control c in panel.Controls)
                    {
                        // Lines ("line") and barcodes (their marker text) are matched here before
                        // the general Label branch, so they are saved with xmid 0 or -2 rather than
                        // as text fields. Rectangles use xmid 1.
                        if (c.Text == "line")//直线
                        {
                            // A line is saved with xmid 0 and x and y taken from Tag. Its Name
                            // "width*length" puts size[1] into xmsizeh and size[0] into xmsizew.
                            string[] size = c.Name.Split(Convert.ToChar('*'));
                            string[] size1 = c.Tag.ToString().Split(Convert.ToChar('*'));
                            string sql_xmys = "tb_xmys";
                            string sql_values = "(xmid,x,y,mbid,xmsizeh,xmsizew) values ";
                            sql_values += "('0','" + Convert.ToInt32(size1[0]) + "','" + Convert.ToInt32(size1[1]) + "',";
                            sql_values += "'" + mbid + "','" + Convert.ToSingle(size[1]) + "','" + Convert.ToSingle(size[0]) + "')";
                            string inst = insert(sql_xmys, sql_values);
                            sqlcom.CommandText = inst;
                            sqlcom.ExecuteNonQuery();
                        }
                        else if (c.Text == BarcodeText)//二维码
                        {
                            // A barcode is saved with xmid -2, and its AccessibleName goes into
                            // ztid with any single quotes doubled.
                            string[] size = c.Name.Split(Convert.ToChar('*'));
                            string[] size1 = c.Tag.ToString().Split(Convert.ToChar('*'));
                            string a = c.AccessibleName;
                            string sql_xmys = "tb_xmys";
                            string sql_values = "(xmid,x,y,mbid,xmsizeh,xmsizew,ztid) values ";
                            sql_values += " ('-2','" + Convert.ToInt32(size1[0]) + "','" + Convert.ToInt32(size1[1]) + "','" + mbid + "',";
                            sql_values += " '" + Convert.ToInt32(Convert.ToSingle(size[1])) + "','" + Convert.ToInt32(Convert.ToSingle(size[0])) + "','" + (a == null ? null : a.Replace("'", "''")) + "')";
                            string inst = insert(sql_xmys, sql_values);
                            sqlcom.CommandText = inst;
                            sqlcom.ExecuteNonQuery();
                        }
                        else if (c.GetType().Name == "Label" && c.Visible && c.Text != "")
                        {
                            // Only the four exact style values below are recognised; any other
                            // style, such as Italic, saves both bold and underline as 0.
                            int bS = 0, uS = 0;
                            if (c.Font.Style == (FontStyle.Bold | FontStyle.Underline))
                            {
                                bS = 1;
                                uS = 1;
                            }
                            if (c.Font.Style == FontStyle.Bold)
                            {
                                bS = 1;
                                uS = 0;
                            }
                            if (c.Font.Style == FontStyle.Underline)
                            {
                                bS = 0;
                                uS = 1;
                            }
                            if (c.Font.Style == FontStyle.Regular)
                            {
                                bS = 0;
                                uS = 0;
                            }
                            //拆分控件的宽和高
                            string[] description = c.AccessibleDescription.Split(Convert.ToChar('*'));
                            string[] size = c.Tag.ToString().Split(Convert.ToChar('*'));

                            string sql_xmys = "tb_xmys";
                            int intOther = 0;
                            string OtherName = "";
                            int isnew = 0;//控件是否换行
                            string timeLX = "";
                            string sql_values_end = "";
                            // The label's Name must parse as an integer. Values of 100000 or more
                            // mark a free-text item, saved with xmid -1 and the label's own text
                            // as othername. Smaller values are saved as the xmid, with
                            // AccessibleName as othername.
                            if (Convert.ToInt32(c.Name) >= 100000)
                            {
                                intOther = -1;
                                OtherName = c.Text.Trim();
                            }
                            else
                            {
                                intOther = Convert.ToInt32(c.Name);
                                // For item 66, the two size columns carry version and ERsize taken
                                // from cboVersion and cboSize. An empty selection keeps whatever
                                // those fields already hold.
                                if (intOther == 66)
                                {
                                    OtherName = "";
                                    if (cboVersion.SelectedItem.ToString() != "") version = Convert.ToInt16(cboVersion.SelectedItem.ToString());
                                    if (cboSize.SelectedItem.ToString() != "") ERsize = Convert.ToInt16(cboSize.SelectedItem.ToString());
                                    description[0] = version.ToString();
                                    description[1] = ERsize.ToString();
                                }
                                else OtherName = c.AccessibleName;
                            }
                            //判断是否换行
                            if (c.AccessibleDefaultActionDescription.Substring(0, 1) == "1")
                            {
                                isnew = 1;
                            }
                            //lx:日期类型（1，2，3）
                            if (c.AccessibleDefaultActionDescription.Substring(1, 1) == "1")
                            {
                                timeLX = c.AccessibleDefaultActionDescription.Substring(2);
                            }
                            sql_values_end = "(xmid,ztid,size,underline,x,y,bold,mbid,xmsizeh,xmsizew,othername,isnewline,timeLX) values ";
                            // Saves the font family name, the size rounded to an integer, the
                            // underline and bold flags, and the x and y values from Tag.
                            sql_values_end += "('" + intOther + "','" + c.Font.FontFamily.Name.Replace("'", "''") + "','" + Convert.ToInt32(c.Font.Size) + "','" + uS + "',";
                            sql_values_end += "'" + Convert.ToInt32(size[0]) + "','" + Convert.ToInt32(size[1]) + "','" + bS + "','" + mbid + "',";
                            sql_values_end += "'" + Convert.ToSingle(description[0]) + "','" + Convert.ToSingle(description[1]) + "','" + (OtherName == null ? null : OtherName.Replace("'", "''")) + "','" + isnew + "','" + timeLX.Replace("'", "''") + "')";
                            string inst1 = insert(sql_xmys, sql_values_end);
                            sqlcom.CommandText = inst1;
                            sqlcom.ExecuteNonQuery();
                        }

                        else if (c.GetType().Name == "PictureBox")
                        {
                            // A rectangle is saved with xmid 1. Its AccessibleDescription is
                            // "width*length", so size1[1] goes into xmsizeh and size1[0] into
                            // xmsizew.
                            string[] size1 = c.AccessibleDescription.Split(Convert.ToChar('*'));
                            string[] size2 = c.Tag.ToString().Split(Convert.ToChar('*'));
                            string sql_xmys = "tb_xmys";
                            string sql_values = " (xmid,x,y,xmsizeh,xmsizew,mbid) values ";
                            sql_values += "('1','" + Convert.ToInt32(size2[0]) + "','" + Convert.ToInt32(size2[1]) + "',";
                            sql_values += "'" + Convert.ToSingle(size1[1]) + "','" + Convert.ToSingle(size1[0]) + "','" + mbid + "')";
                            string inst = insert(sql_xmys, sql_values);
                            sqlcom.CommandText = inst;
                            sqlcom.ExecuteNonQuery();
                        }
                    }

                    // After the commit, the paper and template fields are cleared, mbid is reset
                    // to 0 so the next save starts fresh, and cmb_mb is reloaded.
                    Sqlta.Commit();
                    MessageBox.Show("保存成功", "提示");
                    cmd_zz.SelectedIndex = -1;
                    cmb_mb.SelectedIndex = -1;
                    txb_zz.Text = "";
                    txb_mbName.Text = "";
                    mbid = 0;
                    CLsql.cmbAdd(cmb_mb, "tb_mb", 1);
                }
                catch (SqlException ex)
                {
                    // Only a SqlException is caught and rolled back here; other exception types
                    // leave this method, though finally still closes the connection.
                    Sqlta.Rollback();
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    SqlCon.Close();
                }
            }
            else MessageBox.Show("请输入模板名称！");
        }
    }
}
