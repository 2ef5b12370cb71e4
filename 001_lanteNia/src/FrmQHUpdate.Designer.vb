<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQHUpdate
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQHUpdate))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cblHospital = New System.Windows.Forms.CheckedListBox
        Me.pnlLeftTop = New System.Windows.Forms.Panel
        Me.radUploaded = New System.Windows.Forms.RadioButton
        Me.radUnLoad = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker
        Me.dtpStart = New System.Windows.Forms.DateTimePicker
        Me.txtMsg = New System.Windows.Forms.TextBox
        Me.dgvContent = New System.Windows.Forms.DataGridView
        Me.colNo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colHospital = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDoctor = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colPatient = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colAcceptDate = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colFinishdate = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colRemark = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colColor = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colProduct = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colNum = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colMeterial = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ctmList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cboCard = New System.Windows.Forms.ComboBox
        Me.pBar = New System.Windows.Forms.ProgressBar
        Me.cmdPrintCard = New System.Windows.Forms.Button
        Me.cmdMPSet = New System.Windows.Forms.Button
        Me.cmdQHSet = New System.Windows.Forms.Button
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.Pdoc = New System.Drawing.Printing.PrintDocument
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.pnlLeftTop.SuspendLayout()
        CType(Me.dgvContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctmList.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cblHospital)
        Me.GroupBox1.Controls.Add(Me.cmdRefresh)
        Me.GroupBox1.Controls.Add(Me.pnlLeftTop)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(229, 539)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "上传客户列表"
        '
        'cblHospital
        '
        Me.cblHospital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cblHospital.CheckOnClick = True
        Me.cblHospital.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cblHospital.FormattingEnabled = True
        Me.cblHospital.Location = New System.Drawing.Point(3, 161)
        Me.cblHospital.Name = "cblHospital"
        Me.cblHospital.Size = New System.Drawing.Size(223, 352)
        Me.cblHospital.TabIndex = 0
        '
        'pnlLeftTop
        '
        Me.pnlLeftTop.Controls.Add(Me.radUploaded)
        Me.pnlLeftTop.Controls.Add(Me.radUnLoad)
        Me.pnlLeftTop.Controls.Add(Me.Label2)
        Me.pnlLeftTop.Controls.Add(Me.Label1)
        Me.pnlLeftTop.Controls.Add(Me.dtpEnd)
        Me.pnlLeftTop.Controls.Add(Me.dtpStart)
        Me.pnlLeftTop.Controls.Add(Me.txtMsg)
        Me.pnlLeftTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLeftTop.Location = New System.Drawing.Point(3, 17)
        Me.pnlLeftTop.Name = "pnlLeftTop"
        Me.pnlLeftTop.Size = New System.Drawing.Size(223, 144)
        Me.pnlLeftTop.TabIndex = 2
        '
        'radUploaded
        '
        Me.radUploaded.AutoSize = True
        Me.radUploaded.Location = New System.Drawing.Point(125, 123)
        Me.radUploaded.Name = "radUploaded"
        Me.radUploaded.Size = New System.Drawing.Size(59, 16)
        Me.radUploaded.TabIndex = 6
        Me.radUploaded.Text = "已上传"
        Me.radUploaded.UseVisualStyleBackColor = True
        '
        'radUnLoad
        '
        Me.radUnLoad.AutoSize = True
        Me.radUnLoad.Checked = True
        Me.radUnLoad.Location = New System.Drawing.Point(23, 123)
        Me.radUnLoad.Name = "radUnLoad"
        Me.radUnLoad.Size = New System.Drawing.Size(59, 16)
        Me.radUnLoad.TabIndex = 5
        Me.radUnLoad.TabStop = True
        Me.radUnLoad.Text = "未上传"
        Me.radUnLoad.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "到"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 77)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "从"
        '
        'dtpEnd
        '
        Me.dtpEnd.Location = New System.Drawing.Point(23, 96)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(200, 21)
        Me.dtpEnd.TabIndex = 3
        '
        'dtpStart
        '
        Me.dtpStart.Location = New System.Drawing.Point(23, 73)
        Me.dtpStart.Name = "dtpStart"
        Me.dtpStart.Size = New System.Drawing.Size(200, 21)
        Me.dtpStart.TabIndex = 2
        '
        'txtMsg
        '
        Me.txtMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMsg.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtMsg.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtMsg.ForeColor = System.Drawing.Color.Red
        Me.txtMsg.Location = New System.Drawing.Point(0, 0)
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ReadOnly = True
        Me.txtMsg.Size = New System.Drawing.Size(223, 69)
        Me.txtMsg.TabIndex = 1
        '
        'dgvContent
        '
        Me.dgvContent.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvContent.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvContent.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNo, Me.colHospital, Me.colDoctor, Me.colPatient, Me.colAcceptDate, Me.colFinishdate, Me.colRemark, Me.colColor, Me.colProduct, Me.colNum, Me.colMeterial})
        Me.dgvContent.ContextMenuStrip = Me.ctmList
        Me.dgvContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvContent.Location = New System.Drawing.Point(229, 0)
        Me.dgvContent.Name = "dgvContent"
        Me.dgvContent.RowTemplate.Height = 23
        Me.dgvContent.Size = New System.Drawing.Size(784, 483)
        Me.dgvContent.TabIndex = 1
        '
        'colNo
        '
        Me.colNo.HeaderText = "卡号"
        Me.colNo.Name = "colNo"
        '
        'colHospital
        '
        Me.colHospital.HeaderText = "医院名称"
        Me.colHospital.Name = "colHospital"
        '
        'colDoctor
        '
        Me.colDoctor.HeaderText = "医生"
        Me.colDoctor.Name = "colDoctor"
        '
        'colPatient
        '
        Me.colPatient.HeaderText = "患者"
        Me.colPatient.Name = "colPatient"
        '
        'colAcceptDate
        '
        Me.colAcceptDate.HeaderText = "接收时间"
        Me.colAcceptDate.Name = "colAcceptDate"
        '
        'colFinishdate
        '
        Me.colFinishdate.HeaderText = "完成时间"
        Me.colFinishdate.Name = "colFinishdate"
        '
        'colRemark
        '
        Me.colRemark.HeaderText = "备注"
        Me.colRemark.Name = "colRemark"
        '
        'colColor
        '
        Me.colColor.HeaderText = "牙色"
        Me.colColor.Name = "colColor"
        '
        'colProduct
        '
        Me.colProduct.HeaderText = "义齿"
        Me.colProduct.Name = "colProduct"
        '
        'colNum
        '
        Me.colNum.HeaderText = "数量"
        Me.colNum.Name = "colNum"
        '
        'colMeterial
        '
        Me.colMeterial.HeaderText = "材料"
        Me.colMeterial.Name = "colMeterial"
        '
        'ctmList
        '
        Me.ctmList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmPrint})
        Me.ctmList.Name = "ctmList"
        Me.ctmList.Size = New System.Drawing.Size(125, 26)
        '
        'tsmPrint
        '
        Me.tsmPrint.Name = "tsmPrint"
        Me.tsmPrint.Size = New System.Drawing.Size(124, 22)
        Me.tsmPrint.Text = "打印卡片"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cboCard)
        Me.Panel1.Controls.Add(Me.pBar)
        Me.Panel1.Controls.Add(Me.cmdPrintCard)
        Me.Panel1.Controls.Add(Me.cmdMPSet)
        Me.Panel1.Controls.Add(Me.cmdQHSet)
        Me.Panel1.Controls.Add(Me.cmdSearch)
        Me.Panel1.Controls.Add(Me.cmdUpdate)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(229, 483)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(784, 56)
        Me.Panel1.TabIndex = 2
        '
        'cboCard
        '
        Me.cboCard.FormattingEnabled = True
        Me.cboCard.Location = New System.Drawing.Point(660, 11)
        Me.cboCard.Name = "cboCard"
        Me.cboCard.Size = New System.Drawing.Size(121, 20)
        Me.cboCard.TabIndex = 2
        '
        'pBar
        '
        Me.pBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pBar.Location = New System.Drawing.Point(0, 38)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(784, 18)
        Me.pBar.TabIndex = 1
        Me.pBar.Visible = False
        '
        'cmdPrintCard
        '
        Me.cmdPrintCard.Location = New System.Drawing.Point(571, 8)
        Me.cmdPrintCard.Name = "cmdPrintCard"
        Me.cmdPrintCard.Size = New System.Drawing.Size(80, 24)
        Me.cmdPrintCard.TabIndex = 0
        Me.cmdPrintCard.Text = "打印卡片"
        Me.cmdPrintCard.UseVisualStyleBackColor = True
        '
        'cmdMPSet
        '
        Me.cmdMPSet.Location = New System.Drawing.Point(437, 8)
        Me.cmdMPSet.Name = "cmdMPSet"
        Me.cmdMPSet.Size = New System.Drawing.Size(100, 24)
        Me.cmdMPSet.TabIndex = 0
        Me.cmdMPSet.Text = "设置义齿产品"
        Me.cmdMPSet.UseVisualStyleBackColor = True
        '
        'cmdQHSet
        '
        Me.cmdQHSet.Location = New System.Drawing.Point(289, 7)
        Me.cmdQHSet.Name = "cmdQHSet"
        Me.cmdQHSet.Size = New System.Drawing.Size(99, 24)
        Me.cmdQHSet.TabIndex = 0
        Me.cmdQHSet.Text = "设置登录信息"
        Me.cmdQHSet.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(31, 8)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(80, 24)
        Me.cmdSearch.TabIndex = 0
        Me.cmdSearch.Text = "查询"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(160, 7)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(80, 24)
        Me.cmdUpdate.TabIndex = 0
        Me.cmdUpdate.Text = "开始上传"
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'Pdoc
        '
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdRefresh.Location = New System.Drawing.Point(3, 513)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(223, 23)
        Me.cmdRefresh.TabIndex = 3
        Me.cmdRefresh.Text = "刷新"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'frmQHUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1013, 539)
        Me.Controls.Add(Me.dgvContent)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmQHUpdate"
        Me.Text = "蓝岭金属上传程序"
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlLeftTop.ResumeLayout(False)
        Me.pnlLeftTop.PerformLayout()
        CType(Me.dgvContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctmList.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cblHospital As System.Windows.Forms.CheckedListBox
    Friend WithEvents dgvContent As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdMPSet As System.Windows.Forms.Button
    Friend WithEvents cmdQHSet As System.Windows.Forms.Button
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents cmdPrintCard As System.Windows.Forms.Button
    Friend WithEvents colNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colHospital As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPatient As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAcceptDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFinishdate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRemark As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colColor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProduct As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMeterial As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents cboCard As System.Windows.Forms.ComboBox
    Friend WithEvents Pdoc As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents ctmList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlLeftTop As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents radUploaded As System.Windows.Forms.RadioButton
    Friend WithEvents radUnLoad As System.Windows.Forms.RadioButton
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button

End Class
