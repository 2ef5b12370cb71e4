using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Drawing.Imaging;

namespace SydeDex
{
    public partial class FrmPrint : Form
    {
        /// <summary>
        /// Builds every control and wires its handlers, with layout suspended until the end.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmPrint));
            this.cmd_zz = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txb_othername = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmb_mb = new System.Windows.Forms.ComboBox();
            this.btn_save = new System.Windows.Forms.Button();
            this.label4 = new System.Windows.Forms.Label();
            this.lab_X = new System.Windows.Forms.Label();
            this.lab_Y = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.CMS_right = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.添加水平直线ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.添加矩形ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.条形码ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.二维码ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem3 = new System.Windows.Forms.ToolStripSeparator();
            this.自定义项目ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripSeparator();
            this.companyitem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem4 = new System.Windows.Forms.ToolStripSeparator();
            this.QRDitem = new System.Windows.Forms.ToolStripMenuItem();
            this.Hospitalitem = new System.Windows.Forms.ToolStripMenuItem();
            this.REDOitem = new System.Windows.Forms.ToolStripMenuItem();
            this.WFDitem = new System.Windows.Forms.ToolStripMenuItem();
            this.XDDitem = new System.Windows.Forms.ToolStripMenuItem();
            this.ZJDitem = new System.Windows.Forms.ToolStripMenuItem();
            this.txb_zz = new System.Windows.Forms.TextBox();
            this.cmb_zt = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.ckb_jc = new System.Windows.Forms.CheckBox();
            this.label7 = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.label31 = new System.Windows.Forms.Label();
            this.label30 = new System.Windows.Forms.Label();
            this.cboCode = new System.Windows.Forms.ComboBox();
            this.label29 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.txb_crossW = new System.Windows.Forms.TextBox();
            this.txb_crossH = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.chkIsNewLine = new System.Windows.Forms.CheckBox();
            this.label23 = new System.Windows.Forms.Label();
            this.label25 = new System.Windows.Forms.Label();
            this.label24 = new System.Windows.Forms.Label();
            this.cmb_timeLX = new System.Windows.Forms.ComboBox();
            this.label12 = new System.Windows.Forms.Label();
            this.cboSize = new System.Windows.Forms.ComboBox();
            this.cboVersion = new System.Windows.Forms.ComboBox();
            this.lab_len = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.label20 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.txb_XMname = new System.Windows.Forms.TextBox();
            this.ckb_xhx = new System.Windows.Forms.CheckBox();
            this.lab_ztTest = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.cmb_ztsize = new System.Windows.Forms.ComboBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txb_lineL = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.txb_width = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.chkCreateDate = new System.Windows.Forms.CheckBox();
            this.chkToothPos = new System.Windows.Forms.CheckBox();
            this.chkProduct = new System.Windows.Forms.CheckBox();
            this.chkHospital = new System.Windows.Forms.CheckBox();
            this.chkPatient = new System.Windows.Forms.CheckBox();
            this.chkDoctor = new System.Windows.Forms.CheckBox();
            this.cmb_price = new System.Windows.Forms.ComboBox();
            this.label22 = new System.Windows.Forms.Label();
            this.cmb_rowpitch = new System.Windows.Forms.ComboBox();
            this.label19 = new System.Windows.Forms.Label();
            this.ckb_cross = new System.Windows.Forms.CheckBox();
            this.imglist = new System.Windows.Forms.ImageList(this.components);
            this.PrintPD = new System.Windows.Forms.PrintPreviewDialog();
            this.PrintD = new System.Drawing.Printing.PrintDocument();
            this.btn_YL = new System.Windows.Forms.Button();
            this.cmb_bl = new System.Windows.Forms.ComboBox();
            this.label10 = new System.Windows.Forms.Label();
            this.CMS_DEL = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.删除ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.复制ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.清空ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.lab_secssed = new System.Windows.Forms.Label();
            this.txb_mbName = new System.Windows.Forms.TextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.kapian = new System.Windows.Forms.GroupBox();
            this.NumProNum = new System.Windows.Forms.NumericUpDown();
            this.cmbProductSet = new System.Windows.Forms.ComboBox();
            this.label28 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.rdbNYR = new System.Windows.Forms.RadioButton();
            this.rdbN = new System.Windows.Forms.RadioButton();
            this.panel3 = new System.Windows.Forms.Panel();
            this.rdbMaxYear = new System.Windows.Forms.RadioButton();
            this.rdbMinYear = new System.Windows.Forms.RadioButton();
            this.label27 = new System.Windows.Forms.Label();
            this.chkSendTime = new System.Windows.Forms.CheckBox();
            this.numericUpDown1 = new System.Windows.Forms.NumericUpDown();
            this.label26 = new System.Windows.Forms.Label();
            this.ckbCard = new System.Windows.Forms.CheckBox();
            this.labHelp = new System.Windows.Forms.Label();
            this.labDC = new System.Windows.Forms.Label();
            this.labDR = new System.Windows.Forms.Label();
            this.LinklbMB = new System.Windows.Forms.LinkLabel();
            this.linkLDT = new System.Windows.Forms.LinkLabel();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.ckbisprice = new System.Windows.Forms.CheckBox();
            this.picbox = new System.Windows.Forms.PictureBox();
            this.btnDEL = new System.Windows.Forms.Button();
            this.lab_update = new System.Windows.Forms.Label();
            this.lab_dr = new System.Windows.Forms.Label();
            this.txt_WT = new System.Windows.Forms.TextBox();
            this.ckbPrintDirection = new System.Windows.Forms.CheckBox();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.msp = new System.Windows.Forms.MenuStrip();
            this.左对齐QToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.居中WToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.右对齐EToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.水平对齐RToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.同高DToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.同宽FToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.pl_sz = new System.Windows.Forms.Panel();
            this.btnLeft = new System.Windows.Forms.Button();
            this.btnRight = new System.Windows.Forms.Button();
            this.左对齐ZToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.居中XToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.右对齐CToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.水平对齐QToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CMS_right.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.CMS_DEL.SuspendLayout();
            this.panel1.SuspendLayout();
            this.kapian.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.NumProNum)).BeginInit();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDown1)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picbox)).BeginInit();
            this.msp.SuspendLayout();
            this.pl_sz.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmd_zz
            // 
            this.cmd_zz.FormattingEnabled = true;
            this.cmd_zz.Location = new System.Drawing.Point(68, 42);
            this.cmd_zz.Name = "cmd_zz";
            this.cmd_zz.Size = new System.Drawing.Size(143, 20);
            this.cmd_zz.TabIndex = 100;
            this.cmd_zz.SelectedIndexChanged += new System.EventHandler(this.cmd_zz_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(23, 45);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(29, 12);
            this.label1.TabIndex = 1;
            this.label1.Text = "纸张";
            // 
            // txb_othername
            // 
            this.txb_othername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txb_othername.Location = new System.Drawing.Point(170, 34);
            this.txb_othername.MaxLength = 30;
            this.txb_othername.Multiline = true;
            this.txb_othername.Name = "txb_othername";
            this.txb_othername.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txb_othername.Size = new System.Drawing.Size(74, 28);
            this.txb_othername.TabIndex = 2;
            this.txb_othername.TextChanged += new System.EventHandler(this.txb_name_TextChanged);
            this.txb_othername.Leave += new System.EventHandler(this.txb_othername_Leave);
            this.txb_othername.MouseDown += new System.Windows.Forms.MouseEventHandler(this.txb_othername_MouseDown);
            this.txb_othername.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txb_name_KeyPress);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(8, 44);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(65, 12);
            this.label2.TabIndex = 4;
            this.label2.Text = "显示名称：";
            // 
            // cmb_mb
            // 
            this.cmb_mb.FormattingEnabled = true;
            this.cmb_mb.Location = new System.Drawing.Point(68, 5);
            this.cmb_mb.Name = "cmb_mb";
            this.cmb_mb.Size = new System.Drawing.Size(143, 20);
            this.cmb_mb.TabIndex = 6;
            this.cmb_mb.SelectionChangeCommitted += new System.EventHandler(this.cmb_mb_SelectionChangeCommitted);
            this.cmb_mb.SelectedIndexChanged += new System.EventHandler(this.cmb_mb_SelectedIndexChanged);
            this.cmb_mb.Leave += new System.EventHandler(this.cmb_mb_Leave);
            this.cmb_mb.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cmb_mb_KeyPress);
            this.cmb_mb.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cmb_mb_KeyDown);
            // 
            // btn_save
            // 
            this.btn_save.Location = new System.Drawing.Point(25, 570);
            this.btn_save.Name = "btn_save";
            this.btn_save.Size = new System.Drawing.Size(75, 31);
            this.btn_save.TabIndex = 7;
            this.btn_save.Text = "保存(&S)";
            this.btn_save.UseVisualStyleBackColor = true;
            this.btn_save.Click += new System.EventHandler(this.btn_save_Click);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Cursor = System.Windows.Forms.Cursors.Hand;
            this.label4.Location = new System.Drawing.Point(23, 8);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(41, 12);
            this.label4.TabIndex = 8;
            this.label4.Text = "模板名";
            // 
            // lab_X
            // 
            this.lab_X.AutoSize = true;
            this.lab_X.Location = new System.Drawing.Point(70, 131);
            this.lab_X.Name = "lab_X";
            this.lab_X.Size = new System.Drawing.Size(17, 12);
            this.lab_X.TabIndex = 9;
            this.lab_X.Text = "mm";
            // 
            // lab_Y
            // 
            this.lab_Y.AutoSize = true;
            this.lab_Y.Location = new System.Drawing.Point(175, 131);
            this.lab_Y.Name = "lab_Y";
            this.lab_Y.Size = new System.Drawing.Size(17, 12);
            this.lab_Y.TabIndex = 10;
            this.lab_Y.Text = "mm";
            this.lab_Y.MouseMove += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseMove);
            this.lab_Y.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lab_Y_MouseClick);
            this.lab_Y.SizeChanged += new System.EventHandler(this.lab_Y_SizeChanged);
            // 
            // label5
            // 
            this.label5.ForeColor = System.Drawing.Color.Red;
            this.label5.Location = new System.Drawing.Point(8, 67);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(214, 24);
            this.label5.TabIndex = 12;
            this.label5.Text = "自定义纸张时请按照（名称>高度*宽度(mm)）输入数字 例:A4>297*210";
            // 
            // CMS_right
            // 
            this.CMS_right.Font = new System.Drawing.Font("宋体", 9F);
            this.CMS_right.ImageScalingSize = new System.Drawing.Size(10, 10);
            this.CMS_right.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.添加水平直线ToolStripMenuItem,
            this.添加矩形ToolStripMenuItem,
            this.toolStripMenuItem1,
            this.条形码ToolStripMenuItem,
            this.二维码ToolStripMenuItem,
            this.toolStripMenuItem3,
            this.自定义项目ToolStripMenuItem,
            this.toolStripMenuItem2,
            this.companyitem,
            this.QRDitem,
            this.Hospitalitem,
            this.REDOitem,
            this.WFDitem,
            this.XDDitem,
            this.ZJDitem});
            this.CMS_right.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow;
            this.CMS_right.MaximumSize = new System.Drawing.Size(0, 10000);
            this.CMS_right.Name = "CMS_right";
            this.CMS_right.Size = new System.Drawing.Size(137, 286);
            this.CMS_right.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.CMS_right_ItemClicked);
            // 
            // 添加水平直线ToolStripMenuItem
            // 
            this.添加水平直线ToolStripMenuItem.Name = "添加水平直线ToolStripMenuItem";
            this.添加水平直线ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.添加水平直线ToolStripMenuItem.Text = "添加直线(&L)";
            this.添加水平直线ToolStripMenuItem.Click += new System.EventHandler(this.添加水平直线ToolStripMenuItem_Click);
            // 
            // 添加矩形ToolStripMenuItem
            // 
            this.添加矩形ToolStripMenuItem.Name = "添加矩形ToolStripMenuItem";
            this.添加矩形ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.添加矩形ToolStripMenuItem.Text = "添加矩形(&R)";
            this.添加矩形ToolStripMenuItem.Click += new System.EventHandler(this.添加矩形ToolStripMenuItem_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(133, 6);
            // 
            // 条形码ToolStripMenuItem
            // 
            this.条形码ToolStripMenuItem.Name = "条形码ToolStripMenuItem";
            this.条形码ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.条形码ToolStripMenuItem.Text = "一维码(&B)";
            this.条形码ToolStripMenuItem.Click += new System.EventHandler(this.条形码ToolStripMenuItem_Click);
            // 
            // 二维码ToolStripMenuItem
            // 
            this.二维码ToolStripMenuItem.Name = "二维码ToolStripMenuItem";
            this.二维码ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.二维码ToolStripMenuItem.Text = "二维码(&T)";
            this.二维码ToolStripMenuItem.Click += new System.EventHandler(this.二维码ToolStripMenuItem_Click);
            // 
            // toolStripMenuItem3
            // 
            this.toolStripMenuItem3.Name = "toolStripMenuItem3";
            this.toolStripMenuItem3.Size = new System.Drawing.Size(133, 6);
            // 
            // 自定义项目ToolStripMenuItem
            // 
            this.自定义项目ToolStripMenuItem.Name = "自定义项目ToolStripMenuItem";
            this.自定义项目ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.自定义项目ToolStripMenuItem.Text = "自定义项目";
            this.自定义项目ToolStripMenuItem.Click += new System.EventHandler(this.自定义项目ToolStripMenuItem_Click);
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(133, 6);
            // 
            // companyitem
            // 
            this.companyitem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItem4});
            this.companyitem.Name = "companyitem";
            this.companyitem.Size = new System.Drawing.Size(136, 22);
            this.companyitem.Text = "基本信息";
            this.companyitem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.companyitem_DropDownItemClicked);
            // 
            // toolStripMenuItem4
            // 
            this.toolStripMenuItem4.Name = "toolStripMenuItem4";
            this.toolStripMenuItem4.Size = new System.Drawing.Size(57, 6);
            this.toolStripMenuItem4.Click += new System.EventHandler(this.toolStripMenuItem4_Click);
            // 
            // QRDitem
            // 
            this.QRDitem.Name = "QRDitem";
            this.QRDitem.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded;
            this.QRDitem.Size = new System.Drawing.Size(136, 22);
            this.QRDitem.Text = "订单信息";
            // 
            // Hospitalitem
            // 
            this.Hospitalitem.Name = "Hospitalitem";
            this.Hospitalitem.Size = new System.Drawing.Size(136, 22);
            this.Hospitalitem.Text = "医院信息";
            // 
            // REDOitem
            // 
            this.REDOitem.Name = "REDOitem";
            this.REDOitem.Size = new System.Drawing.Size(136, 22);
            this.REDOitem.Text = "内返单信息";
            // 
            // WFDitem
            // 
            this.WFDitem.Name = "WFDitem";
            this.WFDitem.Size = new System.Drawing.Size(136, 22);
            this.WFDitem.Text = "外返单信息";
            // 
            // XDDitem
            // 
            this.XDDitem.Name = "XDDitem";
            this.XDDitem.Size = new System.Drawing.Size(136, 22);
            this.XDDitem.Text = "消毒单信息";
            // 
            // ZJDitem
            // 
            this.ZJDitem.Name = "ZJDitem";
            this.ZJDitem.Size = new System.Drawing.Size(136, 22);
            this.ZJDitem.Text = "质检单信息";
            // 
            // txb_zz
            // 
            this.txb_zz.Location = new System.Drawing.Point(68, 41);
            this.txb_zz.Name = "txb_zz";
            this.txb_zz.Size = new System.Drawing.Size(125, 21);
            this.txb_zz.TabIndex = 14;
            this.toolTip1.SetToolTip(this.txb_zz, "设置纸张时请使用进纸方向设置宽高");
            this.txb_zz.TextChanged += new System.EventHandler(this.txb_zz_TextChanged);
            this.txb_zz.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txb_zz_KeyPress);
            // 
            // cmb_zt
            // 
            this.cmb_zt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_zt.FormattingEnabled = true;
            this.cmb_zt.Items.AddRange(new object[] {
            "宋体",
            "黑体",
            "华文中宋",
            "华文仿宋",
            "华文彩云",
            "华文新魏",
            "华文楷体",
            "华文行楷",
            "楷体_GB2312",
            "仿宋_GB2312",
            "微软雅黑",
            "Code 128"});
            this.cmb_zt.Location = new System.Drawing.Point(48, 65);
            this.cmb_zt.Name = "cmb_zt";
            this.cmb_zt.Size = new System.Drawing.Size(70, 20);
            this.cmb_zt.TabIndex = 16;
            this.cmb_zt.SelectedIndexChanged += new System.EventHandler(this.cmb_zt_SelectedIndexChanged);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(13, 68);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(41, 12);
            this.label6.TabIndex = 17;
            this.label6.Text = "字体：";
            // 
            // ckb_jc
            // 
            this.ckb_jc.AutoSize = true;
            this.ckb_jc.Location = new System.Drawing.Point(16, 85);
            this.ckb_jc.Name = "ckb_jc";
            this.ckb_jc.Size = new System.Drawing.Size(48, 16);
            this.ckb_jc.TabIndex = 18;
            this.ckb_jc.Text = "加粗";
            this.ckb_jc.UseVisualStyleBackColor = true;
            this.ckb_jc.CheckedChanged += new System.EventHandler(this.ckb_jc_CheckedChanged);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(60, 104);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(29, 12);
            this.label7.TabIndex = 21;
            this.label7.Text = "宽度";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.groupBox3);
            this.groupBox1.Controls.Add(this.chkIsNewLine);
            this.groupBox1.Controls.Add(this.label23);
            this.groupBox1.Controls.Add(this.label25);
            this.groupBox1.Controls.Add(this.label24);
            this.groupBox1.Controls.Add(this.cmb_timeLX);
            this.groupBox1.Controls.Add(this.label12);
            this.groupBox1.Controls.Add(this.cboSize);
            this.groupBox1.Controls.Add(this.cboVersion);
            this.groupBox1.Controls.Add(this.cmb_zt);
            this.groupBox1.Controls.Add(this.txb_othername);
            this.groupBox1.Controls.Add(this.lab_len);
            this.groupBox1.Controls.Add(this.label21);
            this.groupBox1.Controls.Add(this.label20);
            this.groupBox1.Controls.Add(this.label15);
            this.groupBox1.Controls.Add(this.label14);
            this.groupBox1.Controls.Add(this.txb_XMname);
            this.groupBox1.Controls.Add(this.ckb_xhx);
            this.groupBox1.Controls.Add(this.lab_ztTest);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.cmb_ztsize);
            this.groupBox1.Controls.Add(this.label11);
            this.groupBox1.Controls.Add(this.txb_lineL);
            this.groupBox1.Controls.Add(this.label9);
            this.groupBox1.Controls.Add(this.txb_width);
            this.groupBox1.Controls.Add(this.label8);
            this.groupBox1.Controls.Add(this.ckb_jc);
            this.groupBox1.Controls.Add(this.lab_X);
            this.groupBox1.Controls.Add(this.label6);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label7);
            this.groupBox1.Controls.Add(this.lab_Y);
            this.groupBox1.Location = new System.Drawing.Point(21, 179);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(255, 274);
            this.groupBox1.TabIndex = 23;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "新建项目属性";
            this.groupBox1.Enter += new System.EventHandler(this.groupBox1_Enter);
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.label31);
            this.groupBox3.Controls.Add(this.label30);
            this.groupBox3.Controls.Add(this.cboCode);
            this.groupBox3.Controls.Add(this.label29);
            this.groupBox3.Controls.Add(this.label16);
            this.groupBox3.Controls.Add(this.txb_crossW);
            this.groupBox3.Controls.Add(this.txb_crossH);
            this.groupBox3.Controls.Add(this.label17);
            this.groupBox3.Controls.Add(this.label18);
            this.groupBox3.Location = new System.Drawing.Point(6, 153);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(243, 64);
            this.groupBox3.TabIndex = 62;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "条形码";
            // 
            // label31
            // 
            this.label31.AutoSize = true;
            this.label31.Location = new System.Drawing.Point(198, 19);
            this.label31.Name = "label31";
            this.label31.Size = new System.Drawing.Size(17, 12);
            this.label31.TabIndex = 63;
            this.label31.Text = "mm";
            // 
            // label30
            // 
            this.label30.AutoSize = true;
            this.label30.Location = new System.Drawing.Point(107, 18);
            this.label30.Name = "label30";
            this.label30.Size = new System.Drawing.Size(17, 12);
            this.label30.TabIndex = 62;
            this.label30.Text = "mm";
            // 
            // cboCode
            // 
            this.cboCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCode.FormattingEnabled = true;
            this.cboCode.Items.AddRange(new object[] {
            "Code 128",
            "Code 93",
            "Code 39"});
            this.cboCode.Location = new System.Drawing.Point(56, 40);
            this.cboCode.Name = "cboCode";
            this.cboCode.Size = new System.Drawing.Size(72, 20);
            this.cboCode.TabIndex = 60;
            this.cboCode.SelectedIndexChanged += new System.EventHandler(this.cboCode_SelectedIndexChanged);
            // 
            // label29
            // 
            this.label29.AutoSize = true;
            this.label29.Location = new System.Drawing.Point(3, 44);
            this.label29.Name = "label29";
            this.label29.Size = new System.Drawing.Size(53, 12);
            this.label29.TabIndex = 61;
            this.label29.Text = "编码格式";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(3, 18);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(65, 12);
            this.label16.TabIndex = 42;
            this.label16.Text = "条形码高度";
            // 
            // txb_crossW
            // 
            this.txb_crossW.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txb_crossW.Location = new System.Drawing.Point(162, 14);
            this.txb_crossW.MaxLength = 3;
            this.txb_crossW.Name = "txb_crossW";
            this.txb_crossW.Size = new System.Drawing.Size(31, 21);
            this.txb_crossW.TabIndex = 43;
            this.txb_crossW.Text = "20";
            this.txb_crossW.TextChanged += new System.EventHandler(this.txb_crossW_TextChanged);
            this.txb_crossW.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txb_crossW_KeyPress);
            // 
            // txb_crossH
            // 
            this.txb_crossH.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txb_crossH.Location = new System.Drawing.Point(74, 13);
            this.txb_crossH.MaxLength = 3;
            this.txb_crossH.Name = "txb_crossH";
            this.txb_crossH.Size = new System.Drawing.Size(31, 21);
            this.txb_crossH.TabIndex = 44;
            this.txb_crossH.Text = "20";
            this.txb_crossH.TextChanged += new System.EventHandler(this.txb_crossH_TextChanged);
            this.txb_crossH.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txb_crossH_KeyPress);
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new System.Drawing.Point(131, 19);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(29, 12);
            this.label17.TabIndex = 45;
            this.label17.Text = "宽度";
            this.label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label18
            // 
            this.label18.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label18.ForeColor = System.Drawing.Color.Red;
            this.label18.Location = new System.Drawing.Point(133, 45);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(105, 14);
            this.label18.TabIndex = 46;
            this.label18.Text = "注意：单位是毫米";
            // 
            // chkIsNewLine
            // 
            this.chkIsNewLine.AutoSize = true;
            this.chkIsNewLine.Location = new System.Drawing.Point(126, 250);
            this.chkIsNewLine.Name = "chkIsNewLine";
            this.chkIsNewLine.Size = new System.Drawing.Size(84, 16);
            this.chkIsNewLine.TabIndex = 59;
            this.chkIsNewLine.Text = "换行加编号";
            this.toolTip1.SetToolTip(this.chkIsNewLine, "以换行符为分隔，分为多行，每行前加行号");
            this.chkIsNewLine.UseVisualStyleBackColor = true;
            this.chkIsNewLine.Visible = false;
            this.chkIsNewLine.CheckedChanged += new System.EventHandler(this.chkIsNewLine_CheckedChanged);
            // 
            // label23
            // 
            this.label23.AutoSize = true;
            this.label23.ForeColor = System.Drawing.Color.Blue;
            this.label23.Location = new System.Drawing.Point(4, 220);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(155, 12);
            this.label23.TabIndex = 54;
            this.label23.Text = "二维码大小(Version×Size)";
            // 
            // label25
            // 
            this.label25.AutoSize = true;
            this.label25.Location = new System.Drawing.Point(63, 234);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(35, 12);
            this.label25.TabIndex = 58;
            this.label25.Text = "Size:";
            // 
            // label24
            // 
            this.label24.AutoSize = true;
            this.label24.Location = new System.Drawing.Point(6, 232);
            this.label24.Name = "label24";
            this.label24.Size = new System.Drawing.Size(53, 12);
            this.label24.TabIndex = 57;
            this.label24.Text = "Version:";
            // 
            // cmb_timeLX
            // 
            this.cmb_timeLX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_timeLX.FormattingEnabled = true;
            this.cmb_timeLX.Items.AddRange(new object[] {
            "YYYY-MM-DD",
            "YYYY-MM-DD 0:00:00",
            "MM-DD-YYYY",
            "YYYY-MM",
            "MM-DD",
            "YYYY/MM/DD",
            "YYYY年MM月DD日",
            "MM/DD/YYYY",
            "DD-MM-YYYY",
            "DD/MM/YYYY",
            "YYYYMMDD",
            "YYMMDD",
            "DD-英文月份-YYYY",
            "DD/英文月份/YYYY",
            "英文月份-DD-YYYY",
            "英文月份/DD/YYYY"});
            this.cmb_timeLX.Location = new System.Drawing.Point(69, 14);
            this.cmb_timeLX.Name = "cmb_timeLX";
            this.cmb_timeLX.Size = new System.Drawing.Size(175, 20);
            this.cmb_timeLX.TabIndex = 50;
            this.cmb_timeLX.SelectedIndexChanged += new System.EventHandler(this.cmb_timeLX_SelectedIndexChanged);
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(8, 21);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(65, 12);
            this.label12.TabIndex = 49;
            this.label12.Text = "时间格式：";
            // 
            // cboSize
            // 
            this.cboSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSize.FormattingEnabled = true;
            this.cboSize.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4"});
            this.cboSize.Location = new System.Drawing.Point(62, 249);
            this.cboSize.Name = "cboSize";
            this.cboSize.Size = new System.Drawing.Size(47, 20);
            this.cboSize.TabIndex = 56;
            // 
            // cboVersion
            // 
            this.cboVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboVersion.FormattingEnabled = true;
            this.cboVersion.Items.AddRange(new object[] {
            "5",
            "6",
            "7",
            "8",
            "9",
            "10",
            "11",
            "12",
            "13",
            "14",
            "15",
            "16",
            "17",
            "18",
            "19",
            "20",
            "21",
            "22",
            "23",
            "24",
            "25",
            "26",
            "27",
            "28",
            "29",
            "30",
            "31",
            "32",
            "33",
            "34",
            "35",
            "36",
            "37",
            "38",
            "39",
            "40"});
            this.cboVersion.Location = new System.Drawing.Point(8, 247);
            this.cboVersion.Name = "cboVersion";
            this.cboVersion.Size = new System.Drawing.Size(42, 20);
            this.cboVersion.TabIndex = 55;
            this.toolTip1.SetToolTip(this.cboVersion, "跟关联数据长度成正比，请适当调整此大小");
            this.cboVersion.MouseEnter += new System.EventHandler(this.cboVersion_MouseEnter);
            // 
            // lab_len
            // 
            this.lab_len.AutoSize = true;
            this.lab_len.Location = new System.Drawing.Point(202, 131);
            this.lab_len.Name = "lab_len";
            this.lab_len.Size = new System.Drawing.Size(47, 12);
            this.lab_len.TabIndex = 22;
            this.lab_len.Text = "lab_len";
            this.lab_len.Visible = false;
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Location = new System.Drawing.Point(43, 104);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(17, 12);
            this.label21.TabIndex = 46;
            this.label21.Text = "×";
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(141, 104);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(17, 12);
            this.label20.TabIndex = 46;
            this.label20.Text = "×";
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(116, 131);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(53, 12);
            this.label15.TabIndex = 39;
            this.label15.Text = "左边距：";
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new System.Drawing.Point(11, 131);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(53, 12);
            this.label14.TabIndex = 38;
            this.label14.Text = "上边距：";
            // 
            // txb_XMname
            // 
            this.txb_XMname.Location = new System.Drawing.Point(69, 41);
            this.txb_XMname.Name = "txb_XMname";
            this.txb_XMname.ReadOnly = true;
            this.txb_XMname.Size = new System.Drawing.Size(69, 21);
            this.txb_XMname.TabIndex = 37;
            // 
            // ckb_xhx
            // 
            this.ckb_xhx.AutoSize = true;
            this.ckb_xhx.Location = new System.Drawing.Point(125, 85);
            this.ckb_xhx.Name = "ckb_xhx";
            this.ckb_xhx.Size = new System.Drawing.Size(60, 16);
            this.ckb_xhx.TabIndex = 34;
            this.ckb_xhx.Text = "下划线";
            this.ckb_xhx.UseVisualStyleBackColor = true;
            this.ckb_xhx.CheckedChanged += new System.EventHandler(this.ckb_xhx_CheckedChanged);
            // 
            // lab_ztTest
            // 
            this.lab_ztTest.AutoSize = true;
            this.lab_ztTest.BackColor = System.Drawing.Color.White;
            this.lab_ztTest.Font = new System.Drawing.Font("宋体", 15F);
            this.lab_ztTest.Location = new System.Drawing.Point(139, 174);
            this.lab_ztTest.Name = "lab_ztTest";
            this.lab_ztTest.Size = new System.Drawing.Size(89, 20);
            this.lab_ztTest.TabIndex = 33;
            this.lab_ztTest.Text = "测试字体";
            this.lab_ztTest.Visible = false;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(145, 47);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(17, 12);
            this.label3.TabIndex = 32;
            this.label3.Text = "->";
            // 
            // cmb_ztsize
            // 
            this.cmb_ztsize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_ztsize.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.cmb_ztsize.FormattingEnabled = true;
            this.cmb_ztsize.Items.AddRange(new object[] {
            "5",
            "6",
            "7",
            "8",
            "9",
            "10",
            "11",
            "12",
            "13",
            "14",
            "15",
            "16",
            "17",
            "18",
            "19",
            "20"});
            this.cmb_ztsize.Location = new System.Drawing.Point(169, 65);
            this.cmb_ztsize.Name = "cmb_ztsize";
            this.cmb_ztsize.Size = new System.Drawing.Size(75, 20);
            this.cmb_ztsize.TabIndex = 30;
            this.cmb_ztsize.SelectedIndexChanged += new System.EventHandler(this.cmb_ztsize_SelectedIndexChanged);
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(201, 104);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(29, 12);
            this.label11.TabIndex = 28;
            this.label11.Text = "(mm)";
            // 
            // txb_lineL
            // 
            this.txb_lineL.Location = new System.Drawing.Point(95, 101);
            this.txb_lineL.Name = "txb_lineL";
            this.txb_lineL.ReadOnly = true;
            this.txb_lineL.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txb_lineL.Size = new System.Drawing.Size(39, 21);
            this.txb_lineL.TabIndex = 27;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(14, 104);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(29, 12);
            this.label9.TabIndex = 26;
            this.label9.Text = "高度";
            // 
            // txb_width
            // 
            this.txb_width.Location = new System.Drawing.Point(164, 101);
            this.txb_width.Name = "txb_width";
            this.txb_width.ReadOnly = true;
            this.txb_width.Size = new System.Drawing.Size(37, 21);
            this.txb_width.TabIndex = 25;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(123, 68);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(41, 12);
            this.label8.TabIndex = 24;
            this.label8.Text = "字号：";
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.ForeColor = System.Drawing.Color.Blue;
            this.label13.Location = new System.Drawing.Point(-100, 486);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(101, 12);
            this.label13.TabIndex = 53;
            this.label13.Text = "二维码关联数据：";
            this.label13.Visible = false;
            // 
            // chkCreateDate
            // 
            this.chkCreateDate.AutoSize = true;
            this.chkCreateDate.Location = new System.Drawing.Point(-102, 545);
            this.chkCreateDate.Name = "chkCreateDate";
            this.chkCreateDate.Size = new System.Drawing.Size(72, 16);
            this.chkCreateDate.TabIndex = 52;
            this.chkCreateDate.Tag = "制作时间";
            this.chkCreateDate.Text = "制作时间";
            this.chkCreateDate.UseVisualStyleBackColor = true;
            this.chkCreateDate.Visible = false;
            // 
            // chkToothPos
            // 
            this.chkToothPos.AutoSize = true;
            this.chkToothPos.Location = new System.Drawing.Point(-56, 515);
            this.chkToothPos.Name = "chkToothPos";
            this.chkToothPos.Size = new System.Drawing.Size(48, 16);
            this.chkToothPos.TabIndex = 51;
            this.chkToothPos.Tag = "牙位";
            this.chkToothPos.Text = "牙位";
            this.chkToothPos.UseVisualStyleBackColor = true;
            this.chkToothPos.Visible = false;
            // 
            // chkProduct
            // 
            this.chkProduct.AutoSize = true;
            this.chkProduct.Location = new System.Drawing.Point(-102, 530);
            this.chkProduct.Name = "chkProduct";
            this.chkProduct.Size = new System.Drawing.Size(72, 16);
            this.chkProduct.TabIndex = 50;
            this.chkProduct.Tag = "制作内容";
            this.chkProduct.Text = "义齿产品";
            this.chkProduct.UseVisualStyleBackColor = true;
            this.chkProduct.Visible = false;
            // 
            // chkHospital
            // 
            this.chkHospital.AutoSize = true;
            this.chkHospital.Location = new System.Drawing.Point(-102, 515);
            this.chkHospital.Name = "chkHospital";
            this.chkHospital.Size = new System.Drawing.Size(48, 16);
            this.chkHospital.TabIndex = 49;
            this.chkHospital.Tag = "医院";
            this.chkHospital.Text = "医院";
            this.chkHospital.UseVisualStyleBackColor = true;
            this.chkHospital.Visible = false;
            // 
            // chkPatient
            // 
            this.chkPatient.AutoSize = true;
            this.chkPatient.Location = new System.Drawing.Point(-56, 500);
            this.chkPatient.Name = "chkPatient";
            this.chkPatient.Size = new System.Drawing.Size(48, 16);
            this.chkPatient.TabIndex = 48;
            this.chkPatient.Tag = "患者";
            this.chkPatient.Text = "患者";
            this.chkPatient.UseVisualStyleBackColor = true;
            this.chkPatient.Visible = false;
            // 
            // chkDoctor
            // 
            this.chkDoctor.AutoSize = true;
            this.chkDoctor.Location = new System.Drawing.Point(-102, 500);
            this.chkDoctor.Name = "chkDoctor";
            this.chkDoctor.Size = new System.Drawing.Size(48, 16);
            this.chkDoctor.TabIndex = 47;
            this.chkDoctor.Tag = "医生";
            this.chkDoctor.Text = "医生";
            this.chkDoctor.UseVisualStyleBackColor = true;
            this.chkDoctor.Visible = false;
            // 
            // cmb_price
            // 
            this.cmb_price.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_price.FormattingEnabled = true;
            this.cmb_price.Items.AddRange(new object[] {
            "实价",
            "报价"});
            this.cmb_price.Location = new System.Drawing.Point(71, 37);
            this.cmb_price.Name = "cmb_price";
            this.cmb_price.Size = new System.Drawing.Size(79, 20);
            this.cmb_price.TabIndex = 52;
            // 
            // label22
            // 
            this.label22.AutoSize = true;
            this.label22.Location = new System.Drawing.Point(9, 41);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(65, 12);
            this.label22.TabIndex = 51;
            this.label22.Text = "价格类型：";
            // 
            // cmb_rowpitch
            // 
            this.cmb_rowpitch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_rowpitch.FormattingEnabled = true;
            this.cmb_rowpitch.Items.AddRange(new object[] {
            "0.5",
            "0.75",
            "1",
            "1.25",
            "1.5",
            "2",
            "2.5",
            "3"});
            this.cmb_rowpitch.Location = new System.Drawing.Point(70, 15);
            this.cmb_rowpitch.Name = "cmb_rowpitch";
            this.cmb_rowpitch.Size = new System.Drawing.Size(78, 20);
            this.cmb_rowpitch.TabIndex = 48;
            this.cmb_rowpitch.SelectedIndexChanged += new System.EventHandler(this.cmb_rowpitch_SelectedIndexChanged);
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.BackColor = System.Drawing.Color.Transparent;
            this.label19.Location = new System.Drawing.Point(20, 17);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(53, 12);
            this.label19.TabIndex = 47;
            this.label19.Text = "行间距：";
            this.label19.Click += new System.EventHandler(this.label19_Click);
            // 
            // ckb_cross
            // 
            this.ckb_cross.AutoSize = true;
            this.ckb_cross.Location = new System.Drawing.Point(157, 15);
            this.ckb_cross.Name = "ckb_cross";
            this.ckb_cross.Size = new System.Drawing.Size(84, 16);
            this.ckb_cross.TabIndex = 41;
            this.ckb_cross.Text = "打印十字架";
            this.ckb_cross.UseVisualStyleBackColor = true;
            // 
            // imglist
            // 
            this.imglist.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imglist.ImageStream")));
            this.imglist.TransparentColor = System.Drawing.Color.Transparent;
            this.imglist.Images.SetKeyName(0, "icc.JPG");
            this.imglist.Images.SetKeyName(1, "heng9.jpg");
            // 
            // PrintPD
            // 
            this.PrintPD.AutoScrollMargin = new System.Drawing.Size(0, 0);
            this.PrintPD.AutoScrollMinSize = new System.Drawing.Size(0, 0);
            this.PrintPD.ClientSize = new System.Drawing.Size(400, 300);
            this.PrintPD.Enabled = true;
            this.PrintPD.Icon = ((System.Drawing.Icon)(resources.GetObject("PrintPD.Icon")));
            this.PrintPD.Name = "PrintPD";
            this.PrintPD.Visible = false;
            // 
            // PrintD
            // 
            this.PrintD.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.PrintD_PrintPage);
            // 
            // btn_YL
            // 
            this.btn_YL.Location = new System.Drawing.Point(3, 597);
            this.btn_YL.Name = "btn_YL";
            this.btn_YL.Size = new System.Drawing.Size(28, 17);
            this.btn_YL.TabIndex = 24;
            this.btn_YL.Text = "预览（&A）";
            this.btn_YL.UseVisualStyleBackColor = true;
            this.btn_YL.Visible = false;
            this.btn_YL.Click += new System.EventHandler(this.btn_YL_Click);
            // 
            // cmb_bl
            // 
            this.cmb_bl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_bl.FormattingEnabled = true;
            this.cmb_bl.Items.AddRange(new object[] {
            "100%",
            "150%"});
            this.cmb_bl.Location = new System.Drawing.Point(91, 96);
            this.cmb_bl.Name = "cmb_bl";
            this.cmb_bl.Size = new System.Drawing.Size(52, 20);
            this.cmb_bl.TabIndex = 25;
            this.cmb_bl.SelectedIndexChanged += new System.EventHandler(this.cmb_bl_SelectedIndexChanged);
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(23, 99);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(53, 12);
            this.label10.TabIndex = 26;
            this.label10.Text = "缩放比例";
            // 
            // CMS_DEL
            // 
            this.CMS_DEL.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.删除ToolStripMenuItem,
            this.复制ToolStripMenuItem,
            this.清空ToolStripMenuItem});
            this.CMS_DEL.Name = "CMS_DEL";
            this.CMS_DEL.Size = new System.Drawing.Size(95, 70);
            // 
            // 删除ToolStripMenuItem
            // 
            this.删除ToolStripMenuItem.Name = "删除ToolStripMenuItem";
            this.删除ToolStripMenuItem.Size = new System.Drawing.Size(94, 22);
            this.删除ToolStripMenuItem.Text = "删除";
            this.删除ToolStripMenuItem.Click += new System.EventHandler(this.删除ToolStripMenuItem_Click);
            // 
            // 复制ToolStripMenuItem
            // 
            this.复制ToolStripMenuItem.Name = "复制ToolStripMenuItem";
            this.复制ToolStripMenuItem.Size = new System.Drawing.Size(94, 22);
            this.复制ToolStripMenuItem.Text = "复制";
            this.复制ToolStripMenuItem.Click += new System.EventHandler(this.复制ToolStripMenuItem_Click);
            // 
            // 清空ToolStripMenuItem
            // 
            this.清空ToolStripMenuItem.Name = "清空ToolStripMenuItem";
            this.清空ToolStripMenuItem.Size = new System.Drawing.Size(94, 22);
            this.清空ToolStripMenuItem.Text = "清空";
            this.清空ToolStripMenuItem.Click += new System.EventHandler(this.清空ToolStripMenuItem_Click);
            // 
            // lab_secssed
            // 
            this.lab_secssed.AutoSize = true;
            this.lab_secssed.ForeColor = System.Drawing.Color.Blue;
            this.lab_secssed.Location = new System.Drawing.Point(67, 28);
            this.lab_secssed.Name = "lab_secssed";
            this.lab_secssed.Size = new System.Drawing.Size(89, 12);
            this.lab_secssed.TabIndex = 27;
            this.lab_secssed.Text = "模板名创建成功";
            this.lab_secssed.Visible = false;
            // 
            // txb_mbName
            // 
            this.txb_mbName.Location = new System.Drawing.Point(68, 4);
            this.txb_mbName.Name = "txb_mbName";
            this.txb_mbName.Size = new System.Drawing.Size(125, 21);
            this.txb_mbName.TabIndex = 1;
            this.txb_mbName.TextChanged += new System.EventHandler(this.txb_mbName_TextChanged);
            this.txb_mbName.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txb_mbName_KeyDown);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.kapian);
            this.panel1.Controls.Add(this.numericUpDown1);
            this.panel1.Controls.Add(this.label26);
            this.panel1.Controls.Add(this.ckbCard);
            this.panel1.Controls.Add(this.labHelp);
            this.panel1.Controls.Add(this.labDC);
            this.panel1.Controls.Add(this.label13);
            this.panel1.Controls.Add(this.labDR);
            this.panel1.Controls.Add(this.chkCreateDate);
            this.panel1.Controls.Add(this.LinklbMB);
            this.panel1.Controls.Add(this.chkToothPos);
            this.panel1.Controls.Add(this.chkProduct);
            this.panel1.Controls.Add(this.linkLDT);
            this.panel1.Controls.Add(this.chkHospital);
            this.panel1.Controls.Add(this.groupBox2);
            this.panel1.Controls.Add(this.chkPatient);
            this.panel1.Controls.Add(this.picbox);
            this.panel1.Controls.Add(this.chkDoctor);
            this.panel1.Controls.Add(this.btnDEL);
            this.panel1.Controls.Add(this.lab_update);
            this.panel1.Controls.Add(this.lab_dr);
            this.panel1.Controls.Add(this.btn_YL);
            this.panel1.Controls.Add(this.label5);
            this.panel1.Controls.Add(this.btn_save);
            this.panel1.Controls.Add(this.txb_mbName);
            this.panel1.Controls.Add(this.label10);
            this.panel1.Controls.Add(this.lab_secssed);
            this.panel1.Controls.Add(this.label4);
            this.panel1.Controls.Add(this.txb_zz);
            this.panel1.Controls.Add(this.cmb_mb);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.cmb_bl);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.cmd_zz);
            this.panel1.Controls.Add(this.txt_WT);
            this.panel1.Controls.Add(this.ckbPrintDirection);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(280, 618);
            this.panel1.TabIndex = 29;
            // 
            // kapian
            // 
            this.kapian.Controls.Add(this.NumProNum);
            this.kapian.Controls.Add(this.cmbProductSet);
            this.kapian.Controls.Add(this.label28);
            this.kapian.Controls.Add(this.panel2);
            this.kapian.Controls.Add(this.panel3);
            this.kapian.Controls.Add(this.label27);
            this.kapian.Controls.Add(this.chkSendTime);
            this.kapian.Location = new System.Drawing.Point(21, 449);
            this.kapian.Name = "kapian";
            this.kapian.Size = new System.Drawing.Size(255, 118);
            this.kapian.TabIndex = 101;
            this.kapian.TabStop = false;
            this.kapian.Text = "卡片参数";
            // 
            // NumProNum
            // 
            this.NumProNum.Location = new System.Drawing.Point(185, 72);
            this.NumProNum.Name = "NumProNum";
            this.NumProNum.Size = new System.Drawing.Size(50, 21);
            this.NumProNum.TabIndex = 9;
            // 
            // cmbProductSet
            // 
            this.cmbProductSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbProductSet.FormattingEnabled = true;
            this.cmbProductSet.Items.AddRange(new object[] {
            "打印成一行",
            "每种产品打印成一行",
            "每行固定打印字数为：",
            "只打印第一种"});
            this.cmbProductSet.Location = new System.Drawing.Point(6, 72);
            this.cmbProductSet.Name = "cmbProductSet";
            this.cmbProductSet.Size = new System.Drawing.Size(173, 20);
            this.cmbProductSet.TabIndex = 8;
            this.cmbProductSet.SelectedIndexChanged += new System.EventHandler(this.cmbProductSet_SelectedIndexChanged);
            // 
            // label28
            // 
            this.label28.AutoSize = true;
            this.label28.Location = new System.Drawing.Point(6, 58);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(113, 12);
            this.label28.TabIndex = 7;
            this.label28.Text = "产品名称打印设置：";
            // 
            // panel2
            // 
            this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel2.Controls.Add(this.rdbNYR);
            this.panel2.Controls.Add(this.rdbN);
            this.panel2.Location = new System.Drawing.Point(6, 32);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(111, 21);
            this.panel2.TabIndex = 5;
            // 
            // rdbNYR
            // 
            this.rdbNYR.AutoSize = true;
            this.rdbNYR.Checked = true;
            this.rdbNYR.Location = new System.Drawing.Point(3, 3);
            this.rdbNYR.Name = "rdbNYR";
            this.rdbNYR.Size = new System.Drawing.Size(71, 16);
            this.rdbNYR.TabIndex = 1;
            this.rdbNYR.TabStop = true;
            this.rdbNYR.Text = "年/月/日";
            this.rdbNYR.UseVisualStyleBackColor = true;
            // 
            // rdbN
            // 
            this.rdbN.AutoSize = true;
            this.rdbN.Location = new System.Drawing.Point(77, 3);
            this.rdbN.Name = "rdbN";
            this.rdbN.Size = new System.Drawing.Size(35, 16);
            this.rdbN.TabIndex = 2;
            this.rdbN.Text = "年";
            this.rdbN.UseVisualStyleBackColor = true;
            // 
            // panel3
            // 
            this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel3.Controls.Add(this.rdbMaxYear);
            this.panel3.Controls.Add(this.rdbMinYear);
            this.panel3.Location = new System.Drawing.Point(123, 32);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(125, 21);
            this.panel3.TabIndex = 6;
            // 
            // rdbMaxYear
            // 
            this.rdbMaxYear.AutoSize = true;
            this.rdbMaxYear.Checked = true;
            this.rdbMaxYear.Location = new System.Drawing.Point(2, 2);
            this.rdbMaxYear.Name = "rdbMaxYear";
            this.rdbMaxYear.Size = new System.Drawing.Size(59, 16);
            this.rdbMaxYear.TabIndex = 4;
            this.rdbMaxYear.TabStop = true;
            this.rdbMaxYear.Text = "最大年";
            this.rdbMaxYear.UseVisualStyleBackColor = true;
            // 
            // rdbMinYear
            // 
            this.rdbMinYear.AutoSize = true;
            this.rdbMinYear.Location = new System.Drawing.Point(62, 2);
            this.rdbMinYear.Name = "rdbMinYear";
            this.rdbMinYear.Size = new System.Drawing.Size(59, 16);
            this.rdbMinYear.TabIndex = 3;
            this.rdbMinYear.Text = "最小年";
            this.rdbMinYear.UseVisualStyleBackColor = true;
            // 
            // label27
            // 
            this.label27.AutoSize = true;
            this.label27.Location = new System.Drawing.Point(8, 17);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(77, 12);
            this.label27.TabIndex = 0;
            this.label27.Text = "保质期格式：";
            // 
            // chkSendTime
            // 
            this.chkSendTime.AutoSize = true;
            this.chkSendTime.Location = new System.Drawing.Point(5, 97);
            this.chkSendTime.Name = "chkSendTime";
            this.chkSendTime.Size = new System.Drawing.Size(252, 16);
            this.chkSendTime.TabIndex = 10;
            this.chkSendTime.Text = "打印发货时间时若没有发货则打印当前时间";
            this.chkSendTime.UseVisualStyleBackColor = true;
            // 
            // numericUpDown1
            // 
            this.numericUpDown1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.numericUpDown1.Location = new System.Drawing.Point(236, 94);
            this.numericUpDown1.Maximum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.numericUpDown1.Name = "numericUpDown1";
            this.numericUpDown1.ReadOnly = true;
            this.numericUpDown1.Size = new System.Drawing.Size(37, 21);
            this.numericUpDown1.TabIndex = 63;
            // 
            // label26
            // 
            this.label26.AutoSize = true;
            this.label26.Location = new System.Drawing.Point(150, 98);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(89, 12);
            this.label26.TabIndex = 62;
            this.label26.Text = "每页产品个数：";
            // 
            // ckbCard
            // 
            this.ckbCard.AutoSize = true;
            this.ckbCard.Location = new System.Drawing.Point(218, 27);
            this.ckbCard.Name = "ckbCard";
            this.ckbCard.Size = new System.Drawing.Size(48, 16);
            this.ckbCard.TabIndex = 61;
            this.ckbCard.Text = "卡片";
            this.ckbCard.UseVisualStyleBackColor = true;
            this.ckbCard.Click += new System.EventHandler(this.ckbCard_Click);
            this.ckbCard.CheckedChanged += new System.EventHandler(this.ckbCard_CheckedChanged);
            // 
            // labHelp
            // 
            this.labHelp.AutoSize = true;
            this.labHelp.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.labHelp.ForeColor = System.Drawing.Color.Blue;
            this.labHelp.Location = new System.Drawing.Point(222, 603);
            this.labHelp.Name = "labHelp";
            this.labHelp.Size = new System.Drawing.Size(29, 12);
            this.labHelp.TabIndex = 60;
            this.labHelp.Text = "帮助";
            this.labHelp.Click += new System.EventHandler(this.labHelp_Click);
            // 
            // labDC
            // 
            this.labDC.AutoSize = true;
            this.labDC.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.labDC.ForeColor = System.Drawing.Color.Blue;
            this.labDC.Location = new System.Drawing.Point(47, 604);
            this.labDC.Name = "labDC";
            this.labDC.Size = new System.Drawing.Size(53, 12);
            this.labDC.TabIndex = 59;
            this.labDC.Text = "导出模板";
            this.labDC.Click += new System.EventHandler(this.labDC_Click);
            // 
            // labDR
            // 
            this.labDR.AutoSize = true;
            this.labDR.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.labDR.ForeColor = System.Drawing.Color.Blue;
            this.labDR.Location = new System.Drawing.Point(215, 9);
            this.labDR.Name = "labDR";
            this.labDR.Size = new System.Drawing.Size(53, 12);
            this.labDR.TabIndex = 59;
            this.labDR.Text = "导入模板";
            this.labDR.Click += new System.EventHandler(this.labDR_Click);
            // 
            // LinklbMB
            // 
            this.LinklbMB.AutoSize = true;
            this.LinklbMB.Location = new System.Drawing.Point(216, 9);
            this.LinklbMB.Name = "LinklbMB";
            this.LinklbMB.Size = new System.Drawing.Size(53, 12);
            this.LinklbMB.TabIndex = 58;
            this.LinklbMB.TabStop = true;
            this.LinklbMB.Text = "导入模板";
            this.LinklbMB.Visible = false;
            this.LinklbMB.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.LinklbMB_LinkClicked_1);
            // 
            // linkLDT
            // 
            this.linkLDT.AutoSize = true;
            this.linkLDT.Location = new System.Drawing.Point(47, 604);
            this.linkLDT.Name = "linkLDT";
            this.linkLDT.Size = new System.Drawing.Size(53, 12);
            this.linkLDT.TabIndex = 57;
            this.linkLDT.TabStop = true;
            this.linkLDT.Text = "导出模板";
            this.linkLDT.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLDT_LinkClicked);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.cmb_rowpitch);
            this.groupBox2.Controls.Add(this.ckbisprice);
            this.groupBox2.Controls.Add(this.ckb_cross);
            this.groupBox2.Controls.Add(this.label19);
            this.groupBox2.Controls.Add(this.cmb_price);
            this.groupBox2.Controls.Add(this.label22);
            this.groupBox2.Location = new System.Drawing.Point(21, 115);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(255, 60);
            this.groupBox2.TabIndex = 54;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "模板属性";
            // 
            // ckbisprice
            // 
            this.ckbisprice.AutoSize = true;
            this.ckbisprice.Location = new System.Drawing.Point(156, 40);
            this.ckbisprice.Name = "ckbisprice";
            this.ckbisprice.Size = new System.Drawing.Size(96, 16);
            this.ckbisprice.TabIndex = 53;
            this.ckbisprice.Text = "是否打印价格";
            this.ckbisprice.UseVisualStyleBackColor = true;
            this.ckbisprice.Visible = false;
            // 
            // picbox
            // 
            this.picbox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.picbox.Image = global::SydeDex.Properties.Resources.wart;
            this.picbox.Location = new System.Drawing.Point(114, 590);
            this.picbox.Name = "picbox";
            this.picbox.Size = new System.Drawing.Size(25, 25);
            this.picbox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picbox.TabIndex = 40;
            this.picbox.TabStop = false;
            this.picbox.Visible = false;
            // 
            // btnDEL
            // 
            this.btnDEL.Location = new System.Drawing.Point(170, 570);
            this.btnDEL.Name = "btnDEL";
            this.btnDEL.Size = new System.Drawing.Size(81, 29);
            this.btnDEL.TabIndex = 53;
            this.btnDEL.Text = "删除(&C)";
            this.btnDEL.UseVisualStyleBackColor = true;
            this.btnDEL.Click += new System.EventHandler(this.btnDEL_Click);
            // 
            // lab_update
            // 
            this.lab_update.AutoSize = true;
            this.lab_update.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lab_update.ForeColor = System.Drawing.Color.Blue;
            this.lab_update.Location = new System.Drawing.Point(147, 604);
            this.lab_update.Name = "lab_update";
            this.lab_update.Size = new System.Drawing.Size(53, 12);
            this.lab_update.TabIndex = 31;
            this.lab_update.Text = "检查更新";
            this.lab_update.Click += new System.EventHandler(this.lab_update_Click);
            // 
            // lab_dr
            // 
            this.lab_dr.AutoSize = true;
            this.lab_dr.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lab_dr.ForeColor = System.Drawing.Color.Coral;
            this.lab_dr.Location = new System.Drawing.Point(216, 45);
            this.lab_dr.Name = "lab_dr";
            this.lab_dr.Size = new System.Drawing.Size(53, 12);
            this.lab_dr.TabIndex = 29;
            this.lab_dr.Text = "导入纸张";
            this.lab_dr.Click += new System.EventHandler(this.lab_dr_Click);
            // 
            // txt_WT
            // 
            this.txt_WT.Location = new System.Drawing.Point(64, 71);
            this.txt_WT.Name = "txt_WT";
            this.txt_WT.Size = new System.Drawing.Size(100, 21);
            this.txt_WT.TabIndex = 30;
            this.txt_WT.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_WT_KeyDown);
            this.txt_WT.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txt_WT_KeyUp);
            // 
            // ckbPrintDirection
            // 
            this.ckbPrintDirection.Location = new System.Drawing.Point(223, 60);
            this.ckbPrintDirection.Name = "ckbPrintDirection";
            this.ckbPrintDirection.Size = new System.Drawing.Size(55, 32);
            this.ckbPrintDirection.TabIndex = 59;
            this.ckbPrintDirection.Text = "横向打印";
            this.ckbPrintDirection.UseVisualStyleBackColor = true;
            this.ckbPrintDirection.Click += new System.EventHandler(this.ckbPrintCross_Click);
            this.ckbPrintDirection.CheckedChanged += new System.EventHandler(this.ckbPrintCross_CheckedChanged);
            // 
            // toolTip1
            // 
            this.toolTip1.AutomaticDelay = 10;
            this.toolTip1.AutoPopDelay = 3000;
            this.toolTip1.InitialDelay = 10;
            this.toolTip1.ReshowDelay = 2;
            // 
            // msp
            // 
            this.msp.Dock = System.Windows.Forms.DockStyle.None;
            this.msp.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.左对齐QToolStripMenuItem,
            this.居中WToolStripMenuItem,
            this.右对齐EToolStripMenuItem,
            this.水平对齐RToolStripMenuItem,
            this.同高DToolStripMenuItem,
            this.同宽FToolStripMenuItem});
            this.msp.Location = new System.Drawing.Point(90, 0);
            this.msp.Name = "msp";
            this.msp.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional;
            this.msp.Size = new System.Drawing.Size(410, 24);
            this.msp.TabIndex = 3;
            this.msp.Text = "menuStrip1";
            this.toolTip1.SetToolTip(this.msp, "按住Shift键可以多选排版,Esc退出排版");
            this.msp.Visible = false;
            // 
            // 左对齐QToolStripMenuItem
            // 
            this.左对齐QToolStripMenuItem.Name = "左对齐QToolStripMenuItem";
            this.左对齐QToolStripMenuItem.Size = new System.Drawing.Size(71, 20);
            this.左对齐QToolStripMenuItem.Text = "左对齐(&Q)";
            this.左对齐QToolStripMenuItem.Click += new System.EventHandler(this.左对齐QToolStripMenuItem_Click);
            // 
            // 居中WToolStripMenuItem
            // 
            this.居中WToolStripMenuItem.Name = "居中WToolStripMenuItem";
            this.居中WToolStripMenuItem.Size = new System.Drawing.Size(59, 20);
            this.居中WToolStripMenuItem.Text = "居中(&W)";
            this.居中WToolStripMenuItem.Click += new System.EventHandler(this.居中WToolStripMenuItem_Click);
            // 
            // 右对齐EToolStripMenuItem
            // 
            this.右对齐EToolStripMenuItem.Name = "右对齐EToolStripMenuItem";
            this.右对齐EToolStripMenuItem.Size = new System.Drawing.Size(71, 20);
            this.右对齐EToolStripMenuItem.Text = "右对齐(&E)";
            this.右对齐EToolStripMenuItem.Click += new System.EventHandler(this.右对齐EToolStripMenuItem_Click);
            // 
            // 水平对齐RToolStripMenuItem
            // 
            this.水平对齐RToolStripMenuItem.Name = "水平对齐RToolStripMenuItem";
            this.水平对齐RToolStripMenuItem.Size = new System.Drawing.Size(83, 20);
            this.水平对齐RToolStripMenuItem.Text = "水平对齐(&R)";
            this.水平对齐RToolStripMenuItem.Click += new System.EventHandler(this.水平对齐RToolStripMenuItem_Click);
            // 
            // 同高DToolStripMenuItem
            // 
            this.同高DToolStripMenuItem.Name = "同高DToolStripMenuItem";
            this.同高DToolStripMenuItem.Size = new System.Drawing.Size(59, 20);
            this.同高DToolStripMenuItem.Text = "同高(&D)";
            this.同高DToolStripMenuItem.Click += new System.EventHandler(this.同高DToolStripMenuItem_Click);
            // 
            // 同宽FToolStripMenuItem
            // 
            this.同宽FToolStripMenuItem.Name = "同宽FToolStripMenuItem";
            this.同宽FToolStripMenuItem.Size = new System.Drawing.Size(59, 20);
            this.同宽FToolStripMenuItem.Text = "同宽(&F)";
            this.同宽FToolStripMenuItem.Click += new System.EventHandler(this.同宽FToolStripMenuItem_Click);
            // 
            // saveFileDialog1
            // 
            this.saveFileDialog1.DefaultExt = "hj";
            this.saveFileDialog1.Filter = "模板文件(*.hj)|*.hj";
            this.saveFileDialog1.Title = "导出模板";
            this.saveFileDialog1.FileOk += new System.ComponentModel.CancelEventHandler(this.saveFileDialog1_FileOk);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = ".hj";
            this.openFileDialog1.Filter = "模板文件（*.hj）|*.hj";
            this.openFileDialog1.FileOk += new System.ComponentModel.CancelEventHandler(this.openFileDialog1_FileOk);
            // 
            // pl_sz
            // 
            this.pl_sz.AutoScroll = true;
            this.pl_sz.BackColor = System.Drawing.SystemColors.Control;
            this.pl_sz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.pl_sz.Controls.Add(this.btnLeft);
            this.pl_sz.Controls.Add(this.btnRight);
            this.pl_sz.Controls.Add(this.msp);
            this.pl_sz.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pl_sz.Font = new System.Drawing.Font("宋体", 8.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.pl_sz.Location = new System.Drawing.Point(280, 0);
            this.pl_sz.Name = "pl_sz";
            this.pl_sz.Padding = new System.Windows.Forms.Padding(30, 30, 30, 30);
            this.pl_sz.Size = new System.Drawing.Size(860, 618);
            this.pl_sz.TabIndex = 15;
            this.pl_sz.MouseMove += new System.Windows.Forms.MouseEventHandler(this.pl_sz_MouseMove);
            this.pl_sz.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pl_sz_MouseDown);
            // 
            // btnLeft
            // 
            this.btnLeft.BackColor = System.Drawing.SystemColors.Control;
            this.btnLeft.BackgroundImage = global::SydeDex.Properties.Resources.arrow_down_4;
            this.btnLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnLeft.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnLeft.ForeColor = System.Drawing.Color.Red;
            this.btnLeft.Location = new System.Drawing.Point(21, 0);
            this.btnLeft.Name = "btnLeft";
            this.btnLeft.Size = new System.Drawing.Size(16, 30);
            this.btnLeft.TabIndex = 1;
            this.btnLeft.Text = "L";
            this.btnLeft.UseVisualStyleBackColor = false;
            this.btnLeft.Visible = false;
            this.btnLeft.MouseMove += new System.Windows.Forms.MouseEventHandler(this.btnLeft_MouseMove);
            this.btnLeft.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnLeft_MouseDown);
            this.btnLeft.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnLeft_MouseUp);
            // 
            // btnRight
            // 
            this.btnRight.BackColor = System.Drawing.SystemColors.Control;
            this.btnRight.BackgroundImage = global::SydeDex.Properties.Resources.arrow_down_4;
            this.btnRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnRight.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnRight.ForeColor = System.Drawing.Color.Red;
            this.btnRight.Location = new System.Drawing.Point(685, 0);
            this.btnRight.Name = "btnRight";
            this.btnRight.Size = new System.Drawing.Size(16, 30);
            this.btnRight.TabIndex = 2;
            this.btnRight.Text = "R";
            this.btnRight.UseVisualStyleBackColor = false;
            this.btnRight.Visible = false;
            this.btnRight.MouseMove += new System.Windows.Forms.MouseEventHandler(this.btnRight_MouseMove);
            this.btnRight.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnRight_MouseDown);
            this.btnRight.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnRight_MouseUp);
            // 
            // 左对齐ZToolStripMenuItem
            // 
            this.左对齐ZToolStripMenuItem.Name = "左对齐ZToolStripMenuItem";
            this.左对齐ZToolStripMenuItem.Size = new System.Drawing.Size(83, 20);
            this.左对齐ZToolStripMenuItem.Text = "左对齐（&Q）";
            this.左对齐ZToolStripMenuItem.Click += new System.EventHandler(this.左对齐ZToolStripMenuItem_Click);
            // 
            // 居中XToolStripMenuItem
            // 
            this.居中XToolStripMenuItem.Name = "居中XToolStripMenuItem";
            this.居中XToolStripMenuItem.Size = new System.Drawing.Size(71, 20);
            this.居中XToolStripMenuItem.Text = "居中（&W）";
            this.居中XToolStripMenuItem.Click += new System.EventHandler(this.居中XToolStripMenuItem_Click);
            // 
            // 右对齐CToolStripMenuItem
            // 
            this.右对齐CToolStripMenuItem.Name = "右对齐CToolStripMenuItem";
            this.右对齐CToolStripMenuItem.Size = new System.Drawing.Size(83, 20);
            this.右对齐CToolStripMenuItem.Text = "右对齐（&E）";
            this.右对齐CToolStripMenuItem.Click += new System.EventHandler(this.右对齐CToolStripMenuItem_Click);
            // 
            // 水平对齐QToolStripMenuItem
            // 
            this.水平对齐QToolStripMenuItem.Name = "水平对齐QToolStripMenuItem";
            this.水平对齐QToolStripMenuItem.Size = new System.Drawing.Size(83, 20);
            this.水平对齐QToolStripMenuItem.Text = "水平对齐(&R)";
            this.水平对齐QToolStripMenuItem.Click += new System.EventHandler(this.水平对齐QToolStripMenuItem_Click);
            // 
            // FrmPrint
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1140, 618);
            this.Controls.Add(this.pl_sz);
            this.Controls.Add(this.panel1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.msp;
            this.Name = "FrmPrint";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "打印设置";
            this.Load += new System.EventHandler(this.FrmPrint_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.FrmPrint_Paint);
            this.CMS_right.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.CMS_DEL.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.kapian.ResumeLayout(false);
            this.kapian.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.NumProNum)).EndInit();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDown1)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picbox)).EndInit();
            this.msp.ResumeLayout(false);
            this.msp.PerformLayout();
            this.pl_sz.ResumeLayout(false);
            this.pl_sz.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
