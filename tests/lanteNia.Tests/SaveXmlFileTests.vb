Imports System.IO
Imports DentalLibrary.xmlfile
Imports Xunit

Public Class SaveXmlFileTests
    ''' <summary>
    ''' Wraps the body in a SystemSet root, writes it to a new temporary file and returns that
    ''' file's path.
    ''' </summary>
    Private Shared Function SetXml(body As String) As String
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllText(path, "<?xml version=""1.0"" encoding=""utf-8""?><SystemSet>" & body & "</SystemSet>")
        Return path
    End Function

    <Fact>
    Public Sub ReadsThePrinterUnderStart()
        ' The value is the text of the SaveForm element inside Start.
        Dim xmlfile As SaveXmlFile = New SaveXmlFile(SetXml("<Start><SaveForm>Card printer</SaveForm></Start>"))
        Assert.Equal("Card printer", xmlfile.ReadXmlNodeValue("Start", "SaveForm"))
    End Sub

    <Fact>
    Public Sub MissingNodeOrElementGivesEmptyText()
        ' FrmQHUpdate tests the result with a plain Or, so it must never be Nothing.
        Dim noNode As SaveXmlFile = New SaveXmlFile(SetXml("<Other><SaveForm>x</SaveForm></Other>"))
        Assert.Equal("", noNode.ReadXmlNodeValue("Start", "SaveForm"))
        Dim noElement As SaveXmlFile = New SaveXmlFile(SetXml("<Start><S0/></Start>"))
        Dim strxml As String = noElement.ReadXmlNodeValue("Start", "SaveForm")
        ' Or evaluates both sides, so a Nothing result would throw at Trim and not pass; the
        ' assertion therefore holds only for a non-Nothing blank.
        Assert.True(IsNothing(strxml) Or strxml.Trim = "")
    End Sub
End Class
