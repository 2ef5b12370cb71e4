''' <summary>
''' Loads the company name from a local table chosen by strSoftKind into txtCapName, then checks the
''' typed credentials with the BradeRix web client on login. Login proceeds only if authentication
''' returns "000000" and the registered caption equals txtCapName. The fetched code is then saved
''' with the credentials in braderixUser, and both fields are locked. Any exception is shown in a
''' message box.
''' </summary>
Public Class frmQHLogin

    Private Sub frmQHLogin_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strSql As String = ""
            ' Each kind keeps the name in a different table; a value other than "1" or "2" reads
            ' the CapName row of systemset.
            If strSoftKind = "2" Then
                strSql = "select top 1 Name from info"
            ElseIf strSoftKind = "1" Then
                strSql = "select corp from base"
            Else
                strSql = "select Value1 from systemset where Kind='CapName'"
            End If
            Dim rstResult As DataTable
            rstResult = GetDataResult(strSql)
            If rstResult.Rows.Count > 0 Then
                txtCapName.Text = rstResult.Rows(0)(0)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub cmdLogin_Click(sender As System.Object, e As System.EventArgs) Handles cmdLogin.Click
        Try
            If Trim(txtPassName.Text) = "" Or Trim(txtUserName.Text) = "" Then Exit Sub
            Dim bolResult As String = CALRONOR.BradeRix.WebClient.BradeRixWebClient.Authentication(txtUserName.Text, txtPassName.Text)
            If bolResult <> "000000" Then
                MsgBox("登录失败，请联系商家。")
                Exit Sub
            End If

            bolResult = CALRONOR.BradeRix.WebClient.BradeRixWebClient.GetCustCaption(txtUserName.Text, txtPassName.Text)
            ' A mismatch with the name loaded at form load blocks login.
            If bolResult <> txtCapName.Text Then
                MsgBox("贵公司在网络上注册的名称为：" & bolResult & ".与系统设置-基本信息中的定义不符。")
                Exit Sub
            End If

            txtCoder.Text = CALRONOR.BradeRix.WebClient.BradeRixWebClient.GetCustShiBieMa(txtUserName.Text, txtPassName.Text)

            ' An empty code stops silently, leaving nothing saved and the fields editable.
            If txtCoder.Text = "" Then
                Exit Sub
            End If

            SqlCommandExecute("insert into braderixUser (UserName,UserPass,UserCoder) values ('" & Replace(txtUserName.Text, "'", "''") & "','" & Replace(txtPassName.Text, "'", "''") & "','" & Replace(txtCoder.Text, "'", "''") & "')")

            lblMsg.Text = "登录成功"
            txtPassName.ReadOnly = True
            txtUserName.ReadOnly = True

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
