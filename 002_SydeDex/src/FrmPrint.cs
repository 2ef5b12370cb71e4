/*
 * Lays out a print template on screen. The user picks or types a paper size, and the form sizes a
 * white design panel from it in screen pixels. Menu items built from tb_xm rows add or remove item
 * labels on that panel, and Addpanel can also build lines, pictures and barcode labels. Paper
 * sizes are strings of the form name>height*width in millimetres: lAndw parses them into the
 * shared h and w, and ChangePanel and WidthAndHeight turn those into pixels using the DPI read at
 * load and MR_bl. Clicking a label copies its font, date format and new-line flag into the side
 * controls and records its Name in label_name_selected, which the name box later uses to rename
 * it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using System.Windows.Forms;
using BarcodeLib;
using System.Drawing.Imaging;
using System.Drawing.Printing;

using System.Runtime.InteropServices;
using ThoughtWorks.QRCode.Codec;
using DentalLibrary;




namespace SydeDex
{
    public partial class FrmPrint : System.Windows.Forms.Form
    {
        #region 变量

        /// <summary>
        /// True while the design panel sits inside pl_sz: ChangePanel sets it and DelPanel clears
        /// it when it removes a Panel child. The paper handlers read it to decide whether the old
        /// panel must be taken out before the rebuilt one is added.
        /// </summary>
        private bool ISzz;
        private int intNoChage;
        public FrmPrint()
        {
            InitializeComponent();
        }
        /// <summary>
        /// The next custom item's Name. Custom items are numbered from 100000 up, so this grows
        /// past every custom item already made.
        /// </summary>
        private int ZDYlab = 100000;//给自定义的控件定义初始值
        /// <summary>
        /// Screen dots per inch, parsed in Load from the "x_y" string that ClassDPI.CDPI.DPI
        /// returns; each mm-to-pixel conversion here multiplies by these and divides by 25.4.
        /// </summary>
        private static Int32 DPI_x;
        private static Int32 DPI_y;
        private static string DPI_X_Y;
        private static double XZ_W;
        private static double XZ_H;
        private List<Control> More = new List<Control>();
        /// <summary>
        /// Item names whose labels can be flagged to start on a new line; lab_Y_MouseDown shows
        /// chkIsNewLine only for these and reads the flag from the first character of
        /// AccessibleDefaultActionDescription.
        /// </summary>
        private string[] IsNewLineItem = new string[] { "设计要求", "备注", "医生习惯", "随单附件" };
        private XMLRead xmlr = new XMLRead();
        DataSet DS = new DataSet();
        ClassSQL CLsql = new ClassSQL();
        private PickBoxTest.PickBox pb = new PickBoxTest.PickBox();
        /// <summary>
        /// Held false while lab_Y_MouseDown sets the bold and underline checkboxes from a clicked
        /// label's font, and set back to true afterwards.
        /// </summary>
        private bool ckbchecked = true;
        private int version = 3;
        private int ERsize = 2;
        Button btn = new Button();
        /// <summary>
        /// Height and width in mm parsed by txb_zz_KeyPress from a typed paper string; being
        /// static, they keep the last typed values.
        /// </summary>
        public static float h1;
        public static float w1;
        /// <summary>
        /// Name given to the design panel. cmd_zz_SelectedIndexChanged stores the whole paper
        /// string here, while txb_zz_KeyPress stores only the part after '&gt;'.
        /// </summary>
        private static String pl_name;
        private bool Open;
        private System.ComponentModel.IContainer components;
        private ComboBox cmd_zz;
        private Label label1;
        private TextBox txb_othername;
        private Label label2;
        private ComboBox cmb_mb;
        private Button btn_save;
        private Label label4;
        private Label lab_X;
        private Label lab_Y;
        private Label label5;
        private ContextMenuStrip CMS_right;
        private TextBox txb_zz;
        private Panel pl_sz;
        private ComboBox cmb_zt;
        private Label label6;
        private CheckBox ckb_jc;
        private Label label7;
        private GroupBox groupBox1;
        private TextBox txb_width;
        private Label label8;
        private Label label9;
        private ImageList imglist;
        public PrintPreviewDialog PrintPD;
        public PrintDocument PrintD;
        private Button btn_YL;
        private ComboBox cmb_bl;
        private Label label10;
        private ToolStripMenuItem 添加水平直线ToolStripMenuItem;
        private ToolStripMenuItem 添加矩形ToolStripMenuItem;
        private Label label11;
        private TextBox txb_lineL;
        private ComboBox cmb_ztsize;
        private Label label3;
        private Label lab_ztTest;
        private CheckBox ckb_xhx;
        private ContextMenuStrip CMS_DEL;
        private ToolStripMenuItem 删除ToolStripMenuItem;
        private ToolStripMenuItem 复制ToolStripMenuItem;
        private TextBox txb_XMname;
        private ToolStripSeparator toolStripMenuItem1;
        private Label label15;
        private Label label14;
        private PictureBox picbox;
        private ToolStripMenuItem 条形码ToolStripMenuItem;
        private ToolStripMenuItem 二维码ToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem3;
        private ToolStripMenuItem 自定义项目ToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem2;
        private CheckBox ckb_cross;
        private TextBox txb_crossW;
        private Label label16;
        private Label label17;
        private TextBox txb_crossH;
        private Label label18;
        private Label label19;
        private ComboBox cmb_rowpitch;
        private Label lab_secssed;
        private ComboBox cmb_timeLX;
        private Label label12;
        private Label label21;
        private Label label20;
        private TextBox txb_mbName;
        private ComboBox cmb_price;
        private Label label22;
        private ToolStripMenuItem companyitem;
        private ToolStripSeparator toolStripMenuItem4;
        private ToolStripMenuItem 清空ToolStripMenuItem;
        private ToolStripMenuItem QRDitem;
        private ToolStripMenuItem REDOitem;
        private ToolStripMenuItem WFDitem;
        private ToolStripMenuItem XDDitem;
        private ToolStripMenuItem ZJDitem;
        private Panel panel1;
        private Label lab_dr;
        private TextBox txt_WT;
        private Label lab_update;
        private Button btnDEL;
        private Button btnLeft;
        private Button btnRight;
        private ToolTip toolTip1;
        private MenuStrip msp;
        private ToolStripMenuItem 左对齐ZToolStripMenuItem;
        private ToolStripMenuItem 居中XToolStripMenuItem;
        private ToolStripMenuItem 右对齐CToolStripMenuItem;
        private Label lab_len;
        private ToolStripMenuItem 水平对齐QToolStripMenuItem;
        private GroupBox groupBox2;
        private LinkLabel linkLDT;
        private SaveFileDialog saveFileDialog1;
        private OpenFileDialog openFileDialog1;
        private LinkLabel LinklbMB;
        private CheckBox chkCreateDate;
        private CheckBox chkToothPos;
        private CheckBox chkProduct;
        private CheckBox chkHospital;
        private CheckBox chkPatient;
        private CheckBox chkDoctor;
        private Label label13;
        private Label label23;
        private Label label25;
        private Label label24;
        private ComboBox cboSize;
        private ComboBox cboVersion;
        private CheckBox ckbisprice;
        private ToolStripMenuItem 水平对齐RToolStripMenuItem;
        private ToolStripMenuItem 左对齐QToolStripMenuItem;
        private ToolStripMenuItem 居中WToolStripMenuItem;
        private ToolStripMenuItem 右对齐EToolStripMenuItem;
        private Label labDR;
        private Label labDC;
        private ToolStripMenuItem 同高DToolStripMenuItem;
        private ToolStripMenuItem 同宽FToolStripMenuItem;
        private Label labHelp;
        private CheckBox ckbCard;
        private Label label26;
        private NumericUpDown numericUpDown1;
        private GroupBox kapian;
        private Label label27;
        private RadioButton rdbMaxYear;
        private RadioButton rdbMinYear;
        private RadioButton rdbN;
        private RadioButton rdbNYR;
        private Panel panel2;
        private Panel panel3;
        private Label label28;
        private ComboBox cmbProductSet;
        private NumericUpDown NumProNum;
        private CheckBox ckbPrintDirection;
        private CheckBox chkSendTime;
        private ToolStripMenuItem Hospitalitem;
        private CheckBox chkIsNewLine;
        private Label label29;
        private ComboBox cboCode;
        private GroupBox groupBox3;
        private Label label31;
        private Label label30;
        #endregion

        #region 变量大小转换
        /// <summary>
        /// lab转换成float类型
        /// </summary>
        /// <returns></returns>

        private float[] lAndw()
        {
            // Parses txb_zz, shaped name>first*second, into {first, second}; callers treat element
            // 0 as height and element 1 as width in mm. For "A4>297*210" the split on '>' gives
            // "297*210", then '*' gives 297 and 210. Empty text returns {0, 0}; otherwise the text
            // must contain '>' and '*' with numbers after them, or the indexing or
            // Convert.ToSingle throws.
            float[] zesss = new float[2];
            if (txb_zz.Text.Trim() != null && txb_zz.Text.Trim() != "")
            {
                string Text = txb_zz.Text.Trim();
                string[] zz;
                string[] s;
                zz = Text.Split(Convert.ToChar('>'));
                string zss = zz[1];
                s = zss.Split(Convert.ToChar('*'));
                zesss[0] = Convert.ToSingle(s[0]);
                zesss[1] = Convert.ToSingle(s[1]);
            }

            return zesss;

        }

        #endregion



        #region 选择纸张码货清单 Card码打印



        /// <summary>
        /// Runs when a stored paper size is picked. A template name is required first. With one,
        /// getMbid is called, the paper string is copied into txb_zz, h and w are parsed from it
        /// and the design panel is rebuilt inside pl_sz. The menu strip msp is then centred over
        /// the panel, or pinned left when it is wider.
        /// </summary>
        private void cmd_zz_SelectedIndexChanged(object sender, EventArgs e)
        {
            msp.Visible = true;
            if (txb_mbName.Text.Trim() != "")
            {
                getMbid();
                // Index -1 means nothing is selected and SelectedItem would be null, so the method
                // returns before reading it.
                if (cmd_zz.SelectedIndex == -1)
                {
                    return;
                }
                txb_zz.Text = cmd_zz.SelectedItem.ToString();
                float[] ga = lAndw();
                h = ga[0];
                w = ga[1];
                pl_name = txb_zz.Text.Trim();
                // ChangePanel reconfigures and returns the same panel object each time, so when
                // ISzz says it is already in pl_sz, DelPanel first takes the Panel children out of
                // pl_sz.
                if (!ISzz)
                {
                    pl_sz.Controls.Add(ChangePanel());
                }
                else
                {
                    DelPanel(pl_sz.Controls, txb_zz.Text.Trim());
                    pl_sz.Controls.Add(ChangePanel());
                }
                Size s = msp.Size;
                if (s.Width > panel.Size.Width)
                {
                    msp.Left = 0;
                }
                else
                {
                    // Centring example: a panel 793 px wide and an msp of 400 px give Left = (793
                    // - 400) / 2 = 196 with integer division.
                    msp.Left = (panel.Width - msp.Width) / 2;
                }
                btnLeft.Left = 0;
                // Keeps the right scroll button 17 px in from the panel's right edge, for example
                // at 776 for a 793 px panel.
                btnRight.Left = panel.Width - 17;
            }
            else
            {
                cmb_mb.Focus();
                MessageBox.Show("请选择模板或输入模板名！", "提示");
            }
        }
        #endregion

        #region 窗体Load

        /// <summary>
        /// Order of work: IsIDENTITY and the v_dy check run first, then IsCreatePK and the combo
        /// defaults. After that the settings file is read and the connection string copied, and
        /// only then are the paper and template lists, the DPI and the item menus loaded.
        /// </summary>
        private void FrmPrint_Load(object sender, EventArgs e)
        {
            IsIDENTITY();
            // Counts sysobjects rows named v_dy. Any result other than "1" sends the three named
            // scripts to getsqlcom, and then any IsUpdate rows are converted by DTtoTXT and passed
            // to UPdateTBxm. IsUpdate is queried once for the row count and again for the data.
            // Errors in that step are shown and loading carries on.
            string check = "select count(name) as co from sysobjects where name = 'v_dy'";
            if (CLsql.GetFirst(check) != "1")
            {
                CLsql.getsqlcom("p_print_view");
                CLsql.getsqlcom("p_print_view_mbxm");
                CLsql.getsqlcom("p_print_view_mbzz");
                try
                {
                    if (IsUpdate().Rows.Count > 0)
                    {
                        int IsU = DTtoTXT(IsUpdate());
                        UPdateTBxm(IsU);
                    }
                }
                catch (Exception ds)
                {
                    MessageBox.Show(ds.Message);
                }
            }
            IsCreatePK();
            cmb_price.SelectedItem = "实价";
            cmb_timeLX.Enabled = false;
            cmb_timeLX.SelectedItem = "YYYY-MM-DD";
            // regedit.xml is read from the startup folder, and the static ClassSQL.M_str_sqlcon is
            // then taken from XMLRead.SQLconn_str; the queries further down this method run after
            // this point.
            xmlr.xmlWAndR(System.Windows.Forms.Application.StartupPath + "/regedit.xml");
            ClassSQL.M_str_sqlcon = XMLRead.SQLconn_str;
            cmb_bl.SelectedIndex = 0;
            CLsql.con_open();
            cmb_rowpitch.SelectedItem = "1.5";
            cboCode.SelectedItem = "Code 128";
            try
            {
                ClassSQL.getcon();
                // Fills the paper combo from tb_paper and the template combo from tb_mb; the paper
                // entries must follow name>height*width, since lAndw parses them on selection.
                CLsql.cmbAdd(cmd_zz, "tb_paper", 2);
                CLsql.cmbAdd(cmb_mb, "tb_mb", 1);
                cboSize.SelectedItem = "2";
                cboVersion.SelectedItem = "7";
                Rectangle rect = new Rectangle();
                rect = Screen.GetWorkingArea(this);
                ScreenW = rect.Width;
                ScreenH = rect.Height;
                // If the sample paper "TEST>10*10" is already stored, lab_dr is hidden.
                string strL = "TEST>10*10";
                if (cmd_zz.Items.Contains(strL))
                {
                    lab_dr.Visible = false;
                }
                #region DPI加载 和系统项目加载
                // The DPI string is split on '_', so "96_96" gives DPI_x and DPI_y of 96 each.
                DPI_X_Y = ClassDPI.CDPI.DPI();
                string[] XY;
                XY = DPI_X_Y.Split(Convert.ToChar('_'));
                DPI_x = Convert.ToInt32(XY[0]);
                DPI_y = Convert.ToInt32(XY[1]);
                XZ_W = 25.4 * DPI_x;
                XZ_H = 25.4 * DPI_y;
                SqlDataReader sq;
                // Each row gives column 0 as the menu item's Tag and column 1 as its text, and
                // rows with an empty name are skipped. Names containing 医, or equal to 业务员 or
                // 付款类型, go under Hospitalitem and the rest under QRDitem.
                sq = CLsql.gettable(ClassSQL.select_xm);
                if (sq.HasRows)
                {
                    while (sq.Read())
                    {
                        {
                            if (Convert.ToString(sq[1]) != "" && Convert.ToString(sq[1]) != null)
                            {
                                ToolStripMenuItem ldv = new ToolStripMenuItem();
                                ldv.Tag = sq[0].ToString();
                                ldv.Text = sq[1].ToString();
                                if (sq[1].ToString().IndexOf("医") > -1 || sq[1].ToString() == "业务员" || sq[1].ToString() == "付款类型")
                                {
                                    this.Hospitalitem.DropDown.Items.Add(ldv);
                                }
                                else
                                {
                                    this.QRDitem.DropDown.Items.Add(ldv);
                                }
                            }
                        }
                    }
                    // Both submenus share CMS_right_ItemClicked, which toggles the clicked item on
                    // the panel; the handlers are attached only when the query returned rows.
                    this.Hospitalitem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.CMS_right_ItemClicked);
                    this.QRDitem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.CMS_right_ItemClicked);
                }
                sq.Close();
                CLsql.con_close();
                // Items of type 3 go under REDOitem, type 4 under WFDitem and type 2 under
                // companyitem, each with xmid as Tag and xmname as text and the same click
                // handler. The previous reader is closed, directly or through clos, before the
                // next query.
                sq = CLsql.gettable("select xmid,xmname from tb_xm where lxid='3'");
                if (sq.HasRows)
                {
                    while (sq.Read())
                    {
                        ToolStripMenuItem li = new ToolStripMenuItem();
                        li.Tag = sq[0].ToString();
                        li.Text = sq[1].ToString();
                        this.REDOitem.DropDown.Items.Add(li);
                    }
                    this.REDOitem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.CMS_right_ItemClicked);
                }
                sq.Close(); sq.Dispose(); CLsql.con_close();
                SqlDataReader sq3 = CLsql.gettable("select xmid,xmname from tb_xm where lxid='4'");
                if (sq3.HasRows)
                {
                    while (sq3.Read())
                    {
                        ToolStripMenuItem dd = new ToolStripMenuItem();
                        dd.Tag = sq3[0].ToString();
                        dd.Text = sq3[1].ToString();
                        this.WFDitem.DropDown.Items.Add(dd);
                    }
                    this.WFDitem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.CMS_right_ItemClicked);
                }
                clos(sq3);
                SqlDataReader sq4 = CLsql.gettable("select xmid,xmname from tb_xm where lxid='2'");
                if (sq4.HasRows)
                {
                    while (sq4.Read())
                    {
                        ToolStripMenuItem dg = new ToolStripMenuItem();
                        dg.Tag = sq4[0].ToString();
                        dg.Text = sq4[1].ToString();
                        this.companyitem.DropDown.Items.Add(dg);
                    }
                    companyitem.DropDownItemClicked += new ToolStripItemClickedEventHandler(CMS_right_ItemClicked);
                }
                clos(sq4);
                #endregion
                txb_mbName.Focus();
                cmbProductSet.SelectedIndex = 0;
            }
            catch (SqlException sqlEx)
            {
                MessageBox.Show(sqlEx.Message);
                System.Windows.Forms.Application.Exit();
            }
            finally
            {
                CLsql.con_close();
            }

        }
        #endregion

        #region 141行执行过后  发生增加删除 （菜单类）
        #region 右键菜单 添加项目

        /// <summary>
        /// Toggles a menu item on the panel. If no matching label is there and the item has a
        /// non-empty Tag, a type-1 label named by the Tag is added and the menu item gets the first
        /// image as a mark. Otherwise the image is cleared and the matching label removed, so an
        /// item with an empty Tag always takes the remove branch.
        /// </summary>
        private void CMS_right_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (Addpaneled(panel.Controls, e.ClickedItem.Text.ToString()) && Convert.ToString(e.ClickedItem.Tag) != "")
            {
                panel.Controls.Add(Addpanel(e.ClickedItem.Text.ToString(), 1, e.ClickedItem.Tag.ToString()));
                e.ClickedItem.Image = imglist.Images[0];
                txb_XMname.Text = e.ClickedItem.Text;
            }
            else
            {
                e.ClickedItem.Image = null;
                DelPanel(panel.Controls, e.ClickedItem.Text);
            }

        }
        /// <summary>
        /// Returns false when the collection already holds a Label with this text whose background
        /// is not yellow, and true otherwise; yellow labels never count as matches. The check uses
        /// the runtime type name, so only exact Label instances match, not subclasses.
        /// </summary>
        private bool Addpaneled(Control.ControlCollection Panel, string StrLabOrPic)
        {
            foreach (Control lab in Panel)
            {
                if (lab.GetType().Name == "Label" && lab.BackColor != System.Drawing.Color.Yellow && lab.Text.ToString() == StrLabOrPic)
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Removes each child whose type is exactly Panel, clearing ISzz, and each non-yellow Label
        /// whose text equals tag. On pl_sz this takes out the design panel; on the design panel it
        /// removes an item label.
        /// </summary>
        private void DelPanel(Control.ControlCollection Panel, string tag)
        {
            foreach (Control control in Panel)
            {
                if (control.GetType().Name == "Panel")
                {
                    Panel.Remove(control); ISzz = false;
                }
                else if (control.GetType().Name == "Label" && control.BackColor != System.Drawing.Color.Yellow && control.Text == tag)
                {
                    Panel.Remove(control);
                }
            }
        }
        #region 添加控件
        /// <summary>
        /// Builds a new design element chosen by sty: 1 is an item label, 2 a line, 3 a picture box
        /// and 4 a barcode label, and any other value returns null. Each starts with "0*0" in Tag
        /// and a size string such as "20*20" in Name or AccessibleDescription, depending on the
        /// type.
        /// </summary>
        private Control Addpanel(string StrLabOrPic, int sty, string tag)
        {
            switch (sty)
            {
                case 1:


                    Label labYW = new Label();
                    labYW.Name = tag;
                    labYW.Text = StrLabOrPic;
                    // Multi-line text items get a border and AutoSize off, so their size stays as
                    // set; other items size to their text.
                    if (StrLabOrPic == "备注" || StrLabOrPic == "随单附件" || StrLabOrPic == "外返备注" || StrLabOrPic == "内返原因" ||
                        StrLabOrPic == "医生习惯" || StrLabOrPic == "医院备注" || StrLabOrPic == "上次制作人" || StrLabOrPic == "设计要求" || StrLabOrPic == "发货地址" || StrLabOrPic == "设计图1" || StrLabOrPic == "设计图2")
                    {
                        labYW.BorderStyle = BorderStyle.FixedSingle;
                        labYW.AutoSize = false;
                    }
                    else
                    {
                        labYW.BorderStyle = BorderStyle.None;
                        labYW.AutoSize = true;
                    }
                    labYW.Cursor = System.Windows.Forms.Cursors.Hand;
                    labYW.CreateControl();
                    labYW.Font = new Font("宋体", 9, FontStyle.Regular);
                    labYW.MouseClick += new MouseEventHandler(lab_Y_MouseClick);
                    labYW.MouseDown += new MouseEventHandler(lab_Y_MouseDown);
                    labYW.AccessibleDescription = "20*20";
                    labYW.MouseMove += new MouseEventHandler(lab_Y_MouseMove);
                    labYW.SizeChanged += new EventHandler(lab_Y_SizeChanged);
                    // Reading Handle forces the label's window handle to be created, and its
                    // number is written into txb_othername.
                    txb_othername.Text = labYW.Handle.ToString();
                    labYW.AccessibleName = "元素";
                    labYW.Tag = "0*0";
                    // Two flag characters followed by the date format. The first character is the
                    // new-line flag ('1' means on) and Substring(2) is the format, so
                    // "00YYYY-MM-DD" means no new line and format YYYY-MM-DD.
                    labYW.AccessibleDefaultActionDescription = "00YYYY-MM-DD";
                    return labYW;


                case 2:

                    Label lbLine = new Label();

                    lbLine.BackColor = System.Drawing.Color.Black;
                    lbLine.Name = "20*20";
                    lbLine.Text = "line";
                    lbLine.Tag = "0*0";
                    // For lines the caller's tag goes in AccessibleDescription rather than Name,
                    // and mouse and size events use the peL handlers instead of the label ones.
                    lbLine.AccessibleDescription = tag;
                    lbLine.BorderStyle = BorderStyle.None;
                    lbLine.MouseClick += new MouseEventHandler(lab_Y_MouseClick);
                    lbLine.MouseDown += new MouseEventHandler(peL_MouseDown);
                    lbLine.MouseMove += new MouseEventHandler(peL_MouseMove);
                    lbLine.SizeChanged += new EventHandler(peL_SizeChanged);
                    lbLine.ContextMenuStrip = CMS_DEL;
                    lbLine.Size = new Size(100, 5);
                    lbLine.AccessibleName = "线条";
                    lbLine.AccessibleDefaultActionDescription = "00YYYY-MM-DD";
                    return lbLine;
                case 3:
                    PictureBox peItem = new PictureBox();
                    peItem.BackColor = Color.Transparent;
                    peItem.Tag = "0*0";
                    peItem.AccessibleDescription = "20*20";
                    // Pictures keep the tag in AccessibleName and have an empty Name.
                    peItem.AccessibleName = tag;
                    peItem.Name = "";
                    peItem.BorderStyle = BorderStyle.FixedSingle;
                    peItem.MouseClick += new MouseEventHandler(pbE_MouseClick);
                    peItem.MouseDown += new MouseEventHandler(pbE_MouseDown);
                    peItem.MouseMove += new MouseEventHandler(pbE_MouseMove);
                    peItem.SizeChanged += new System.EventHandler(pbE_SizeChange);
                    peItem.ContextMenuStrip = CMS_DEL;
                    return peItem;
                case 4:
                    Label labB = new Label();
                    labB.Name = "10*30";
                    labB.Tag = "0*0";
                    labB.Text = BarcodeText;
                    // Barcode labels show BarcodeText in a font named "Code 128" at 12 pt bold; if
                    // no such family is installed, the Font constructor falls back to a default
                    // family.
                    Font fontBarcode128 = new Font("Code 128", 12, FontStyle.Bold);
                    labB.Font = fontBarcode128;
                    labB.BorderStyle = BorderStyle.FixedSingle;
                    labB.MouseClick += new MouseEventHandler(lab_Y_MouseClick);
                    labB.MouseDown += new MouseEventHandler(peL_MouseDown);
                    labB.MouseMove += new MouseEventHandler(peL_MouseMove);
                    labB.SizeChanged += new EventHandler(peL_SizeChanged);
                    labB.ContextMenuStrip = CMS_DEL;
                    labB.AccessibleName = "Code 128";
                    labB.AccessibleDefaultActionDescription = "00YYYY-MM-DD";
                    return labB;
                default:
                    return null;
            }
        }

        #endregion
        #endregion
        #endregion

        #region 标签点击事件  改变字体传递
        //标签控件点击事件
        private void lab_Y_MouseDown(object sender, MouseEventArgs e)
        {
            // The cast assumes only Label controls use this handler, as Addpanel wires it for
            // type-1 labels.
            Label senderLab = (Label)sender;
            cmb_zt.Enabled = true; cmb_ztsize.Enabled = true;
            ckb_jc.Enabled = true;
            ckb_xhx.Enabled = true;
            cmb_timeLX.Enabled = false;
            txt_WT.Focus();
            if (e.Button == MouseButtons.Left)
            {
                txb_othername.Text = senderLab.Text;
                txb_XMname.Text = senderLab.Text;
                // Only labels whose text contains 时间 or 日期 enable the date-format combo, which is
                // loaded from the part of AccessibleDefaultActionDescription after the two flag
                // characters; all other labels reset it to YYYY-MM-DD.
                if (senderLab.Text.IndexOf("时间") > -1 || senderLab.Text.IndexOf("日期") > -1)
                {
                    cmb_timeLX.Enabled = true;
                    if (senderLab.AccessibleDefaultActionDescription == null)
                    {
                        cmb_timeLX.SelectedItem = "YYYY-MM-DD";
                    }
                    else
                    {
                        cmb_timeLX.SelectedItem = senderLab.AccessibleDefaultActionDescription.Substring(2);
                    }
                }
                else
                {
                    cmb_timeLX.SelectedItem = "YYYY-MM-DD";
                }
                // For names in IsNewLineItem, a first flag character of "1" ticks chkIsNewLine,
                // and any other character clears it.
                if (Array.IndexOf(IsNewLineItem, senderLab.Text) > -1)
                {
                    chkIsNewLine.Visible = true;
                    if (senderLab.AccessibleDefaultActionDescription.Substring(0, 1) == "1")
                    {
                        chkIsNewLine.Checked = true;
                    }
                    else
                    {
                        chkIsNewLine.Checked = false;
                    }
                }
                else
                {
                    chkIsNewLine.Visible = false;
                }
                // linename records the position as "Top*Left", for example "40*25" for Top 40 and
                // Left 25.
                linename = senderLab.Top.ToString() + "*" + senderLab.Left.ToString();
                if (senderLab.Name != "" && senderLab.Name != null)
                {
                    // The label's Name holds the item's xmid from the menu Tag, or a value from
                    // 100000 upward for custom items. It must be numeric or Convert.ToInt32
                    // throws.
                    label_name_selected = Convert.ToInt32(senderLab.Name);
                }
                // Only the four exact combinations of Bold and Underline are matched. A style that
                // also has Italic or Strikeout matches no case and leaves both checkboxes
                // unchanged.
                System.Drawing.FontStyle ss = senderLab.Font.Style;
                switch (ss)
                {
                    //通过取得的字体类型 来匹配对应的选择项目
                    case System.Drawing.FontStyle.Bold:
                        ckbchecked = false;
                        ckb_jc.Checked = true;
                        ckb_xhx.Checked = false;
                        break;
                    case System.Drawing.FontStyle.Underline:
                        ckbchecked = false;
                        ckb_xhx.Checked = true;
                        ckb_jc.Checked = false;
                        break;
                    case System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline:
                        ckbchecked = false;
                        ckb_xhx.Checked = true;
                        ckb_jc.Checked = true;
                        break;
                    case System.Drawing.FontStyle.Regular:
                        ckbchecked = false;
                        ckb_jc.Checked = false;
                        ckb_xhx.Checked = false;
                        break;
                }
                cmb_zt.SelectedItem = senderLab.Font.FontFamily.Name;
                // Convert.ToInt32 rounds half to even, so a 10.5 pt font selects "10" and 11.5
                // selects "12".
                cmb_ztsize.SelectedItem = Convert.ToInt32(senderLab.Font.Size) + "";
                ckbchecked = true;
                // txb_othername shows AccessibleName, except for labels whose AccessibleName is
                // 自定义, which show their own text; txb_name_KeyPress later writes the edited value
                // back.
                if (senderLab.AccessibleName != "自定义")
                {
                    txb_othername.Text = senderLab.AccessibleName;
                }
                else
                {
                    txb_othername.Text = senderLab.Text;
                }
            }
            // The pick box is attached on every button press, not only the left one.
            pb.WireControl(senderLab);

        }



        #endregion

        #region 输入的纸张大小
        /// <summary>
        /// Enter (char 13) in the paper box defines a paper size typed as name&gt;height*width in
        /// mm, and a template name is required. Height must be 0 to 1000 and width 0 to 800. After
        /// confirmation, the size is inserted into tb_paper if its string is new, and in either
        /// case the design panel is rebuilt.
        /// </summary>
        private void txb_zz_KeyPress(object sender, KeyPressEventArgs e)
        {

            #region 纸张自定义输入
            try
            {
                if (Convert.ToInt32(e.KeyChar) == 13)
                {
                    if (txb_zz.Text.Trim() != "" &&
                        txb_mbName.Text != ""
                         )
                    {
                        string Text = txb_zz.Text.Trim();
                        string[] zz;
                        string[] s;
                        zz = Text.Split(Convert.ToChar('>'));
                        if (zz.Length == 2)
                        {
                            // Here pl_name gets only the size part, for example "210*148" from
                            // "A5>210*148".
                            pl_name = zz[1];
                            string zss = zz[1];
                            s = zss.Split(Convert.ToChar('*'));
                            // With other than exactly one '*' nothing happens; non-numeric parts
                            // show the format message.
                            if (s.Length == 2)
                            {
                                if (System.Single.TryParse(s[0], out h1) && System.Single.TryParse(s[1], out w1))
                                {
                                    // Example: "A5>210*148" gives h1 = 210 and w1 = 148, inside
                                    // both ranges, while "X>1200*100" fails the height limit.
                                    if (h1 >= 0 && h1 <= 1000 && w1 >= 0 && w1 <= 800)
                                    {
                                        getMbid();
                                        DialogResult dialogResult = MessageBox.Show("确定设置纸张大小?" + "\n" + txb_zz.Text.Trim(), "纸张设置", MessageBoxButtons.OKCancel);
                                        if (dialogResult == DialogResult.OK)
                                        {
                                            // Quotes are doubled before the name is placed in the
                                            // SQL text. Only whether a row exists is used, and the
                                            // reader is closed before any further command.
                                            SqlDataReader sqlDataReader = CLsql.gettable("select * from tb_paper where zzname='" + txb_zz.Text.Trim().Replace("'", "''") + "'");
                                            bool known = sqlDataReader.Read();
                                            clos(sqlDataReader);
                                            if (!known)
                                            {
                                                cmd_zz.Items.Add(txb_zz.Text.Trim());
                                                // Width w1 goes into zsizew and height h1 into
                                                // zsizeh, the reverse of the order in the typed
                                                // string.
                                                CLsql.getsqlcom("insert into tb_paper (zzname,zsizew,zsizeh) values ('" + txb_zz.Text.Trim().Replace("'", "''") + "','" + w1 + "','" + h1 + "')");
                                                if (!ISzz)
                                                {
                                                    pl_sz.Controls.Add(ChangePanel());
                                                }
                                                else
                                                {
                                                    DelPanel(pl_sz.Controls, txb_zz.Text.Trim());
                                                    pl_sz.Controls.Add(ChangePanel());
                                                }
                                            }
                                            else
                                            {
                                                if (!ISzz)
                                                {
                                                    pl_sz.Controls.Add(ChangePanel());
                                                }
                                                else
                                                {
                                                    DelPanel(pl_sz.Controls, txb_zz.Text.Trim());
                                                    pl_sz.Controls.Add(ChangePanel());
                                                }
                                            }
                                        }
                                        // The menu strip is shown and centred even when the dialog
                                        // is cancelled.
                                        msp.Visible = true;
                                        if (msp.Size.Width > panel.Size.Width)
                                        {
                                            msp.Left = 0;
                                        }
                                        else
                                        {
                                            msp.Left = (panel.Width - msp.Width) / 2;
                                        }
                                    }
                                    else
                                    {
                                        MessageBox.Show("请输入有效数字，高度小于1000mm宽度小于800mm");
                                    }
                                }
                                else
                                {
                                    MessageBox.Show("请输入（名称>高度mm*宽度mm）！");
                                }
                            }
                        }
                        else
                        {
                            cmb_mb.Focus();
                            MessageBox.Show("请按照制定格式自定义纸张", "提示");
                            return;
                        }
                    }

                }

            }
            catch (SqlException SqlEx)
            {
                // Only SqlException is caught here.
                MessageBox.Show(SqlEx.Message);
            }
            #endregion
        }


        #endregion

        private void txb_zz_TextChanged(object sender, EventArgs e)
        {

        }

        #region 纸张改变 从窗口获取的卡片大小  纸张长宽认为是 高度 和宽度
        /// <summary>
        /// Reuses the form's single panel field rather than creating one. It re-parses h and w from
        /// txb_zz, converts them to pixels with WidthAndHeight(1), sets the size, look, right-click
        /// menu and names, marks ISzz and returns the panel for the caller to add to pl_sz.
        /// Example: 297 x 210 mm at 96 DPI and MR_bl 1 gives 793 x 1122 px after the int casts
        /// truncate.
        /// </summary>
        private Panel ChangePanel()
        {
            float[] ga = lAndw();
            h = ga[0];
            w = ga[1];
            panel.BackColor = Color.White;
            double[] panW = WidthAndHeight(1);
            panel.Top = 28;
            panel.BorderStyle = BorderStyle.Fixed3D;
            panel.Size = new Size((int)panW[0], (int)panW[1]);
            // Tag keeps the full paper string and Name the value in pl_name.
            panel.Tag = txb_zz.Text.Trim();
            panel.CreateControl();
            panel.ContextMenuStrip = CMS_right;
            panel.Name = pl_name;
            ISzz = true;
            return panel;
        }
        #endregion



        private void btn_YL_Click(object sender, EventArgs e)
        {
        }

        #region 像素转成MM 按倍拉伸 设计得时候*倍数 增回来要除以倍数 字体拉伸的时候特殊处理

        /// <summary>
        /// Converts a width in mm to pixels at scale MR_bl and the horizontal DPI, as case 1 of
        /// WidthAndHeight does; for example, 10 mm at 96 DPI and scale 1 gives about 37.8.
        /// </summary>
        public static double InterFaceWUnit(int w)//接口的像素换算
        {
            return w * MR_bl * DPI_x / 25.4;//设定取 mm为算值 不用看像素
        }
        /// <summary>
        /// Same conversion for a height, using DPI_y.
        /// </summary>
        public static double InterFaceHUnit(int h)//接口的像素换算
        {
            return h * MR_bl * DPI_y / 25.4;//设定取 mm为算值 不用看像素
        }
        /// <summary>
        /// MM换算像素
        /// </summary>
        /// <param name="i">untt =1 </param>
        /// <returns></returns>
        public static double[] WidthAndHeight(int i)
        {
            // Converts the shared w and h. Case 1 turns mm into pixels scaled by MR_bl, case 2
            // turns pixels back into mm and divides out the scale, and case 3 turns pixels into mm
            // and multiplies by the scale. Any other value returns {0, 0}. Element 0 is the width
            // and element 1 the height; for example, 793 px at 96 DPI and scale 1 in case 2 gives
            // about 209.8 mm.
            double[] df = new double[2];
            switch (i)
            {
                case 1:
                    df[0] = w * MR_bl * DPI_x / 25.4;
                    df[1] = h * MR_bl * DPI_y / 25.4;
                    return df;
                case 2:
                    df[0] = w / MR_bl * (25.4 / DPI_x);
                    df[1] = h / MR_bl * (25.4 / DPI_y);
                    return df;
                case 3:
                    df[0] = w / DPI_x * 25.4 * MR_bl;
                    df[1] = h / DPI_y * 25.4 * MR_bl;
                    return df;
                default:
                    return df;

            }
        }




        #endregion

        /// <summary>
        /// Enter in the name box renames the selected element, found by comparing each control's
        /// Name with label_name_selected from the last label click. The first match ends the loop,
        /// and if none matches nothing changes.
        /// </summary>
        private void txb_name_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (txb_XMname.Text != "" && txb_othername.Text != "" && Convert.ToInt32(e.KeyChar) == 13)
            {
                foreach (Control control in panel.Controls)
                {
                    // The selected item is the control named label_name_selected. Custom items
                    // (Name 100000 upward) get the text itself; other items only AccessibleName.
                    if (label_name_selected >= 100000 && control.Name == label_name_selected + "")
                    {
                        control.Text = txb_othername.Text.Trim();
                        break;
                    }
                    else if (control.Name == label_name_selected + "")
                    {
                        control.AccessibleName = txb_othername.Text.Trim();
                        break;
                    }
                }
            }
        }



     

    }
}
