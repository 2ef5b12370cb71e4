Imports System.IO
Imports lanteNia
Imports Xunit

' lanteNia's start on a Drarolio.sql database, and the database settings dialog (frmLoginDB).
Public Class StartTests
    <Fact>
    Public Sub MainWindowLoadsClinicsAndCardTemplates()
        ' No order service is started here, and the window still loads without any message box.
        CreateDatabase("start")
        SqlCommandExecute("insert into Product (Name, kind) values ('烤瓷牙', '固定')")
        SqlCommandExecute("insert into braderixProSet (braderixMeterialID, ProductID) values ('1001', 1)")
        SqlCommandExecute("insert into mechanic (FactureNo, HName, InputDate, AcceptDate) values ('A1', '城东诊所', getdate(), getdate())")
        SqlCommandExecute("insert into mdetail (MID, ToothKind, TPosition) values (1, '烤瓷牙', '11')")
        ' A tb_mb row with mblx 1 is offered in cboCard as a card template.
        SqlCommandExecute("insert into tb_mb (mbname, mblx) values ('订单卡', 1)")
        Using closer As New DialogCloser, main As New frmQHUpdate
            main.Show()
            Assert.Empty(closer.Messages)
            Assert.Equal("城东诊所", main.cblHospital.GetItemText(main.cblHospital.Items(0)))
            Assert.Equal("订单卡", main.cboCard.Text)
            ' cmdUpdate stays disabled until a search has filled the grid.
            Assert.False(main.cmdUpdate.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectionSavesGoodSettingsOnly()
        ' CreateDatabase has written regedit.xml, and the dialog reads the database name from it.
        Dim db As String = CreateDatabase("settings")
        Dim regedit As String = Path.Combine(Application.StartupPath, "regedit.xml")
        Using closer As New DialogCloser, dialog As New frmLoginDB
            dialog.Show()
            Assert.Equal(db, dialog.txtDB.Text)
            ' Index 2 is the layout that strSoftKind reads back as "2" after saving.
            dialog.cboSoft.SelectedIndex = 2
            dialog.txtDBPass.Text = "wrong"
            Dim before As String = File.ReadAllText(regedit)
            Raise(dialog, "cmdTest_Click")
            ' A failed connection test leaves regedit.xml unchanged.
            Assert.Equal(before, File.ReadAllText(regedit))
            dialog.txtDBPass.Text = "123"
            Raise(dialog, "cmdTest_Click")
            Assert.Equal({"数据库连接失败。", "数据库连接成功。"}, closer.Messages)
        End Using
        ' The next start reads the saved layout and database back.
        Assert.Contains("initial catalog=" & db, DataBase_ConnectionString())
        Assert.Equal("2", strSoftKind)
    End Sub

    <Fact>
    Public Sub CreateTablesRunsDraroliobThroughOsql()
        ' The database does not exist yet; cmdCreatDB_Click creates it, with its tables, under
        ' this name.
        Dim db As String = "created_" & DateTime.Now.Ticks
        WriteRegedit("0", db)
        Using closer As New DialogCloser, dialog As New frmLoginDB
            dialog.Show()
            Raise(dialog, "cmdCreatDB_Click")
            Assert.Equal({"创建成功。"}, closer.Messages)
        End Using
        Assert.Equal(1, GetDataResult("select mbid from tb_mb").Columns.Count)
        ' The created database already holds the tb_xm row that the query looks for.
        Assert.True(GetDataResult("select xmid from tb_xm where xmname='二维码keywords'").Rows.Count = 1)
    End Sub
End Class
