' Shared helpers for a SQL Server client. Every data method builds a fresh SqlConnection from
' DataBase_ConnectionString, which rereads regedit.xml beside the executable on each call and also
' refreshes the module-wide strSoftKind. GetDataResult, GetDataResultFirst, UpdateTable and
' SqlCommandExecute each open that connection, run one text command and close it in a Finally
' block, so no connection outlives a call. CreateDataBase runs a SQL script through osql.exe,
' using QuoteArgument to escape each argument. ChrToPos, getToothPositionArr and getToothPos turn
' encoded tooth-position strings into readable lists.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Xml
Module modFunction

    Public Const OrderTableName As String = "Order"
    Public Const OrderDetTableName As String = "OrderDet"
    Public Const MaterialTableName As String = "Material"

    ''' <summary>
    ''' Shared XML document that DataBase_ConnectionString reloads from disk on every call, so its
    ''' content reflects the file at the last database call rather than at startup.
    ''' </summary>
    Public xmlInfo As XmlDocument = New XmlDocument
    Public strUserName As String = ""
    Public strPassWord As String = ""
    ''' <summary>
    ''' DataBase_ConnectionString overwrites this from the config file on each call, so a value
    ''' assigned in code lasts only until the next database call.
    ''' </summary>
    Public strSoftKind As String = "0" '软件登陆模式 '0 表示 数据库上传软件，1 下载软件

    ''' <summary>
    ''' With Kind 0 this writes the pending changes of dt back to the database. The
    ''' SqlCommandBuilder attached to the adapter derives INSERT, UPDATE and DELETE commands from
    ''' SqlString, so SqlString must be a SELECT over one table that returns its primary key or a
    ''' unique column. Any other Kind fills dt from SqlString instead. The function returns True
    ''' only when no exception occurs; errors propagate to the caller after the connection is
    ''' closed.
    ''' </summary>
    Public Function UpdateTable(ByVal dt As DataTable, ByVal SqlString As String, Optional ByVal Kind As Integer = 0) As Boolean
        UpdateTable = False
        Dim conn As SqlConnection
        conn = New SqlConnection
        conn.ConnectionString = DataBase_ConnectionString()

        If conn.State = ConnectionState.Open Then
            conn.Close()
            conn.Open()
        Else
            conn.Open()
        End If

        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand(SqlString, conn)
        Dim cb As New SqlCommandBuilder(da)
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Try
            If Kind = 0 Then
                ' Update sends commands only for rows whose RowState is Added, Modified or
                ' Deleted, so a table with no changes sends nothing and still returns True.
                da.Update(dt)
            Else
                da.Fill(dt)
            End If
        Finally
            conn.Close()
        End Try
        UpdateTable = True
    End Function

    ''' <summary>
    ''' Runs SqlString and returns its rows in a new DataTable, which is empty when the query
    ''' matches nothing. Any configuration, connection or SQL error propagates after the connection
    ''' is closed.
    ''' </summary>
    Public Function GetDataResult(ByVal SqlString As String) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection
        conn.ConnectionString = DataBase_ConnectionString()

        If conn.State = ConnectionState.Open Then
            conn.Close()
            conn.Open()
        Else
            conn.Open()
        End If

        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand(SqlString, conn)
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Finally
            conn.Close()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Follows the same query path as GetDataResult, but any exception, including a failure to read
    ''' regedit.xml or to connect, opens frmLoginDB as a modal dialog. The function then falls
    ''' through and returns Nothing, so callers must check for Nothing. The query is not retried
    ''' after the dialog closes.
    ''' </summary>
    Public Function GetDataResultFirst(ByVal SqlString As String) As DataTable
        Try
            Dim dt As New DataTable
            Dim conn As New SqlConnection
            conn.ConnectionString = DataBase_ConnectionString()

            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn.Open()
            Else
                conn.Open()
            End If

            Dim da As New SqlDataAdapter
            Dim cmd As New SqlCommand(SqlString, conn)
            cmd.CommandType = CommandType.Text
            da.SelectCommand = cmd
            Try
                da.Fill(dt)
            Finally
                conn.Close()
            End Try
            Return dt
        Catch ex As Exception
            Dim frm As New frmLoginDB
            frm.ShowDialog()
        End Try

    End Function

    ''' <summary>
    ''' Reads settings by position, not by element name. Under the document's second child node
    ''' (index 1), children 7 to 11 give the soft-kind flag, server, database, user and password in
    ''' that order, so inserting or reordering elements in regedit.xml shifts every value. A missing
    ''' file throws on Load, and too few nodes make InnerText throw on Nothing.
    ''' </summary>
    Public Function DataBase_ConnectionString() As String
        xmlInfo.Load(Application.StartupPath & "\regedit.xml")
        strSoftKind = xmlInfo.ChildNodes(1).ChildNodes(7).InnerText
        Dim _DataSource As String = xmlInfo.ChildNodes(1).ChildNodes(8).InnerText
        Dim _InitialCatalog As String = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(9).InnerText
        Dim _UID As String = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(10).InnerText
        Dim _PWD As String = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(11).InnerText
        ' Builds a SQL Server authentication string from the five values read above. It is rebuilt
        ' on every call, so edits to regedit.xml take effect on the next query without a restart.
        DataBase_ConnectionString = "data source=" & _DataSource & ";initial catalog=" & _InitialCatalog & ";uid=" & _UID & ";pwd= " & _PWD & ""
    End Function

    ''' <summary>
    ''' Reports whether a non-query affected any row. An empty SqlString returns False without
    ''' connecting, and zero affected rows returns False. Any other count returns True, including
    ''' -1, which SQL Server reports for statements such as DDL or when NOCOUNT is on. Exceptions
    ''' propagate after the connection is closed.
    ''' </summary>
    Public Function SqlCommandExecute(ByVal SqlString As String) As Boolean
        If (SqlString = "") Then
            SqlCommandExecute = False
            Exit Function
        End If
        Dim conn As SqlConnection
        conn = New SqlConnection
        conn.ConnectionString = DataBase_ConnectionString()
        Dim result As Integer

        If conn.State = ConnectionState.Closed Then
            conn.Open()
        Else
            conn.Close()
            conn.Open()
        End If

        Dim cmd As New SqlCommand(SqlString, conn)
        cmd.CommandType = CommandType.Text

        Try
            result = cmd.ExecuteNonQuery
        Finally
            conn.Close()
        End Try
        If result = 0 Then
            SqlCommandExecute = False
        Else
            SqlCommandExecute = True
        End If
    End Function

    ''' <summary>
    ''' Decodes a string of two-character pairs. A leading 1 to 4 picks one of four groups, and the
    ''' following character is appended to that group. A 5 sets strUp to the upper-jaw label and a 6
    ''' sets strDown to the lower-jaw label, each also consuming the following character, while any
    ''' other character is skipped alone. Example: "18215x" gives "8|1||" with strUp set. Both ByRef
    ''' outputs are cleared first, so they stay empty when no 5 or 6 appears.
    ''' </summary>
    Public Function ChrToPos(ByVal strPos As String, ByRef strUp As String, ByRef strDown As String) As String
        Dim ChengZhuPos As String = ""
        Dim UpNoZhou As String = ""
        Dim DownNoZhou As String = ""
        Dim Pos As String = ""
        Dim i As Integer = 0

        strUp = "" : strDown = ""
        strPos = Trim(strPos)
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim str3 As String = ""
        Dim str4 As String = ""
        For i = 0 To strPos.Length - 1

            ' Visual Basic honours assignments to i inside the For body, so i = i + 1 plus Next
            ' advances two positions and skips the consumed character. A group digit in the last
            ' position makes Substring(i + 1, 1) throw ArgumentOutOfRangeException.
            If (strPos.Substring(i, 1) = "1") Then
                str1 = str1 & strPos.Substring(i + 1, 1)
                i = i + 1

            ElseIf (strPos.Substring(i, 1) = "2") Then
                str2 = str2 & strPos.Substring(i + 1, 1)
                i = i + 1

            ElseIf (strPos.Substring(i, 1) = "3") Then
                str3 = str3 & strPos.Substring(i + 1, 1)
                i = i + 1
            ElseIf (strPos.Substring(i, 1) = "4") Then
                str4 = str4 & strPos.Substring(i + 1, 1)
                i = i + 1
            ElseIf (strPos.Substring(i, 1) = "5") Then '上颌
                strUp = "上颌"
                i = i + 1

            ElseIf (strPos.Substring(i, 1) = "6") Then
                strDown = "下颌"
                i = i + 1
            End If
        Next

        ' Joins the groups in order 1 to 4, always with three separators, so an input with no
        ' group digits gives "|||".
        Return str1 & "|" & str2 & "|" & str3 & "|" & str4
    End Function

    ''' <summary>
    ''' Returns True whenever osql starts and exits. A failure inside Drarolio.sql does not change
    ''' the result, and a missing osql.exe or script shows a message box and returns False.
    ''' </summary>
    Public Function CreateDataBase(ByVal UserName As String, ByVal Pwd As String, ByVal Sever As String, ByVal dbName As String) As Boolean
        Dim bolResult As Boolean = False
        Dim ChengZhuCon As Process = New Process
        ChengZhuCon.StartInfo.FileName = "osql.exe"
        ChengZhuCon.StartInfo.UseShellExecute = False
        ChengZhuCon.StartInfo.RedirectStandardInput = True
        ChengZhuCon.StartInfo.RedirectStandardOutput = True
        ChengZhuCon.StartInfo.RedirectStandardError = True
        ChengZhuCon.StartInfo.CreateNoWindow = True

        ' Passes osql these switches: -U user, -P password, -S server, -d database, and -i the
        ' script Drarolio.sql from the application folder. Each value goes through QuoteArgument
        ' so that spaces or quotes in it stay within one argument.
        Dim com As String = "-U " & QuoteArgument(UserName) & " -P " & QuoteArgument(Pwd) & " -S " & QuoteArgument(Sever) & " -d " & QuoteArgument(dbName) & "  -i " & QuoteArgument(System.Windows.Forms.Application.StartupPath & "\Drarolio.sql")
        Try
            ChengZhuCon.StartInfo.Arguments = com
            ChengZhuCon.Start()
            ' Closing standard input at once lets osql see end of input instead of waiting for
            ' typed commands.
            ChengZhuCon.StandardInput.Close()

            ' Output is read to the end before WaitForExit, because waiting first could stall once
            ' osql fills the redirected output pipe. The text is then discarded, which is why
            ' script errors never reach the result.
            ChengZhuCon.StandardOutput.ReadToEnd()  ''获取命令执行
            ChengZhuCon.WaitForExit()
            ChengZhuCon.Close()
            bolResult = True
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Wraps a value in double quotes following the Windows command-line parsing rules, so the
    ''' receiving program sees the value unchanged. Backslashes directly before a quote are doubled
    ''' and the quote is escaped, so a\"b becomes a\\\"b. Trailing backslashes are doubled because
    ''' the closing quote follows them, so C:\dir\ becomes "C:\dir\\". Nothing becomes an empty
    ''' quoted argument.
    ''' </summary>
    Private Function QuoteArgument(ByVal value As String) As String
        If value Is Nothing Then value = ""
        value = Regex.Replace(value, "(\\*)""", "$1$1\""")
        value = Regex.Replace(value, "(\\+)$", "$1$1")
        Return """" & value & """"
    End Function

    ''' <summary>
    ''' Turns a 32-character mask into a comma-separated list of two-digit tooth numbers, where any
    ''' character other than "0" selects a tooth. Positions 0–7 map to 18 down to 11, 8–15 to 21 up
    ''' to 28, 16–23 to 48 down to 41, and 24–31 to 31 up to 38. Example: a mask with only positions
    ''' 0 and 16 non-zero gives "18,48". A wrong length returns "", and Nothing throws on Length.
    ''' </summary>
    Public Function getToothPositionArr(ByVal positionStr As String) As String
        Dim returnStr As String
        Dim i As Integer
        Dim ChengZhuPos As ArrayList = New ArrayList
        If positionStr.Length <> 32 Then
            Return ""
        End If
        If positionStr.Substring(0, 1) <> "0" Then
            ChengZhuPos.Add("18")
        End If
        If positionStr.Substring(1, 1) <> "0" Then
            ChengZhuPos.Add("17")
        End If
        If positionStr.Substring(2, 1) <> "0" Then
            ChengZhuPos.Add("16")
        End If
        If positionStr.Substring(3, 1) <> "0" Then
            ChengZhuPos.Add("15")
        End If
        If positionStr.Substring(4, 1) <> "0" Then
            ChengZhuPos.Add("14")
        End If
        If positionStr.Substring(5, 1) <> "0" Then
            ChengZhuPos.Add("13")
        End If
        If positionStr.Substring(6, 1) <> "0" Then
            ChengZhuPos.Add("12")
        End If
        If positionStr.Substring(7, 1) <> "0" Then
            ChengZhuPos.Add("11")
        End If
        If positionStr.Substring(8, 1) <> "0" Then
            ChengZhuPos.Add("21")
        End If
        If positionStr.Substring(9, 1) <> "0" Then
            ChengZhuPos.Add("22")
        End If
        If positionStr.Substring(10, 1) <> "0" Then
            ChengZhuPos.Add("23")
        End If
        If positionStr.Substring(11, 1) <> "0" Then
            ChengZhuPos.Add("24")
        End If
        If positionStr.Substring(12, 1) <> "0" Then
            ChengZhuPos.Add("25")
        End If
        If positionStr.Substring(13, 1) <> "0" Then
            ChengZhuPos.Add("26")
        End If
        If positionStr.Substring(14, 1) <> "0" Then
            ChengZhuPos.Add("27")
        End If
        If positionStr.Substring(15, 1) <> "0" Then
            ChengZhuPos.Add("28")
        End If
        If positionStr.Substring(16, 1) <> "0" Then
            ChengZhuPos.Add("48")
        End If
        If positionStr.Substring(17, 1) <> "0" Then
            ChengZhuPos.Add("47")
        End If
        If positionStr.Substring(18, 1) <> "0" Then
            ChengZhuPos.Add("46")
        End If
        If positionStr.Substring(19, 1) <> "0" Then
            ChengZhuPos.Add("45")
        End If
        If positionStr.Substring(20, 1) <> "0" Then
            ChengZhuPos.Add("44")
        End If
        If positionStr.Substring(21, 1) <> "0" Then
            ChengZhuPos.Add("43")
        End If
        If positionStr.Substring(22, 1) <> "0" Then
            ChengZhuPos.Add("42")
        End If
        If positionStr.Substring(23, 1) <> "0" Then
            ChengZhuPos.Add("41")
        End If
        If positionStr.Substring(24, 1) <> "0" Then
            ChengZhuPos.Add("31")
        End If
        If positionStr.Substring(25, 1) <> "0" Then
            ChengZhuPos.Add("32")
        End If
        If positionStr.Substring(26, 1) <> "0" Then
            ChengZhuPos.Add("33")
        End If
        If positionStr.Substring(27, 1) <> "0" Then
            ChengZhuPos.Add("34")
        End If
        If positionStr.Substring(28, 1) <> "0" Then
            ChengZhuPos.Add("35")
        End If
        If positionStr.Substring(29, 1) <> "0" Then
            ChengZhuPos.Add("36")
        End If
        If positionStr.Substring(30, 1) <> "0" Then
            ChengZhuPos.Add("37")
        End If
        If positionStr.Substring(31, 1) <> "0" Then
            ChengZhuPos.Add("38")
        End If
        ' This check comes before Item(0), so a mask with every position "0" returns "" instead of
        ' failing on an empty list.
        If ChengZhuPos.Count = 0 Then
            Return ""
        End If
        returnStr = ChengZhuPos.Item(0).ToString
        For i = 1 To ChengZhuPos.Count - 1
            returnStr = returnStr & "," & ChengZhuPos.Item(i).ToString
        Next
        Return returnStr
    End Function

    ''' <summary>
    ''' Uses the same mask layout and numbering as getToothPositionArr and returns the same string
    ''' for the same input, including "" for a wrong length or no selected position. Only the join
    ''' step is written differently here.
    ''' </summary>
    Public Function getToothPos(ByVal Str As String) As String
        Dim PosStr As String = ""
        If (Str.Length <> 32) Then
            Return ""
        End If
        Dim ChengZhuPos As ArrayList = New ArrayList
        If (Str.Substring(0, 1) <> "0") Then

            ChengZhuPos.Add("18")

        End If
        If (Str.Substring(1, 1) <> "0") Then

            ChengZhuPos.Add("17")

        End If
        If (Str.Substring(2, 1) <> "0") Then
            ChengZhuPos.Add("16")

        End If
        If (Str.Substring(3, 1) <> "0") Then

            ChengZhuPos.Add("15")

        End If
        If (Str.Substring(4, 1) <> "0") Then

            ChengZhuPos.Add("14")

        End If
        If (Str.Substring(5, 1) <> "0") Then

            ChengZhuPos.Add("13")

        End If
        If (Str.Substring(6, 1) <> "0") Then

            ChengZhuPos.Add("12")

        End If
        If (Str.Substring(7, 1) <> "0") Then

            ChengZhuPos.Add("11")

        End If
        If (Str.Substring(8, 1) <> "0") Then

            ChengZhuPos.Add("21")

        End If
        If (Str.Substring(9, 1) <> "0") Then

            ChengZhuPos.Add("22")

        End If
        If (Str.Substring(10, 1) <> "0") Then

            ChengZhuPos.Add("23")

        End If
        If (Str.Substring(11, 1) <> "0") Then

            ChengZhuPos.Add("24")

        End If
        If (Str.Substring(12, 1) <> "0") Then

            ChengZhuPos.Add("25")

        End If
        If (Str.Substring(13, 1) <> "0") Then

            ChengZhuPos.Add("26")

        End If
        If (Str.Substring(14, 1) <> "0") Then

            ChengZhuPos.Add("27")

        End If
        If (Str.Substring(15, 1) <> "0") Then

            ChengZhuPos.Add("28")

        End If

        If (Str.Substring(16, 1) <> "0") Then

            ChengZhuPos.Add("48")

        End If
        If (Str.Substring(17, 1) <> "0") Then

            ChengZhuPos.Add("47")

        End If
        If (Str.Substring(18, 1) <> "0") Then
            ChengZhuPos.Add("46")

        End If
        If (Str.Substring(19, 1) <> "0") Then

            ChengZhuPos.Add("45")

        End If
        If (Str.Substring(20, 1) <> "0") Then

            ChengZhuPos.Add("44")

        End If
        If (Str.Substring(21, 1) <> "0") Then

            ChengZhuPos.Add("43")

        End If
        If (Str.Substring(22, 1) <> "0") Then

            ChengZhuPos.Add("42")

        End If
        If (Str.Substring(23, 1) <> "0") Then

            ChengZhuPos.Add("41")

        End If
        If (Str.Substring(24, 1) <> "0") Then

            ChengZhuPos.Add("31")

        End If
        If (Str.Substring(25, 1) <> "0") Then

            ChengZhuPos.Add("32")

        End If
        If (Str.Substring(26, 1) <> "0") Then

            ChengZhuPos.Add("33")

        End If
        If (Str.Substring(27, 1) <> "0") Then

            ChengZhuPos.Add("34")

        End If
        If (Str.Substring(28, 1) <> "0") Then

            ChengZhuPos.Add("35")

        End If
        If (Str.Substring(29, 1) <> "0") Then

            ChengZhuPos.Add("36")

        End If
        If (Str.Substring(30, 1) <> "0") Then

            ChengZhuPos.Add("37")

        End If
        If (Str.Substring(31, 1) <> "0") Then
            ChengZhuPos.Add("38")

        End If

        ' PosStr starts as "", so it remains "" when no position was selected. Later items are
        ' appended with a comma so that no separator leads or trails.
        If ChengZhuPos.Count > 0 Then
            PosStr = (ChengZhuPos.Item(0))
        End If
        If (ChengZhuPos.Count > 1) Then
            Dim m As Integer = 0
            For m = 1 To ChengZhuPos.Count - 1
                PosStr = PosStr & "," & ChengZhuPos.Item(m)
            Next
        End If

        Return PosStr
    End Function

End Module
