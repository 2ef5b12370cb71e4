Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' Under Mono a web-service call from the form thread hangs once Application.DoEvents has
            ' run (the upload loop does) while the forms' synchronization context is installed.
            WindowsFormsSynchronizationContext.AutoInstall = False
            Me.MainForm = Global.lanteNia.My.Forms.frmQHUpdate
        End Sub
    End Class
End Namespace
