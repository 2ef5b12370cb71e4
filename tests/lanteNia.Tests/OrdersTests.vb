Imports BradeRix.StandIn
Imports CALRONOR.BradeRix.WebClient
Imports lanteNia
Imports Xunit

' Searching and uploading orders for the three database layouts, and the position rules the
' upload rests on.
Public Class OrdersTests
    ''' <summary>
    ''' The search range that OpenMain sets: orders accepted at 00:00 on FirstDay and at 23:59 on
    ''' LastDay fall inside it, and one at 23:59 the day before FirstDay falls outside, so both ends
    ''' are shown to be inclusive.
    ''' </summary>
    Private Shared ReadOnly FirstDay As New DateTime(2026, 11, 2)
    Private Shared ReadOnly LastDay As New DateTime(2026, 11, 9)

    ''' <summary>Orders at both ends of the range and one just before it.</summary>
    Private Shared Function Day(d As DateTime, time As String) As String
        ' Builds a quoted SQL datetime literal, for example Day(FirstDay, "00:00:00") gives
        ' '2026-11-02 00:00:00'.
        Return "'" & d.ToString("yyyy-MM-dd") & " " & time & "'"
    End Function

    ''' <summary>
    ''' Seeds the stored account, whose code LL01 prefixes every order number in the grid (A1 shows
    ''' as LL01A1), and material 1001, which the braderixProSet rows point to. The orders must
    ''' already be inserted, because the refresh fills the clinic list from them.
    ''' </summary>
    Friend Shared Function OpenMain() As frmQHUpdate
        SqlCommandExecute("insert into braderixUser (UserName, UserPass, UserCoder) values ('heng9admin', '123456', 'LL01')")
        SqlCommandExecute("insert into braderixMeterial (MeterialName, MeterialID) values ('钴铬合金', 1001)")
        Dim main As New frmQHUpdate
        main.Show()
        main.dtpStart.Value = FirstDay
        main.dtpEnd.Value = LastDay
        Raise(main, "cmdRefresh_Click")
        Return main
    End Function

    ''' <summary>
    ''' Each grid row becomes "cell 0|cell 10|cell 13|cell 14": order number, product, positions and
    ''' the order's key. The loop stops at Count - 2, so the grid's last row is never included.
    ''' </summary>
    Friend Shared Function Search(main As frmQHUpdate, uploaded As Boolean) As List(Of String)
        ' As a click does, the chosen button is checked first and the other then unchecked.
        If uploaded Then main.radUploaded.Checked = True Else main.radUnLoad.Checked = True
        Raise(main, "cmdSearch_Click")
        Dim rows As New List(Of String)
        For i As Integer = 0 To main.dgvContent.Rows.Count - 2
            Dim r As DataGridViewRow = main.dgvContent.Rows(i)
            rows.Add(String.Join("|", {r.Cells(0).Value, r.Cells(10).Value, r.Cells(13).Value, r.Cells(14).Value}))
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Sorted ordinally so that the assertions do not depend on list order; 北 (U+5317) sorts before
    ''' 城 (U+57CE).
    ''' </summary>
    Private Shared Function Clinics(main As frmQHUpdate) As IEnumerable(Of String)
        Return main.cblHospital.Items.Cast(Of Object).Select(Function(o) main.cblHospital.GetItemText(o)).OrderBy(Function(n) n, StringComparer.Ordinal)
    End Function

    ''' <summary>
    ''' Sets the account's balance on the order service before the click; with a balance of 5 and
    ''' two orders uploaded, 3 is left.
    ''' </summary>
    Private Shared Sub Upload(main As frmQHUpdate, allowance As Integer)
        BradeRixService.SetBalance("heng9admin", allowance)
        Raise(main, "cmdUpdate_Click")
    End Sub

    ''' <summary>Layout "0": two orders in the range (at both ends), one just before it.</summary>
    Friend Shared Sub HomeOrders()
        ' Products 1 and 2 are both linked to material 1001; the identity values 1 and 2 are what
        ' the braderixProSet rows refer to.
        SqlCommandExecute("insert into Product (Name, kind) values ('半口义齿', '活动')")
        SqlCommandExecute("insert into Product (Name, kind) values ('烤瓷牙', '固定')")
        SqlCommandExecute("insert into braderixProSet (braderixMeterialID, ProductID) values ('1001', 1)")
        SqlCommandExecute("insert into braderixProSet (braderixMeterialID, ProductID) values ('1001', 2)")
        SqlCommandExecute("insert into mechanic (FactureNo, HName, DName, PName, PSex, PAge, AcceptDate, FinishDate, InputDate, Remark) values ('A1', '城东诊所', '李医生', '张三', '男', 40, " & Day(FirstDay, "00:00:00") & ", " & Day(LastDay, "10:00:00") & ", " & Day(FirstDay, "00:00:00") & ", '加急')")
        SqlCommandExecute("insert into mechanic (FactureNo, HName, DName, PName, PSex, PAge, AcceptDate, FinishDate, InputDate, Remark) values ('A2', '北门诊所', '李医生', '李四', '女', 30, " & Day(LastDay, "23:59:00") & ", " & Day(LastDay, "23:59:00") & ", " & Day(LastDay, "23:59:00") & ", '')")
        SqlCommandExecute("insert into mechanic (FactureNo, HName, DName, PName, PSex, PAge, AcceptDate, FinishDate, InputDate, Remark) values ('A3', '西城诊所', '王医生', '王五', '男', 50, " & Day(FirstDay.AddDays(-1), "23:59:00") & ", " & Day(LastDay, "10:00:00") & ", " & Day(FirstDay.AddDays(-1), "23:59:00") & ", '')")
        ' The MIDs 1, 2 and 3 are the identities of A1, A2 and A3. A1 has two 烤瓷牙 rows, which the
        ' grid merges into one row with positions "11,12"; A3's rows are never shown because A3 is
        ' outside the range.
        For Each detail As String In {"1, '半口义齿', '51', 'A1'", "1, '烤瓷牙', '11', 'A2'", "1, '烤瓷牙', '12', 'A2'", "2, '烤瓷牙', '21', 'A3'", "3, '烤瓷牙', '22', 'A3'"}
            SqlCommandExecute("insert into mdetail (MID, ToothKind, TPosition, color) values (" & detail & ")")
        Next
    End Sub

    <Fact>
    Public Sub HomeLayoutSearchesUploadsAndListsClinicsByState()
        StartService()
        CreateDatabase("layout0")
        HomeOrders()
        Using closer As New DialogCloser, main As frmQHUpdate = OpenMain()
            ' Only the clinics with not-uploaded orders in the range (the end day included) are listed.
            Assert.Equal({"北门诊所", "城东诊所"}, Clinics(main))
            ' A2 appears although it was accepted at 23:59 on LastDay, so the end day counts
            ' whole.
            Assert.Equal({"LL01A1|半口义齿|51|1", "LL01A1|烤瓷牙|11,12|1", "LL01A2|烤瓷牙|21|2"}, Search(main, False))

            Upload(main, 0)
            ' A balance of 0 is refused with the shortage message and nothing is uploaded, since
            ' the later upload still sends both orders.
            Assert.Equal("网络许可数量不足，请和千汇公司联系增加许可。", main.txtMsg.Text)
            Search(main, False)
            Upload(main, 5)
            Assert.Equal("上传成功。", main.txtMsg.Text)
            ' lanteNiaID holds one row per uploaded order: A1 and A2.
            Assert.Equal(2, GetDataResult("select MID from lanteNiaID").Rows.Count)
            Assert.Equal("3", BradeRixWebClient.GetMsgBalance("heng9admin", "123456"))
            Dim sent As DataTable = BradeRixWebClient.GetOrder("heng9admin", "123456", "LL01A1").Tables("OrderDet")
            ' Each row keeps its own jaw flags.
            Assert.Equal({"半口义齿|||||上颌", "烤瓷牙|12||||"}, sent.Rows.Cast(Of DataRow).Select(Function(r) r("ToothCaption") & "|" & r("Positions") & "|" & r("ShangE")))

            ' Once uploaded, the orders leave the not-uploaded search, and a refresh in that state
            ' lists no clinics. Checking 已上传 brings back all three grid rows and both clinics.
            Assert.Empty(Search(main, False))
            Raise(main, "cmdRefresh_Click")
            Assert.Empty(main.cblHospital.Items)
            Assert.Equal(3, Search(main, True).Count)
            Assert.Equal({"北门诊所", "城东诊所"}, Clinics(main))

            ' A new order beside the uploaded ones needs an allowance of one.
            SqlCommandExecute("insert into mechanic (FactureNo, HName, AcceptDate, InputDate) values ('A4', '城东诊所', " & Day(FirstDay, "09:00:00") & ", " & Day(FirstDay, "09:00:00") & ")")
            SqlCommandExecute("insert into mdetail (MID, ToothKind, TPosition) values (4, '烤瓷牙', '13')")
            Assert.Equal({"LL01A4|烤瓷牙|13|4"}, Search(main, False))
            Upload(main, 1)
            Assert.Equal("上传成功。", main.txtMsg.Text)
            Assert.Empty(closer.Messages)
        End Using
    End Sub

    ''' <summary>Search not uploaded, upload with allowance, and find the order under 已上传.</summary>
    Private Shared Sub SearchAndUpload(main As frmQHUpdate, expected As String, key As String)
        Assert.Equal({expected}, Search(main, False))
        Upload(main, 1)
        Assert.Equal("上传成功。", main.txtMsg.Text)
        ' Row 0 is the only row, because each test that uses this helper uploads one order.
        Assert.Equal(key, GetDataResult("select MID from lanteNiaID").Rows(0)(0).ToString)
        Assert.Empty(Search(main, False))
        Assert.Equal({expected}, Search(main, True))
    End Sub

    ''' <summary>Layout "1": the other lab program's tables, one order in the range and one after it.</summary>
    Friend Shared Sub JxOrders()
        ' The layout "1" tables: positions are kept in four columns, a_teeth to d_teeth, and each
        ' product is found through products.id, which braderixProSet links to material 1001.
        SqlCommandExecute("create table orders (order_id nvarchar(20) primary key, hospital nvarchar(50), doctor nvarchar(50), patient nvarchar(50), sex nvarchar(10), age int, indate datetime, preoutdate datetime, require nvarchar(200))")
        SqlCommandExecute("create table ordersdetail (order_id nvarchar(20), productid int, qty numeric(18,2), a_teeth nvarchar(20), b_teeth nvarchar(20), c_teeth nvarchar(20), d_teeth nvarchar(20))")
        SqlCommandExecute("create table products (id int, itemname nvarchar(50), itemclass nvarchar(50))")
        SqlCommandExecute("insert into products values (1, '烤瓷牙', '固定')")
        SqlCommandExecute("insert into braderixProduct (Name, Kind) values ('烤瓷牙', '固定')")
        SqlCommandExecute("insert into braderixProSet (braderixMeterialID, ProductID) values ('1001', 1)")
        SqlCommandExecute("insert into orders values ('J1', '南山诊所', '赵医生', '钱六', '男', 35, " & Day(FirstDay, "00:00:00") & ", " & Day(LastDay, "00:00:00") & ", null)")
        ' J2 is accepted the day after LastDay, so it never appears.
        SqlCommandExecute("insert into orders values ('J2', '南山诊所', '赵医生', '周八', '女', 28, " & Day(LastDay.AddDays(1), "00:00:00") & ", " & Day(LastDay, "00:00:00") & ", null)")
        ' The leading space in ' 12' is dropped: the grid and the sent order both show "12||3|",
        ' which joins the four columns with "|".
        SqlCommandExecute("insert into ordersdetail values ('J1', 1, 2, ' 12', '', '3', '')")
        SqlCommandExecute("insert into ordersdetail values ('J2', 1, 1, '1', '', '', '')")
    End Sub

    <Fact>
    Public Sub SecondLayoutSearchesAndUploadsOrders()
        StartService()
        CreateDatabase("layout1", "1")
        JxOrders()
        Using closer As New DialogCloser, main As frmQHUpdate = OpenMain()
            SearchAndUpload(main, "LL01J1|烤瓷牙|12||3||J1", "J1")
            ' The four tooth columns of J1's row arrive in that order: a = 12, b empty, c = 3, d
            ' empty.
            Assert.Equal("12||3|", BradeRixWebClient.GetOrder("heng9admin", "123456", "LL01J1").Tables("OrderDet").Rows(0)("Positions"))
            Assert.Empty(closer.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SecondLayoutRowCapKeepsTheLastOrderWhole()
        StartService()
        CreateDatabase("layout1cap", "1")
        JxOrders()
        ' 99 rows of order J0 and two of J1: the cap of 100 rows falls inside J1.
        SqlCommandExecute("insert into orders values ('J0', '南山诊所', '赵医生', '吴十', '男', 40, " & Day(FirstDay, "00:00:00") & ", " & Day(LastDay, "00:00:00") & ", null)")
        For i As Integer = 1 To 99
            SqlCommandExecute("insert into ordersdetail values ('J0', 1, 1, '1', '', '', '')")
        Next
        SqlCommandExecute("insert into ordersdetail values ('J1', 1, 1, '4', '', '', '')")
        Using closer As New DialogCloser, main As frmQHUpdate = OpenMain()
            ' In this layout each detail row is its own grid row: 99 rows for J0 plus 2 for J1
            ' gives 101.
            Assert.Equal(101, Search(main, False).Count)
            Upload(main, 101)
            Assert.Equal("上传成功。", main.txtMsg.Text)
            ' J1 arrives with both its rows, even though the second one lies past the hundredth
            ' row.
            Assert.Equal(2, BradeRixWebClient.GetOrder("heng9admin", "123456", "LL01J1").Tables("OrderDet").Rows.Count)
            Assert.Empty(closer.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ThirdLayoutSearchesAndUploadsOrders()
        StartService()
        CreateDatabase("layout2", "2")
        ' The layout "2" tables: ycdj finds its clinic through SetHosptotal.yybh and its doctor
        ' through SetDoctor.nonumber. Its products are Category rows, and Catnumber 5 is linked to
        ' material 1001. Teeth are a 32-character flag string in othername.
        SqlCommandExecute("create table ycdj (systemnumber int, usernumber nvarchar(20), yybh nvarchar(20), ysxm nvarchar(20), hz nvarchar(50), jjrq datetime, ycjrq datetime, tzyy nvarchar(200), ys nvarchar(20))")
        SqlCommandExecute("create table orderdetail (orderno int, category int, amount int, othername char(32))")
        SqlCommandExecute("create table SetHosptotal (yybh nvarchar(20), hosptotal nvarchar(50))")
        SqlCommandExecute("create table SetDoctor (nonumber nvarchar(20), doctorname nvarchar(50))")
        SqlCommandExecute("create table Category (Catnumber int, Name nvarchar(50), reportid int)")
        SqlCommandExecute("insert into SetHosptotal values ('H1', '北湖诊所')")
        SqlCommandExecute("insert into SetDoctor values ('D1', '吴医生')")
        SqlCommandExecute("insert into Category values (5, '全瓷冠', 1)")
        SqlCommandExecute("insert into braderixProSet (braderixMeterialID, ProductID) values ('1001', 5)")
        ' X7 is accepted at 23:59:59 on LastDay and so is inside the range; X8, accepted at the
        ' same time on the day before FirstDay, is not.
        SqlCommandExecute("insert into ycdj values (7, 'X7', 'H1', 'D1', '孙七', " & Day(LastDay, "23:59:59") & ", " & Day(LastDay, "12:00:00") & ", '', 'A3')")
        SqlCommandExecute("insert into ycdj values (8, 'X8', 'H1', 'D1', '郑九', " & Day(FirstDay.AddDays(-1), "23:59:59") & ", " & Day(LastDay, "12:00:00") & ", '', 'A3')")
        SqlCommandExecute("insert into orderdetail values (7, 5, 1, '10000000100000000000000000000000')")
        SqlCommandExecute("insert into orderdetail values (8, 5, 1, '10000000000000000000000000000000')")
        Using closer As New DialogCloser, main As frmQHUpdate = OpenMain()
            ' The clinic list follows the upload state: 北湖诊所 has one order in the range.
            Assert.Equal({"北湖诊所"}, Clinics(main))
            ' Before any upload, the 已上传 state has no clinics.
            main.radUploaded.Checked = True
            Assert.Empty(main.cblHospital.Items)
            SearchAndUpload(main, "LL01X7|全瓷冠|10000000100000000000000000000000|7", "7")
            ' SearchAndUpload ends in the uploaded state, where X7 now lists 北湖诊所; switching back
            ' to not uploaded empties the list, because X8 is out of range.
            Assert.Equal({"北湖诊所"}, Clinics(main))
            Search(main, False)
            Assert.Empty(main.cblHospital.Items)
            ' Flags 1 and 9 are set, which means teeth 18 and 21, and ChrToPos turns these into
            ' "8|1||".
            Assert.Equal("8|1||", BradeRixWebClient.GetOrder("heng9admin", "123456", "LL01X7").Tables("OrderDet").Rows(0)("Positions"))
            Assert.Empty(closer.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub PositionRules()
        ' up and down are ByRef outputs, and every call sets both: the empty call clears the 下颌
        ' left by the call before it.
        Dim up As String = "", down As String = ""
        ' Pairs of quadrant and position; 5x and 6x flag a whole jaw.
        Assert.Equal("12|1||", ChrToPos("11,12,21,51", up, down))
        Assert.Equal({"上颌", ""}, {up, down})
        Assert.Equal("|||6", ChrToPos("46,61", up, down))
        Assert.Equal({"", "下颌"}, {up, down})
        Assert.Equal("|||", ChrToPos("", up, down))
        Assert.Equal({"", ""}, {up, down})
        ' 32 flags: 18..11, 21..28, 48..41, 31..38; any other length gives "".
        Dim flags As String = "1" & New String("0"c, 8) & "1" & New String("0"c, 21) & "1"
        Assert.Equal("18,22,38", getToothPositionArr(flags))
        Assert.Equal("18,22,38", getToothPos(flags))
        Assert.Equal("", getToothPositionArr("101"))
    End Sub
End Class
