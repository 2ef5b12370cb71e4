''' <summary>
''' Lets the user enter SQL Server connection settings, test them and save them. On load, the fields
''' are filled from children 7 to 11 of the second top-level node of regedit.xml, which is read into
''' the shared xmlInfo document. The test button opens a connection with the entered values. Only if
''' that succeeds does it write them back to the same positions and save the file. The create button
''' passes the fields to CreateDataBase, while CreateHeng9 sends a CREATE DATABASE through master
''' with fixed file paths and sizes.
''' </summary>
Public Class frmLoginDB

    Private Sub frmLoginDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Nodes are read by position, so the element order must match indices 7 to 11. Any
            ' failure, such as a missing file or too few children, is shown in a message box and
            ' leaves the remaining fields unfilled.
            xmlInfo.Load(Application.StartupPath & "\regedit.xml")
            Me.txtSvr.Text = xmlInfo.ChildNodes(1).ChildNodes(8).InnerText
            Me.txtDB.Text = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(9).InnerText
            Me.txtDBUser.Text = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(10).InnerText
            Me.txtDBPass.Text = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(11).InnerText
            ' A stored "1" or "2" selects that combo item, and any other text falls back to index
            ' 0.
            If xmlInfo.ChildNodes.Item(1).ChildNodes.Item(7).InnerText = "1" Then
                Me.cboSoft.SelectedIndex = 1
            ElseIf xmlInfo.ChildNodes.Item(1).ChildNodes.Item(7).InnerText = "2" Then
                Me.cboSoft.SelectedIndex = 2
            Else
                Me.cboSoft.SelectedIndex = 0
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        If IsDBOk(txtSvr.Text) Then
            MsgBox("数据库连接成功。")
            ' The combo index is stored as text, so "0", "1" or "2" round-trips through child 7 on
            ' the next load.
            strSoftKind = CStr(cboSoft.SelectedIndex)
            xmlInfo.ChildNodes.Item(1).ChildNodes.Item(7).InnerText = CStr(cboSoft.SelectedIndex)
            xmlInfo.ChildNodes.Item(1).ChildNodes.Item(8).InnerText = txtSvr.Text
            xmlInfo.ChildNodes.Item(1).ChildNodes.Item(9).InnerText = txtDB.Text
            xmlInfo.ChildNodes.Item(1).ChildNodes.Item(10).InnerText = txtDBUser.Text
            xmlInfo.ChildNodes.Item(1).ChildNodes.Item(11).InnerText = txtDBPass.Text
            xmlInfo.Save(Application.StartupPath & "\regedit.xml")
        Else
            MsgBox("数据库连接失败。")
        End If
    End Sub


    Private Sub cmdCreatDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreatDB.Click
        Try
            If CreateDataBase(Me.txtDBUser.Text, Me.txtDBPass.Text, Me.txtSvr.Text, Me.txtDB.Text) Then
                MsgBox("创建成功。")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when Open succeeds. Finally closes the connection on both paths.
    ''' </summary>
    Private Function IsDBOk(ByVal strDBName As String) As Boolean
        Dim strcon As String
        strcon = "data source=" & txtSvr.Text & ";initial catalog=" & txtDB.Text & ";uid=" & txtDBUser.Text & ";pwd= " & txtDBPass.Text & ""
        Dim sqll As New System.Data.SqlClient.SqlConnection
        sqll.ConnectionString = strcon
        Try
            sqll.Open()
        Catch ex As Exception
            Return False
        Finally
            sqll.Close()
        End Try
        Return True
    End Function
    Private Sub CreateHeng9()
        Dim strDataFile As String = "C:\Heng9.mdf"
        Dim strLogFile As String = "C:\Heng9.ldf"


        ' Closing brackets in the name are doubled so it stays one bracketed identifier, for
        ' example a]b becomes [a]]b].
        Dim strSQL As String = _
        "CREATE DATABASE [" & Me.txtDB.Text.Replace("]", "]]") & "]" & _
        " ON PRIMARY (NAME = Heng9_Data, " & _
        " FILENAME = '" & strDataFile & "', " & _
        " SIZE = 3MB, " & _
        " MAXSIZE = 50MB, " & _
        " FILEGROWTH = 10%) " & _
        " LOG ON (NAME = Heng9_Log, " & _
        " FILENAME = '" & strLogFile & "', " & _
        " SIZE = 1MB, " & _
        " MAXSIZE = 50MB, " & _
         " FILEGROWTH = 10%) "
        ' Uses master as the catalog because the target database does not exist yet.
        Dim strcon As String = "data source=" & txtSvr.Text & ";initial catalog=master;uid=" & txtDBUser.Text & ";pwd= " & txtDBPass.Text & ""

        Dim sqll As New System.Data.SqlClient.SqlConnection(strcon)
        sqll.Open()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, sqll)

        command.CommandType = CommandType.Text
        command.ExecuteNonQuery()
        sqll.Close()
    End Sub
End Class
