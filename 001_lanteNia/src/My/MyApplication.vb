Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.lanteNia.My.Forms.frmQHUpdate
        End Sub
    End Class
End Namespace
