' Test helpers: a fresh database on the SQL Server stand-in that tests/run.sh starts (port 14330),
' made by Drarolio.sql and named in regedit.xml beside the test runner, where lanteNia reads it;
' the order-service stand-in hosted in this process at the address App.config names; a closer for
' the modal boxes the forms show, which records their text; and calls of the forms' event handlers.
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Xunit

Public Module LabTest
    Public Const Server As String = "127.0.0.1,14330"
    Private ReadOnly service As New Lazy(Of ServiceModel.ServiceHost)(
        Function() BradeRix.StandIn.BradeRixService.Start("http://127.0.0.1:18082/BradeRixService.asmx", Nothing))

    Public Sub StartService()
        Assert.NotNull(service.Value)
    End Sub

    Public Function CreateDatabase(name As String, Optional softKind As String = "0") As String
        ' As lanteNia's start does (My.MyApplication), forms install no synchronization context.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim db As String = name & "_" & DateTime.Now.Ticks
        WriteRegedit(softKind, db)
        Dim script As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Drarolio.sql"))
        For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If batch.Trim <> "" Then SqlCommandExecute(batch)
        Next
        Return db
    End Function

    Public Sub WriteRegedit(softKind As String, db As String, Optional password As String = "123")
        File.WriteAllText(Path.Combine(Application.StartupPath, "regedit.xml"),
            "<?xml version=""1.0"" encoding=""utf-8""?><item><isRemember /><server /><datasource /><uid /><pwd /><username /><uPwd />" &
            "<SoftKind>" & softKind & "</SoftKind><SName>" & Server & "</SName><DBName>" & db & "</DBName>" &
            "<DBUser>sa</DBUser><DBPass>" & password & "</DBPass></item>")
    End Sub

    Public Sub Raise(target As Object, handler As String, Optional args As EventArgs = Nothing)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {target, If(args, EventArgs.Empty)})
    End Sub

    ''' <summary>Closes every modal form as it opens and keeps its text (a message box's message).</summary>
    Public Class DialogCloser
        Implements IDisposable
        Public ReadOnly Messages As New List(Of String)
        ''' <summary>Runs on a modal form that is not a message box before it is closed.</summary>
        Public Answer As Action(Of Form)
        Private WithEvents ticker As New Timer With {.Interval = 50, .Enabled = True}

        Private Sub Tick(sender As Object, e As EventArgs) Handles ticker.Tick
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If f.Modal Then
                    Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Messages.Add(If(text Is Nothing, f.Name, CStr(text.GetValue(f))))
                    If text Is Nothing AndAlso Answer IsNot Nothing Then Answer(f)
                    f.Close()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ticker.Dispose()
        End Sub
    End Class
End Module
