<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMPSet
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lvMeterial = New System.Windows.Forms.ListView
        Me.txtSelected = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lvSelectPro = New System.Windows.Forms.ListView
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.tvProduct = New System.Windows.Forms.TreeView
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lvMeterial)
        Me.GroupBox1.Controls.Add(Me.txtSelected)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(189, 522)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "德国材料列表"
        '
        'lvMeterial
        '
        Me.lvMeterial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvMeterial.FullRowSelect = True
        Me.lvMeterial.Location = New System.Drawing.Point(3, 38)
        Me.lvMeterial.Name = "lvMeterial"
        Me.lvMeterial.Size = New System.Drawing.Size(183, 481)
        Me.lvMeterial.TabIndex = 0
        Me.lvMeterial.UseCompatibleStateImageBehavior = False
        Me.lvMeterial.View = System.Windows.Forms.View.List
        '
        'txtSelected
        '
        Me.txtSelected.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtSelected.Location = New System.Drawing.Point(3, 17)
        Me.txtSelected.Name = "txtSelected"
        Me.txtSelected.ReadOnly = True
        Me.txtSelected.Size = New System.Drawing.Size(183, 21)
        Me.txtSelected.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lvSelectPro)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(189, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(374, 522)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "和左侧德国材料对应的义齿产品列表"
        '
        'lvSelectPro
        '
        Me.lvSelectPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvSelectPro.FullRowSelect = True
        Me.lvSelectPro.Location = New System.Drawing.Point(3, 17)
        Me.lvSelectPro.Name = "lvSelectPro"
        Me.lvSelectPro.Size = New System.Drawing.Size(368, 502)
        Me.lvSelectPro.TabIndex = 0
        Me.lvSelectPro.UseCompatibleStateImageBehavior = False
        Me.lvSelectPro.View = System.Windows.Forms.View.List
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.tvProduct)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox3.Location = New System.Drawing.Point(563, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(255, 522)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "已有产品列表"
        '
        'tvProduct
        '
        Me.tvProduct.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvProduct.Location = New System.Drawing.Point(3, 17)
        Me.tvProduct.Name = "tvProduct"
        Me.tvProduct.Size = New System.Drawing.Size(249, 502)
        Me.tvProduct.TabIndex = 0
        '
        'frmMPSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(818, 522)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmMPSet"
        Me.Text = "德国材料上传程序"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents tvProduct As System.Windows.Forms.TreeView
    Friend WithEvents lvMeterial As System.Windows.Forms.ListView
    Friend WithEvents lvSelectPro As System.Windows.Forms.ListView
    Friend WithEvents txtSelected As System.Windows.Forms.TextBox
End Class
