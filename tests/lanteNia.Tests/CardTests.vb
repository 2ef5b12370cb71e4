Imports System.Drawing
Imports System.Drawing.Printing
Imports lanteNia
Imports Xunit
Imports ZXing

' Order cards printed from the grid through DentalLibrary's template printing, into page images.
Public Class CardTests
    ''' <summary>A card template on the 100×150 mm paper: texts, tooth chart, barcode and a line.</summary>
    Private Shared Sub CardTemplate()
        SqlCommandExecute("insert into tb_mb (mbname, zzid, mblx) values ('订单卡', 1, 1)")
        For Each item As String In {"2, 10, 60", "3, 20, 60", "5, 30, 60", "16, 40, 60", "33, 50, 5", "38, 50, 60"}
            Dim v() As String = item.Split(","c)
            SqlCommandExecute("insert into tb_xmys (xmid, ztid, size, x, y, mbid, xmsizeh, xmsizew) values (" & v(0) & ", '宋体', 9, " & v(1) & ", " & v(2) & ", 1, 5, 40)")
        Next
        SqlCommandExecute("insert into tb_xmys (xmid, x, y, mbid, xmsizeh, xmsizew, ztid) values (-2, 5, 5, 1, 160, 40, 'Code 128')")
        SqlCommandExecute("insert into tb_xmys (xmid, x, y, mbid, xmsizeh, xmsizew) values (0, 90, 5, 1, 1, 140)")
    End Sub

    ''' <summary>Prints the document the form prepared, as its preview does, and returns the pages.</summary>
    Private Shared Function Pages(main As frmQHUpdate) As List(Of Bitmap)
        Dim preview As New PreviewPrintController
        main.Pdoc.PrintController = preview
        main.Pdoc.Print()
        Return preview.GetPreviewPageInfo().Select(Function(p) New Bitmap(p.Image)).ToList()
    End Function

    Private Shared Function Barcode(card As Bitmap) As Result
        Dim reader As New BarcodeReader With {.Options = New Common.DecodingOptions With {.TryHarder = True, .PossibleFormats = {BarcodeFormat.CODE_128}}}
        Return reader.Decode(card)
    End Function

    Private Shared Function Png(page As Bitmap) As Byte()
        Using stream As New IO.MemoryStream
            page.Save(stream, Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub EveryCardOrTheCurrentOnePrintsWithItsBarcodeAndFields()
        StartService()
        CreateDatabase("cards")
        OrdersTests.HomeOrders()
        CardTemplate()
        ' The first card has no doctor, patient, remark, finish time or colour.
        SqlCommandExecute("update mechanic set DName = null, PName = null, Remark = null, FinishDate = null where FactureNo = 'A1'")
        SqlCommandExecute("update mdetail set color = null where MID = 1")
        Using closer As New DialogCloser, main As frmQHUpdate = OrdersTests.OpenMain()
            OrdersTests.Search(main, False)
            Raise(main, "cmdPrintCard_Click")
            Dim cards As List(Of Bitmap) = Pages(main)
            Assert.Equal({"LL01A1", "LL01A2"}, cards.Select(Function(c) Barcode(c).Text))
            ' Text is drawn beside the barcode: the fields, the products and the chart.
            Dim left As Single = Barcode(cards(0)).ResultPoints.Min(Function(p) p.X)
            Dim ink As Integer = 0
            For x As Integer = 0 To CInt(left) - 10
                For y As Integer = 0 To cards(0).Height - 1
                    If cards(0).GetPixel(x, y).GetBrightness() < 0.5 Then ink += 1
                Next
            Next
            Assert.True(ink > 200, "text ink: " & ink)

            main.dgvContent.CurrentCell = main.dgvContent.Rows(2).Cells(0)
            Raise(main, "tsmPrint_Click")
            Assert.Equal({"LL01A2"}, Pages(main).Select(Function(c) Barcode(c).Text))
            ' From a card's second row the menu prints the whole card, the page 打印卡片 printed.
            main.dgvContent.CurrentCell = main.dgvContent.Rows(1).Cells(0)
            Raise(main, "tsmPrint_Click")
            Assert.Equal(Png(cards(0)), Png(Pages(main).Single()))
            Assert.Equal({"PrintPreviewDialog1", "PrintPreviewDialog1", "PrintPreviewDialog1"}, closer.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SecondLayoutCardPrintsItsToothPositions()
        StartService()
        CreateDatabase("jxcards", "1")
        OrdersTests.JxOrders()
        CardTemplate()
        Using closer As New DialogCloser, main As frmQHUpdate = OrdersTests.OpenMain()
            OrdersTests.Search(main, False)
            Raise(main, "cmdPrintCard_Click")
            Assert.Equal({"LL01J1"}, Pages(main).Select(Function(c) Barcode(c).Text))
            Assert.Equal({"PrintPreviewDialog1"}, closer.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub TemplateWithoutIdEndsThePrint()
        StartService()
        CreateDatabase("card0")
        OrdersTests.HomeOrders()
        SqlCommandExecute("set identity_insert tb_mb on")
        SqlCommandExecute("insert into tb_mb (mbid, mbname, mblx) values (0, '订单卡', 1)")
        Using closer As New DialogCloser, main As frmQHUpdate = OrdersTests.OpenMain()
            OrdersTests.Search(main, False)
            ' Stops a print that keeps asking for pages, in the preview or in the print below.
            Dim printed As Integer = 0
            AddHandler main.Pdoc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                                printed += 1
                                                If printed = 20 Then e.HasMorePages = False
                                            End Sub
            Raise(main, "cmdPrintCard_Click")
            ' Whether the preview asked for its pages before it was closed depends on the machine,
            ' so the pages are counted from a print of the document itself, with the cap restarted.
            printed = 0
            Assert.Single(Pages(main))
            Assert.Equal("未指定打印格式，请在本机设置中进行指定！", main.txtMsg.Text)
            Assert.Equal({"未指定打印格式，请在本机设置中进行指定！", "PrintPreviewDialog1"}, closer.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub NothingSearchedOrNoTemplateIsReported()
        CreateDatabase("nocards")
        Using closer As New DialogCloser, main As New frmQHUpdate
            main.Show()
            Raise(main, "cmdPrintCard_Click")
            Assert.Equal("没有要打印的订单信息，请选中表格中的内容然后在点击打印。", main.txtMsg.Text)
            Raise(main, "tsmPrint_Click")
            Assert.Equal("没有要打印的订单信息。", main.txtMsg.Text)
            OrdersTests.HomeOrders()
            main.dtpStart.Value = New DateTime(2026, 11, 1)
            Raise(main, "cmdRefresh_Click")
            OrdersTests.Search(main, False)
            Raise(main, "cmdPrintCard_Click")
            Assert.Equal("请选择卡片格式，如果没有可选的格式，请到星辰软件中进行设置", main.txtMsg.Text)
            Assert.Empty(closer.Messages)
        End Using
    End Sub
End Class
