<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoginDB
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSvr = New System.Windows.Forms.TextBox
        Me.txtDB = New System.Windows.Forms.TextBox
        Me.txtDBUser = New System.Windows.Forms.TextBox
        Me.txtDBPass = New System.Windows.Forms.TextBox
        Me.cmdTest = New System.Windows.Forms.Button
        Me.cmdCreatDB = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.cboSoft = New System.Windows.Forms.ComboBox
        Me.lblMsg = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(83, 98)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "服务器："
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(83, 140)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "数据库："
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(83, 182)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "登录名："
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(83, 224)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 12)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "密钥："
        '
        'txtSvr
        '
        Me.txtSvr.Location = New System.Drawing.Point(154, 94)
        Me.txtSvr.Name = "txtSvr"
        Me.txtSvr.Size = New System.Drawing.Size(183, 21)
        Me.txtSvr.TabIndex = 2
        Me.txtSvr.Text = "192.168.1.1"
        '
        'txtDB
        '
        Me.txtDB.Location = New System.Drawing.Point(154, 136)
        Me.txtDB.Name = "txtDB"
        Me.txtDB.Size = New System.Drawing.Size(183, 21)
        Me.txtDB.TabIndex = 2
        Me.txtDB.Text = "heng9"
        '
        'txtDBUser
        '
        Me.txtDBUser.Location = New System.Drawing.Point(154, 178)
        Me.txtDBUser.Name = "txtDBUser"
        Me.txtDBUser.Size = New System.Drawing.Size(183, 21)
        Me.txtDBUser.TabIndex = 2
        Me.txtDBUser.Text = "sa"
        '
        'txtDBPass
        '
        Me.txtDBPass.Location = New System.Drawing.Point(154, 220)
        Me.txtDBPass.Name = "txtDBPass"
        Me.txtDBPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDBPass.Size = New System.Drawing.Size(183, 21)
        Me.txtDBPass.TabIndex = 2
        Me.txtDBPass.Text = "123"
        '
        'cmdTest
        '
        Me.cmdTest.Location = New System.Drawing.Point(85, 285)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(127, 31)
        Me.cmdTest.TabIndex = 3
        Me.cmdTest.Text = "测试连接"
        Me.cmdTest.UseVisualStyleBackColor = True
        '
        'cmdCreatDB
        '
        Me.cmdCreatDB.Location = New System.Drawing.Point(222, 285)
        Me.cmdCreatDB.Name = "cmdCreatDB"
        Me.cmdCreatDB.Size = New System.Drawing.Size(127, 31)
        Me.cmdCreatDB.TabIndex = 3
        Me.cmdCreatDB.Text = "新建上传表"
        Me.cmdCreatDB.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(83, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "义齿软件："
        '
        'cboSoft
        '
        Me.cboSoft.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSoft.FormattingEnabled = True
        Me.cboSoft.Items.AddRange(New Object() {"恒久软件", "其他软件a", "其它软件b"})
        Me.cboSoft.Location = New System.Drawing.Point(154, 53)
        Me.cboSoft.Name = "cboSoft"
        Me.cboSoft.Size = New System.Drawing.Size(183, 20)
        Me.cboSoft.TabIndex = 4
        '
        'lblMsg
        '
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(355, 270)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(93, 60)
        Me.lblMsg.TabIndex = 5
        Me.lblMsg.Text = "恒久软件用户执行此操作会，已定义的单据打印设置会被清空。"
        '
        'frmLoginDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 348)
        Me.Controls.Add(Me.cmdCreatDB)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cboSoft)
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.txtDBPass)
        Me.Controls.Add(Me.txtDBUser)
        Me.Controls.Add(Me.txtDB)
        Me.Controls.Add(Me.txtSvr)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLoginDB"
        Me.Text = "登录本地数据库"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSvr As System.Windows.Forms.TextBox
    Friend WithEvents txtDB As System.Windows.Forms.TextBox
    Friend WithEvents txtDBUser As System.Windows.Forms.TextBox
    Friend WithEvents txtDBPass As System.Windows.Forms.TextBox
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents cmdCreatDB As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboSoft As System.Windows.Forms.ComboBox
    Friend WithEvents lblMsg As System.Windows.Forms.Label
End Class
