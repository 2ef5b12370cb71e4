' Lists dental lab orders from one of three order database layouts, chosen by strSoftKind, uploads
' them through BradeRixWebClient and prints order cards. A search fills dgvContent with one row
' per order detail, with the order key in column 14, and sets intMCount, which gates both upload
' and printing. Upload walks the grid, and each Set*Date call packs the adjacent rows of one order
' into a fresh Order/OrderDet DataSet and sends it. On success it records the key in lanteNiaID,
' the table every query uses to split orders into not-uploaded and uploaded. Printing sets the
' page size from the chosen card template, then Pdoc_PrintPage calls PrintOrder once per card,
' which also walks adjacent rows sharing a card number.
Imports CALRONOR.BradeRix.WebClient
Imports DentalLibrary
Imports System.Drawing.Printing
Imports DentalLibrary.xmlfile
Public Class frmQHUpdate

    ''' <summary>
    ''' Checked before upload and print. Each search sets it, from detail rows for layouts "1" and
    ''' "2" and from a separate order count for the default layout, and an upload run sets it back
    ''' to zero.
    ''' </summary>
    Dim intMCount As Integer = 0
    ''' <summary>
    ''' Rebuilt for each order in Set*Date from orderTable and orderDetTable just before it is sent.
    ''' </summary>
    Dim upLoadOrderDs As DataSet = Nothing
    ''' <summary>
    ''' orderTable and orderDetTable are replaced by initData before every order, so each upload
    ''' holds one order and its details only.
    ''' </summary>
    Dim orderTable As New DataTable
    Dim orderDetTable As New DataTable
    ''' <summary>
    ''' "all" prints every card from the top of the grid; "one" prints the single card picked in
    ''' tsmPrint_Click. Pdoc_PrintPage reads it.
    ''' </summary>
    Private strPrintKind As String = "all"
    ''' <summary>
    ''' Grid row where the next card starts. PrintOrder advances it past the card's rows, and
    ''' Pdoc_PrintPage sets it back after the last page so a repeat render of the same document
    ''' starts from the same row.
    ''' </summary>
    Dim intPrintCount As Integer = 0

    ''' <summary>
    ''' On load the date range defaults to the last 30 days, stored upload credentials are read, the
    ''' hospital list and upload tables are prepared, and the card template list is filled.
    ''' </summary>
    Private Sub frmQHUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            dtpStart.Value = Now.AddDays(-30)
            ' Exactly one braderixUser row counts as logged in. With none or several, the table is
            ' emptied, and upload, template settings and the uploaded view stay disabled; only the
            ' login button is left enabled.
            Dim userDt As DataTable = GetDataResultFirst("select UserName,UserPass,UserCoder from braderixUser")
            If userDt.Rows.Count <> 1 Then
                cmdUpdate.Enabled = False
                cmdMPSet.Enabled = False
                radUploaded.Enabled = False
                SqlCommandExecute("delete from braderixUser")
            Else
                cmdQHSet.Enabled = False
                ' strUserName and strPassWord are shared by the balance check and every
                ' UploadOrder call.
                strUserName = userDt.Rows(0).Item(0)
                strPassWord = userDt.Rows(0).Item(1)
            End If

            ' strSoftKind picks the database layout: "1" and "2" have their own queries and any
            ' other value uses the default layout. The same three-way choice is made in search,
            ' upload, printing and hospital refresh.
            If strSoftKind = "1" Then
                GetjxHospitalName()
            ElseIf strSoftKind = "2" Then
                GetxlHospitalName()
            Else
                GetHospitalName()
            End If
            Call initData()

            dgvContent.Rows.Clear()
            dgvContent.Columns.Clear()
            ' A single blank row under the fourteen headers shows the grid's layout before any
            ' search.
            dgvContent.DataSource = GetDataResult("select '' '卡号', '' '医院', '' '医生',  '' '病人', '' '性别', '' '年龄', '' '收模时间', '' '完成时间', ''  '备注', '' '牙色', '' '义齿产品', '' '数量',''  '材料', '' '牙位' ")
            Dim dt1 As DataTable
            ' Only templates with mblx=1 are offered as cards. The name is displayed and mbid is
            ' kept as the value, while PdocPagesize and PrintOrder look the id up again by the
            ' shown name.
            dt1 = GetDataResult("select distinct mbname,mbid from tb_mb where mblx=1")
            cboCard.ValueMember = dt1.Columns(1).ToString
            cboCard.DisplayMember = dt1.Columns(0).ToString
            cboCard.DataSource = dt1

        Catch ex As Exception
            ' Any failure while loading, such as a database that cannot be reached, shows the
            ' message and opens the database login dialog.
            txtMsg.Text = ex.Message
            Dim frmlogin As New frmLoginDB
            frmlogin.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Upload runs only after a search found rows and the remote balance covers the whole batch.
    ''' For example, 12 to send against a balance of 10 is refused before anything is sent.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            Dim i As Integer
            ' intMCount is zero before any search and after an upload run, so a new search is
            ' needed before uploading again.
            If intMCount <= 0 Then
                txtMsg.Text = "没有可上传的数据,请重新查询。"
                Exit Sub
            End If

            Dim intRemainCount As Integer = BradeRixWebClient.GetMsgBalance(strUserName, strPassWord)
            If intRemainCount <= 0 Then
                txtMsg.Text = "网络许可数量不足，请和千汇公司联系增加许可。"
                Exit Sub
            End If

            If intMCount > intRemainCount Then
                txtMsg.Text = "本次需要上传的数据多余网络许可数量，请和千汇联系增加许可。"
                Exit Sub
            End If

            pBar.Visible = True : pBar.Value = 0
            ' Maximum is one less than Rows.Count and the loops stop at Rows.Count - 2, so the
            ' grid's last row is never passed to an upload.
            pBar.Minimum = 0 : pBar.Maximum = dgvContent.Rows.Count - 1
            i = 0
            txtMsg.Text = ""
            If strSoftKind = "1" Then
                ' i is passed ByRef, and each Set*Date call moves it to the last row of the order
                ' it sent. Next then lands on the first row of the following order, so each order
                ' is sent once. Column 14 holds the order key.
                For i = 0 To dgvContent.Rows.Count - 2
                    Call SetjxDate(i, dgvContent.Rows(i).Cells(14).Value)
                    pBar.Value = i
                    ' DoEvents lets the progress bar repaint and the form respond between orders.
                    Application.DoEvents()
                Next
            ElseIf strSoftKind = "2" Then
                For i = 0 To dgvContent.Rows.Count - 2
                    Call SetxlDate(i, dgvContent.Rows(i).Cells(14).Value)
                    pBar.Value = i
                    Application.DoEvents()
                Next
            Else
                For i = 0 To dgvContent.Rows.Count - 2
                    Call SetDate(i, dgvContent.Rows(i).Cells(14).Value)
                    pBar.Value = i
                    Application.DoEvents()
                Next
            End If
            pBar.Visible = False
            ' Set*Date catch their own errors and show them, so the loop gets here even when some
            ' orders were not accepted; success is shown only when none failed. Those orders stay
            ' unrecorded and show again under "not uploaded".
            intMCount = 0
            If txtMsg.Text = "" Then txtMsg.Text = "上传成功。"
        Catch ex As Exception
            pBar.Visible = False
            txtMsg.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Login success is read from the dialog's message label text. On success, the credentials
    ''' typed there become the shared strUserName and strPassWord, and template settings unlock.
    ''' </summary>
    Private Sub cmdQHSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQHSet.Click
        Try
            Dim frmQLogin As New frmQHLogin
            frmQLogin.ShowDialog()
            If frmQLogin.lblMsg.Text = "登录成功" Then
                cmdMPSet.Enabled = True
                cmdQHSet.Enabled = False
                strUserName = frmQLogin.txtUserName.Text
                strPassWord = frmQLogin.txtPassName.Text
            End If
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Opens the template settings dialog, which is enabled only when a user row was found at load
    ''' or after a login.
    ''' </summary>
    Private Sub cmdMPSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMPSet.Click
        Try
            Dim frmMP As New frmMPSet
            frmMP.ShowDialog()
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The search button stays disabled while querying and is re-enabled on every exit path,
    ''' including errors.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Try
            Dim i As Integer
            Dim strHname As String
            cmdSearch.Enabled = False
            ' An empty hospital list means no clinic matched the range and upload state, or
            ' products or login are not set up, so no query is run.
            If cblHospital.Items.Count <= 0 Then
                txtMsg.Text = "没有要检索的医院条件，您可能没有设置上传产品，或者没有登录，请点击右侧按钮。"
                cmdSearch.Enabled = True
                Exit Sub
            End If
            dgvContent.DataSource = Nothing
            dgvContent.Rows.Clear()
            dgvContent.Columns.Clear()

            ' strHname becomes a quoted SQL list with quotes doubled, starting with an empty entry
            ' so it is never empty. For example, checking A and O'B gives '','A','O''B'. With
            ' nothing checked, every listed hospital is used.
            strHname = "''" : i = 0
            If cblHospital.CheckedItems.Count > 0 Then
                For i = 0 To cblHospital.CheckedItems.Count - 1
                    strHname = strHname + ",'" + Replace(cblHospital.GetItemText(cblHospital.CheckedItems(i)), "'", "''") + "'"
                Next
            Else
                For i = 0 To cblHospital.Items.Count - 1
                    strHname = strHname + ",'" + Replace(cblHospital.GetItemText(cblHospital.Items(i)), "'", "''") + "'"
                Next
            End If
            If strSoftKind = "2" Then
                getxlResultData(strHname)
            ElseIf strSoftKind = "1" Then
                getjxResultData(strHname)
            Else
                getResultData(strHname)
            End If
            cmdSearch.Enabled = True
        Catch ex As Exception
            txtMsg.Text = ex.Message
            cmdSearch.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Layout "2" query: one grid row per order detail whose product category is set up in
    ''' braderixProSet. Clinic and doctor names are looked up by code, and sex and age are left
    ''' blank.
    ''' </summary>
    Private Sub getxlResultData(ByVal strHname As String)
        ' Both picker days are included whole, the start from 00:00:00 and the end up to 23:59:59.
        Dim sDate As String = dtpStart.Value.ToShortDateString + " 00:00:00"
        Dim eDate As String = dtpEnd.Value.ToShortDateString + " 23:59:59"
        Dim strSqlcmd As String
        Dim dt As DataTable

        ' The left join to braderixUser on 0=0 puts the single stored user row beside every row,
        ' so UserCoder prefixes each card number; isnull leaves the number bare when that table is
        ' empty. The unnamed last column is the order key used by upload.
        strSqlcmd = "select isnull(UserCoder,'')+usernumber '卡号',(select top 1 hosptotal from SetHosptotal where SetHosptotal.yybh=ycdj.yybh) '医院',"
        strSqlcmd += " (select top 1 doctorname from SetDoctor where SetDoctor.nonumber=ycdj.ysxm)'医生',hz '病人','' '性别',0 '年龄',jjrq '收模时间',ycjrq '完成时间',tzyy '备注',ys '牙色', "
        strSqlcmd += " (select top 1 Name from Category where Category.Catnumber=orderdetail.category) '义齿产品' ,amount '数量',braderixMeterialID '材料',othername '牙位', systemnumber ' ' "
        strSqlcmd += " from ycdj,orderdetail,braderixProSet "
        strSqlcmd += " left join braderixUser  on 0=0 "
        ' Orders are split by whether their key is in lanteNiaID, which an upload writes only
        ' on success. Joining braderixProSet keeps only products set up for upload.
        If radUnLoad.Checked = True Then
            strSqlcmd += " where systemnumber not in (select mid from lanteNiaID) and systemnumber = orderdetail.orderno and orderdetail.category=ProductID "
        Else
            strSqlcmd += " where systemnumber in (select mid from lanteNiaID) and systemnumber = orderdetail.orderno and orderdetail.category=ProductID "
        End If
        ' Checked hospital names map back to clinic codes through SetHosptotal.
        strSqlcmd += " and yybh in (select yybh from SetHosptotal where Hosptotal in (" + strHname + ")) "
        strSqlcmd += " and jjrq>='" + sDate + "' and jjrq<='" + eDate + "' "
        strSqlcmd += " order by usernumber "

        dt = GetDataResult(strSqlcmd)

        dgvContent.DataSource = dt
        ' Here intMCount counts detail rows, so an order with three details counts as three in the
        ' balance check.
        intMCount = dt.Rows.Count
    End Sub


    ''' <summary>
    ''' Default-layout query: one grid row per order and product. Tooth positions come from
    ''' dbo.getTPos and the card number is FactureNo with UserCoder prefixed.
    ''' </summary>
    Private Sub getResultData(ByVal strHname As String)
        Dim sDate As String = dtpStart.Value.ToShortDateString + " 00:00:00"
        Dim eDate As String = dtpEnd.Value.ToShortDateString + " 23:59:59"
        Dim strWhere As String
        Dim dt As DataTable

        strWhere = "select isnull(UserCoder,'')+FactureNo '卡号',HName '医院',DName'医生',PName '病人',isnull(PSex,'') '性别',isnull(PAge,0) '年龄',AcceptDate '收模时间',FinishDate '完成时间',mechanic.Remark '备注',color '牙色',ToothKind '义齿产品',count(mdetail.id) '数量',braderixMeterialID '材料',dbo.getTPos(MID,Toothkind) '牙位', MID ' ' "
        strWhere += " from mechanic,mdetail,Product,braderixProSet "
        strWhere += " left join braderixUser  on 0=0 "
        If radUnLoad.Checked = True Then
            strWhere += " where mechanic.id not in (select mid from lanteNiaID) and mechanic.id=mdetail.mid and mdetail.ToothKind=Product.Name and Product.id=braderixProSet.ProductID "
        Else
            strWhere += " where mechanic.id in (select mid from lanteNiaID) and mechanic.id=mdetail.mid and mdetail.ToothKind=Product.Name and Product.id=braderixProSet.ProductID "
        End If
        strWhere += " and HName in (" + strHname + ") "
        strWhere += " and AcceptDate>='" + sDate + "' and Acceptdate<='" + eDate + "' "
        ' Grouping by order, product and every shown field gives one row per product in an order.
        ' For example, three mdetail rows of the same ToothKind become one row with quantity 3.
        strWhere += " group by FactureNo,HName,DName,PName,AcceptDate,FinishDate,mechanic.Remark,color,ToothKind,braderixMeterialID,UserCoder,mid,PSex,PAge "
        strWhere += " order by FactureNo "


        dt = GetDataResult(strWhere)

        dgvContent.DataSource = dt

        ' A separate count of orders, not detail rows, in the range and upload state with
        ' uploadable products. It is used as the count for this layout.
        strWhere = "select count(0) from mechanic where  HName in (" + strHname + ") and AcceptDate>='" + sDate + "' and Acceptdate<='" + eDate + "'  " + _
                " and id in (select mid from mdetail,product,braderixProSet where  toothkind=name and Product.id=braderixProSet.ProductID ) and id " + IIf(radUnLoad.Checked, "not ", "") + "in (select mid from lanteNiaID)"
        dt = GetDataResult(strWhere)
        If dt.Rows.Count > 0 Then
            intMCount = dt.Rows(0).Item(0)
        Else
            intMCount = 0
        End If
    End Sub

    ''' <summary>
    ''' Layout "1" query. Order products are matched to braderixProduct by item name, quantity is
    ''' cast to int, and the card number is the order id with UserCoder prefixed.
    ''' </summary>
    Private Sub getjxResultData(ByVal strHname As String)
        Dim sDate As String = dtpStart.Value.ToShortDateString + " 00:00:00"
        Dim eDate As String = dtpEnd.Value.ToShortDateString + " 23:59:59"
        Dim strWhere As String
        Dim dt As DataTable


        ' 100 detail rows are returned, and with ties the rest of the last order's rows, so no order
        ' is cut. Tooth positions are the four quadrant fields, trimmed and joined with "|".
        strWhere = "select top 100 with ties isnull(UserCoder,'')+orders.order_id '卡号',hospital '医院',doctor '医生',patient '病人',sex '性别',age '年龄',indate '收模时间',preoutdate '完成时间',isnull(require,'') '备注','' '牙色',itemname '义齿产品',cast(qty as int) '数量',braderixMeterialID '材料',rtrim(ltrim(a_teeth))+'|'+rtrim(ltrim(b_teeth))+'|'+rtrim(ltrim(c_teeth))+'|'+rtrim(ltrim(d_teeth)) '牙位',orders.order_id ' ' "
        strWhere += " from orders,ordersdetail,braderixProduct,braderixProSet,products "
        strWhere += " left join braderixUser  on 0=0 "
        strWhere += " where orders.order_ID=ordersdetail.order_id and ordersdetail.productid=products.id and products.itemname=braderixProduct.Name and braderixProduct.id=braderixProSet.ProductID "
        strWhere += " and hospital in (" + strHname + ") "
        strWhere += " and indate>='" + sDate + "' and indate<='" + eDate + "' "
        If radUnLoad.Checked = True Then
            strWhere += " and orders.order_ID not in ( select mid from lanteNiaID) "
        Else
            strWhere += " and orders.order_ID in ( select mid from lanteNiaID) "
        End If
        strWhere += " order by orders.order_id "

        dt = GetDataResult(strWhere)

        dgvContent.DataSource = dt
        ' intMCount counts the returned detail rows: the first 100 plus any ties.
        intMCount = dt.Rows.Count
    End Sub

    ''' <summary>
    ''' Only clinics with orders in the chosen upload state and with uploadable products are offered.
    ''' </summary>
    Private Sub GetHospitalName()
        ' The start date carries no time, so it means midnight, and the end day runs through
        ' 23:59:59. This list filters on inputdate, while the search filters on AcceptDate.
        Dim dt As DataTable
        dt = GetDataResult("select distinct Hname from mechanic where   inputdate >='" + dtpStart.Value.ToShortDateString + "' and inputdate <='" + dtpEnd.Value.ToShortDateString + " 23:59:59' and id in (select mid from mdetail where toothkind in (select name from Product where id in (select distinct Productid from braderixProSet))) and id " + IIf(radUnLoad.Checked, "not ", "") + "in (select mid from lanteNiaID)")
        ' Clearing DataSource and letting the form process messages before rebinding makes the
        ' list drop its old items and checks before the new table is shown.
        cblHospital.DataSource = Nothing
        Application.DoEvents()
        cblHospital.DataSource = dt
        ' Display and value members are set only when there are rows. An empty table leaves the
        ' list empty, and cmdSearch then stops early.
        If dt.Rows.Count > 0 Then
            cblHospital.DisplayMember = "Hname"
            cblHospital.ValueMember = "Hname"
        End If
    End Sub

    Private Sub GetjxHospitalName()
        Dim sDate As String = dtpStart.Value.ToShortDateString + " 00:00:00"
        Dim eDate As String = dtpEnd.Value.ToShortDateString + " 23:59:59"

        Dim dt As DataTable
        ' At most 120 distinct hospitals with uploadable products in the date range and the chosen
        ' upload state.
        dt = GetDataResult("select distinct top 120 hospital from orders  where Order_ID in (select Order_ID from ordersdetail,products where ordersdetail.productid=products.id and  itemname in (select name from braderixProduct  where id in (select distinct Productid from braderixProSet)))  and Order_ID " + IIf(radUnLoad.Checked, "not ", "") + "in (select mid from lanteNiaID)  and indate>='" + sDate + "' and indate<='" + eDate + "'")
        cblHospital.DataSource = Nothing
        Application.DoEvents()
        cblHospital.DataSource = dt
        If dt.Rows.Count > 0 Then
            cblHospital.DisplayMember = "hospital"
            cblHospital.ValueMember = "hospital"
        End If
    End Sub

    Private Sub GetxlHospitalName()
        Dim sDate As String = dtpStart.Value.ToShortDateString + " 00:00:00"
        Dim eDate As String = dtpEnd.Value.ToShortDateString + " 23:59:59"

        Dim dt As DataTable
        ' Clinics are grouped by name, ordered by their smallest order number with the highest
        ' first, and capped at 120. min(systemNumber) is selected because SQL Server needs ORDER
        ' BY items in the select list when DISTINCT is used; only hosptotal is displayed.
        dt = GetDataResult("select distinct top 120 SetHosptotal.hosptotal,min(systemNumber) from SetHosptotal,Ycdj  where SetHosptotal.yybh = Ycdj.yybh and jjrq>='" + sDate + "' and jjrq<='" + eDate + "' and  systemnumber in (select orderno from orderdetail where category in (select distinct Productid from braderixProSet)) and systemnumber " + IIf(radUnLoad.Checked, "not ", "") + "in (select mid from lanteNiaID)   group by SetHosptotal.hosptotal order by min(systemNumber) desc")
        cblHospital.DataSource = Nothing
        Application.DoEvents()
        cblHospital.DataSource = dt
        If dt.Rows.Count > 0 Then
            cblHospital.DisplayMember = "hosptotal"
            cblHospital.ValueMember = "hosptotal"
        End If
    End Sub

    ''' <summary>
    ''' Prepares Pdoc for the chosen card template: the printer from set.xml, then orientation,
    ''' custom paper size and zero margins from the template. Any error is shown in a message box
    ''' tagged with the method name.
    ''' </summary>
    Private Sub PdocPagesize()
        Try
            Dim xmlfile As SaveXmlFile = New SaveXmlFile(Application.StartupPath & "\set.xml")
            Dim intMBCode As Integer = 0
            Dim Heigth, Width As Integer '纸张高度， 纸张宽度 
            Dim NewPrinterSettings As New PrinterSettings '新建一个打印机设置类 
            Dim dt As DataTable
            Dim strxml As String = ""
            Dim strType As Integer = 0

            ' Looks the template id up by the name shown in cboCard. A name with no row throws,
            ' which ends in the catch.
            intMBCode = GetDataResult("select mbid from tb_mb where MBName='" + Replace(cboCard.Text, "'", "''") + "'").Rows(0).Item(0)
            If intMBCode = 0 Then
                MsgBox("未指定打印格式，请在本机设置中进行指定！")
                Exit Sub
            End If
            strxml = xmlfile.ReadXmlNodeValue("Start", "SaveForm") '读取xml
            ' An empty stored printer name keeps Pdoc's current printer.
            If IsNothing(strxml) Or strxml.Trim = "" Then
            Else
                NewPrinterSettings.PrinterName = strxml '设置打印机 
                Pdoc.PrinterSettings = NewPrinterSettings '分配一个打印机设置类 
            End If
            Dim strsql As String = "select top 1 ZSIZEH,ZSIZEW from v_dy where mbid='" & intMBCode & "'" '通过打印编号读取信息
            dt = GetDataResult(strsql)
            If dt.Rows.Count > 0 Then
                ' isnull makes a missing PrintDirection read as 0, portrait.
                strsql = "select  isnull(PrintDirection,0) from tb_mb where mbid='" & intMBCode & "'"
                If GetDataResult(strsql).Rows.Count > 0 Then
                    strType = GetDataResult(strsql).Rows(0).Item(0)
                End If
                ' Template sizes are in millimetres and PaperSize takes hundredths of an inch. For
                ' example, 210 mm gives 210 / 25.4 × 100 ≈ 826.8, rounded to 827.
                Heigth = Convert.ToInt32(Convert.ToSingle(dt.Rows(0).Item("ZSIZEH")) / 25.4 * 100)
                Width = Convert.ToInt32(Convert.ToSingle(dt.Rows(0).Item("ZSIZEW")) / 25.4 * 100)
                '0=纵向  1=横向
                If strType = 1 Then
                    Pdoc.DefaultPageSettings.Landscape = True '纸张横向打印 
                Else
                    Pdoc.DefaultPageSettings.Landscape = False '纸张纵向打印
                End If

                Pdoc.DefaultPageSettings.PaperSize = New PaperSize("Custom Size", Width, Heigth) '新建打印纸张设置
                Pdoc.DefaultPageSettings.PaperSize.RawKind = 256
                ' Zero margins leave the whole sheet to the card layout.
                Pdoc.DefaultPageSettings.Margins.Top = 0
                Pdoc.DefaultPageSettings.Margins.Left = 0
                Pdoc.DefaultPageSettings.Margins.Right = 0
                Pdoc.DefaultPageSettings.Margins.Bottom = 0
            End If
        Catch ex As Exception
            MsgBox(ex.Message & "| PdocPagesize")
        End Try
    End Sub

    ''' <summary>
    ''' A printer name read from a fixed node of set.xml, when not empty, replaces the one
    ''' PdocPagesize set. The preview then renders Pdoc, which raises Pdoc_PrintPage for each page.
    ''' </summary>
    Private Sub PrintCheck()
        xmlInfo.Load(Application.StartupPath & "\set.xml")
        If xmlInfo.ChildNodes.Item(1).ChildNodes.Item(3).ChildNodes.Item(7).InnerText <> "" Then
            Pdoc.PrinterSettings.PrinterName = xmlInfo.ChildNodes.Item(1).ChildNodes.Item(3).ChildNodes.Item(7).InnerText
        End If
        PrintPreviewDialog1.Document = Pdoc
        PrintPreviewDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Draws one card: header fields from the row at intPrintRow, then one product for each
    ''' following row with the same card number. It leaves intPrintRow on the first row after the
    ''' card, and GetFormwork.OrderDirect does the drawing with the template id and this page's
    ''' Graphics.
    ''' </summary>
    Private Sub PrintOrder(ByVal g As Graphics, ByRef intPrintRow As Integer)
        Dim gmi As New GetMBModel
        Dim intmbcode As Integer = 0
        Dim ps As Product
        Dim pom As New PrintOrderModel

        intmbcode = 0
        Dim xmlfile As SaveXmlFile = New SaveXmlFile(Application.StartupPath & "\set.xml") '在构造函数中接收参数，并把参数返回给实例的FileName 
        Dim strBillCode As String = dgvContent.Rows(intPrintRow).Cells(0).Value
        ' Page units are millimetres for everything OrderDirect draws on g.
        g.PageUnit = GraphicsUnit.Millimeter

        intmbcode = GetDataResult("select mbid from tb_mb where MBName='" + Replace(cboCard.Text, "'", "''") + "'").Rows(0).Item(0)
        If intmbcode = 0 Then
            txtMsg.Text = "未指定打印格式，请在本机设置中进行指定！"
            ' No card can be drawn, so the row moves past the last card and printing ends.
            intPrintRow = dgvContent.RowCount - 1
            Exit Sub
        End If
        gmi.Mbid = intmbcode
        gmi.gpi = g
        pom.OrderId = strBillCode
        pom.Hospital = dgvContent.Rows(intPrintRow).Cells(1).Value
        ' & "" turns a null cell into "".
        pom.Doctor = dgvContent.Rows(intPrintRow).Cells(2).Value & ""
        pom.Patient = dgvContent.Rows(intPrintRow).Cells(3).Value & ""
        pom.PatientAge = dgvContent.Rows(intPrintRow).Cells(5).Value & ""
        pom.AcceptDate = dgvContent.Rows(intPrintRow).Cells(6).Value
        ' The finish time cell fills the finish, planned and send times alike.
        pom.FinishDateTime = dgvContent.Rows(intPrintRow).Cells(7).Value & ""
        pom.PlanDateTime = dgvContent.Rows(intPrintRow).Cells(7).Value & ""
        pom.Sendtime = dgvContent.Rows(intPrintRow).Cells(7).Value & ""
        pom.Remark = dgvContent.Rows(intPrintRow).Cells(8).Value & ""

        ' Rows of one card must be adjacent. Each search sorts by the part of the card number
        ' after the shared UserCoder prefix, which keeps them together.
        While strBillCode = dgvContent.Rows(intPrintRow).Cells(0).Value
            ps = New Product
            ps.Pcolor = dgvContent.Rows(intPrintRow).Cells(9).Value & ""
            ps.ProductName = dgvContent.Rows(intPrintRow).Cells(10).Value
            ps.ProNum = dgvContent.Rows(intPrintRow).Cells(11).Value
            ps.ProSPrice = 0
            ps.ProBPrice = 0
            ' Column 12 holds a material id, which is looked up for its name; an empty cell means
            ' no material.
            If dgvContent.Rows(intPrintRow).Cells(12).Value.ToString <> "" Then
                ps.Material = GetDataResult("select MeterialName from braderixMeterial where MeterialID=" & dgvContent.Rows(intPrintRow).Cells(12).Value).Rows(0).Item(0)
            Else
                ps.Material = ""
            End If
            ps.MRemark = ""
            ' For layout "2", the stored value goes through getToothPos and is split on commas.
            ' Layout "1" splits the four "|"-joined quadrants and prefixes each character with its
            ' quadrant number, so "12|3||" gives 11, 12, 23. The default layout splits on commas.
            If strSoftKind = "2" Then
                ps.TPosition = getToothPos(dgvContent.Rows(intPrintRow).Cells(13).Value.ToString).Split(",")
            ElseIf strSoftKind = "1" Then
                ps.TPosition = dgvContent.Rows(intPrintRow).Cells(13).Value.ToString.Split("|").SelectMany(Function(q, i) q.Trim.Select(Function(c) (i + 1) & c)).ToArray
            Else
                ps.TPosition = dgvContent.Rows(intPrintRow).Cells(13).Value.ToString.Split(",")
            End If
            pom.Product.Add(ps)
            intPrintRow += 1
        End While
        ' A drawing error shows in a message box. intPrintRow has already moved past the card, so
        ' the page handler carries on from the next one.
        Try
            Dim gf As New GetFormwork
            gf.OrderDirect(gmi, pom, New PrintRedoModel)
            pom.Product.Clear()
        Catch ex As Exception
            pom.Product.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds empty Order and OrderDet tables whose column names and types are what UploadOrder
    ''' receives, with BillCode linking details to their order. Age is Int32 and the two times are
    ''' DateTime, so the grid values for them must convert.
    ''' </summary>
    Private Sub initData()
        orderTable = New DataTable
        orderTable.TableName = "Order"
        orderTable.Columns.Add("BillCode", GetType(String))
        orderTable.Columns.Add("CustAccountId", GetType(String))
        orderTable.Columns.Add("PatientName", GetType(String))
        orderTable.Columns.Add("Sex", GetType(String))
        orderTable.Columns.Add("Age", GetType(Int32))
        orderTable.Columns.Add("MenZhen", GetType(String))
        orderTable.Columns.Add("Doctor", GetType(String))
        orderTable.Columns.Add("SongMoTime", GetType(DateTime))
        orderTable.Columns.Add("SendTime", GetType(DateTime))
        orderTable.Columns.Add("Remark", GetType(String))

        orderDetTable = New DataTable
        orderDetTable.TableName = "OrderDet"
        orderDetTable.Columns.Add("BillCode", GetType(String))
        orderDetTable.Columns.Add("ToothCaption", GetType(String))
        orderDetTable.Columns.Add("Positions", GetType(String))
        orderDetTable.Columns.Add("Quantity", GetType(String))
        orderDetTable.Columns.Add("ToothColor", GetType(String))
        orderDetTable.Columns.Add("Remark", GetType(String))
        orderDetTable.Columns.Add("MaterialBH", GetType(String))
        orderDetTable.Columns.Add("ShangE", GetType(String))
        orderDetTable.Columns.Add("XiaE", GetType(String))

    End Sub

    ''' <summary>
    ''' Sends one default-layout order. The header comes from the row at intRow, then one detail is
    ''' added for each following row whose column 14 equals intMID. intMID is recorded in lanteNiaID
    ''' only when UploadOrder returns "000000". Errors go to txtMsg and the caller's loop goes on.
    ''' </summary>
    Private Sub SetDate(ByRef intRow As Integer, ByVal intMID As Integer)
        Try
            ' Fresh tables for each order, so rows of earlier orders are not sent again.
            Call initData()
            Dim orderRow As DataRow
            Dim orderDetRow As DataRow
            Dim strUp As String = ""
            Dim strDown As String = ""
            Dim strRetrun As String
            Dim strOrderID As String

            strOrderID = dgvContent.Rows(intRow).Cells(0).Value

            orderRow = orderTable.NewRow
            orderRow("CustAccountId") = strUserName
            orderRow("BillCode") = strOrderID
            orderRow("MenZhen") = dgvContent.Rows(intRow).Cells(1).Value
            orderRow("Doctor") = dgvContent.Rows(intRow).Cells(2).Value
            orderRow("PatientName") = dgvContent.Rows(intRow).Cells(3).Value
            orderRow("Sex") = dgvContent.Rows(intRow).Cells(4).Value
            ' Age goes into an Int32 column; the default query gives 0 for a null age.
            orderRow("Age") = dgvContent.Rows(intRow).Cells(5).Value
            orderRow("SongMoTime") = dgvContent.Rows(intRow).Cells(6).Value
            orderRow("SendTime") = dgvContent.Rows(intRow).Cells(7).Value
            orderRow("Remark") = dgvContent.Rows(intRow).Cells(8).Value
            orderTable.Rows.Add(orderRow)

            While intMID = dgvContent.Rows(intRow).Cells(14).Value
                orderDetRow = orderDetTable.NewRow
                orderDetRow("BillCode") = strOrderID
                orderDetRow("ToothColor") = dgvContent.Rows(intRow).Cells(9).Value
                orderDetRow("ToothCaption") = dgvContent.Rows(intRow).Cells(10).Value
                orderDetRow("Quantity") = dgvContent.Rows(intRow).Cells(11).Value
                orderDetRow("MaterialBH") = dgvContent.Rows(intRow).Cells(12).Value
                ' ChrToPos gets the position text together with strUp and strDown, which are read
                ' after the call for ShangE and XiaE.
                orderDetRow("Positions") = ChrToPos(dgvContent.Rows(intRow).Cells(13).Value, strUp, strDown)
                orderDetRow("ShangE") = strUp
                orderDetRow("XiaE") = strDown
                ' Each detail's Remark carries the order key.
                orderDetRow("Remark") = dgvContent.Rows(intRow).Cells(14).Value
                orderDetTable.Rows.Add(orderDetRow)
                intRow += 1
            End While
            ' Steps back to the order's last row. For example, if rows 3 to 5 hold one order, the
            ' loop stops at 6, intRow becomes 5, and the caller's Next moves to 6.
            intRow -= 1
            upLoadOrderDs = New DataSet
            upLoadOrderDs.Tables.Add(orderTable)
            upLoadOrderDs.Tables.Add(orderDetTable)
            strRetrun = BradeRixWebClient.UploadOrder(strUserName, strPassWord, upLoadOrderDs)
            If strRetrun = "000000" Then
                ' Recording the key moves the order into the uploaded view and keeps it out of
                ' later uploads.
                SqlCommandExecute("insert into lanteNiaID (MID,UpdateTime) values(" & intMID & ",getdate())")
            End If

        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Works like SetDate for layout "2", except that tooth positions pass through
    ''' getToothPositionArr before ChrToPos.
    ''' </summary>
    Private Sub SetxlDate(ByRef intRow As Integer, ByVal intMID As Integer)
        Try
            Call initData()
            Dim orderRow As DataRow
            Dim orderDetRow As DataRow
            Dim strUp As String = ""
            Dim strDown As String = ""
            Dim strRetrun As String
            Dim strOrderID As String

            strOrderID = dgvContent.Rows(intRow).Cells(0).Value

            orderRow = orderTable.NewRow
            orderRow("CustAccountId") = strUserName
            orderRow("BillCode") = strOrderID
            orderRow("MenZhen") = dgvContent.Rows(intRow).Cells(1).Value
            orderRow("Doctor") = dgvContent.Rows(intRow).Cells(2).Value
            orderRow("PatientName") = dgvContent.Rows(intRow).Cells(3).Value
            orderRow("Sex") = dgvContent.Rows(intRow).Cells(4).Value
            orderRow("Age") = dgvContent.Rows(intRow).Cells(5).Value
            orderRow("SongMoTime") = dgvContent.Rows(intRow).Cells(6).Value
            orderRow("SendTime") = dgvContent.Rows(intRow).Cells(7).Value
            orderRow("Remark") = dgvContent.Rows(intRow).Cells(8).Value
            orderTable.Rows.Add(orderRow)

            While intMID = dgvContent.Rows(intRow).Cells(14).Value
                orderDetRow = orderDetTable.NewRow
                orderDetRow("BillCode") = strOrderID
                orderDetRow("ToothColor") = dgvContent.Rows(intRow).Cells(9).Value
                orderDetRow("ToothCaption") = dgvContent.Rows(intRow).Cells(10).Value
                orderDetRow("Quantity") = dgvContent.Rows(intRow).Cells(11).Value
                orderDetRow("MaterialBH") = dgvContent.Rows(intRow).Cells(12).Value
                orderDetRow("Positions") = ChrToPos(getToothPositionArr(dgvContent.Rows(intRow).Cells(13).Value), strUp, strDown)
                orderDetRow("ShangE") = strUp
                orderDetRow("XiaE") = strDown
                orderDetRow("Remark") = dgvContent.Rows(intRow).Cells(14).Value
                orderDetTable.Rows.Add(orderDetRow)
                intRow += 1
            End While
            intRow -= 1
            upLoadOrderDs = New DataSet
            upLoadOrderDs.Tables.Add(orderTable)
            upLoadOrderDs.Tables.Add(orderDetTable)
            strRetrun = BradeRixWebClient.UploadOrder(strUserName, strPassWord, upLoadOrderDs)
            If strRetrun = "000000" Then
                SqlCommandExecute("insert into lanteNiaID (MID,UpdateTime) values(" & intMID & ",getdate())")
            End If
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' Layout "1" version: the order key is a string, positions go over as the "|"-joined quadrant
    ''' text, and ShangE and XiaE are sent empty.
    ''' </summary>
    Private Sub SetjxDate(ByRef intRow As Integer, ByVal intMID As String)
        Try
            Call initData()
            Dim orderRow As DataRow
            Dim orderDetRow As DataRow
            Dim strOrderID As String

            strOrderID = dgvContent.Rows(intRow).Cells(0).Value

            orderRow = orderTable.NewRow
            orderRow("CustAccountId") = strUserName
            orderRow("BillCode") = strOrderID
            orderRow("MenZhen") = dgvContent.Rows(intRow).Cells(1).Value
            orderRow("Doctor") = dgvContent.Rows(intRow).Cells(2).Value
            orderRow("PatientName") = dgvContent.Rows(intRow).Cells(3).Value
            orderRow("Sex") = dgvContent.Rows(intRow).Cells(4).Value
            orderRow("Age") = dgvContent.Rows(intRow).Cells(5).Value
            orderRow("SongMoTime") = dgvContent.Rows(intRow).Cells(6).Value
            orderRow("SendTime") = dgvContent.Rows(intRow).Cells(7).Value
            orderRow("Remark") = dgvContent.Rows(intRow).Cells(8).Value
            orderTable.Rows.Add(orderRow)

            While intMID = dgvContent.Rows(intRow).Cells(14).Value
                orderDetRow = orderDetTable.NewRow
                orderDetRow("BillCode") = strOrderID
                orderDetRow("ToothColor") = dgvContent.Rows(intRow).Cells(9).Value
                orderDetRow("ToothCaption") = dgvContent.Rows(intRow).Cells(10).Value
                orderDetRow("Quantity") = dgvContent.Rows(intRow).Cells(11).Value
                orderDetRow("MaterialBH") = dgvContent.Rows(intRow).Cells(12).Value
                orderDetRow("Positions") = dgvContent.Rows(intRow).Cells(13).Value
                orderDetRow("ShangE") = ""
                orderDetRow("XiaE") = ""
                orderDetRow("Remark") = dgvContent.Rows(intRow).Cells(14).Value
                orderDetTable.Rows.Add(orderDetRow)
                intRow += 1
            End While
            intRow -= 1
            upLoadOrderDs = New DataSet
            upLoadOrderDs.Tables.Add(orderTable)
            upLoadOrderDs.Tables.Add(orderDetTable)
            Dim strReturn As String
            strReturn = BradeRixWebClient.UploadOrder(strUserName, strPassWord, upLoadOrderDs)
            If strReturn = "000000" Then
                ' The string key is quoted, with quotes doubled, for the insert.
                SqlCommandExecute("insert into lanteNiaID (MID,UpdateTime) values('" + Replace(intMID, "'", "''") + "',getdate())")
            End If
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' Prints every card in the grid from the first row, after a search has found rows and a
    ''' template is chosen.
    ''' </summary>
    Private Sub cmdPrintCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintCard.Click
        Try
            If intMCount <= 0 Then
                txtMsg.Text = "没有要打印的订单信息，请选中表格中的内容然后在点击打印。"
                Exit Sub
            End If

            If cboCard.Text = "" Then
                txtMsg.Text = "请选择卡片格式，如果没有可选的格式，请到星辰软件中进行设置"
                Exit Sub
            End If
            strPrintKind = "all"
            intPrintCount = 0
            ' Page settings must be in place before the preview renders.
            Call PdocPagesize()
            Call PrintCheck()
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Prints only the card of the current grid row.
    ''' </summary>
    Private Sub tsmPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmPrint.Click
        Try
            If intMCount <= 0 Then
                txtMsg.Text = "没有要打印的订单信息。"
                Exit Sub
            End If
            If cboCard.Text = "" Then
                txtMsg.Text = "请选择卡片格式，如果没有可选的格式，请到星辰软件中进行设置"
                Exit Sub
            End If
            strPrintKind = "one"
            ' Throws when there is no current row; the catch shows the message. The card starts at
            ' the first row with the current row's card number.
            intPrintCount = dgvContent.CurrentRow.Index
            ' AndAlso stops at row 0 before row -1 is read. For example, with current row 7 and
            ' rows 5 to 7 on one card, printing starts at 5.
            While intPrintCount > 0 AndAlso dgvContent.Rows(intPrintCount - 1).Cells(0).Value = dgvContent.Rows(intPrintCount).Cells(0).Value
                intPrintCount -= 1
            End While

            Call PdocPagesize()
            Call PrintCheck()
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Each page prints one card.
    ''' </summary>
    Private Sub Pdoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Pdoc.PrintPage
        Try
            Dim intCardRow As Integer = intPrintCount
            Call PrintOrder(e.Graphics, intPrintCount)
            If strPrintKind = "one" Then
                ' In "one" mode the start row is put back, so a second render of the document,
                ' such as printing from the preview, draws the same card.
                intPrintCount = intCardRow
                e.HasMorePages = False
            Else
                ' In "all" mode, pages continue until PrintOrder has moved to the grid's last row.
                ' The index then returns to 0, so the next render starts again from the top.
                If intPrintCount >= (dgvContent.RowCount - 1) Then
                    intPrintCount = 0
                    e.HasMorePages = False
                Else
                    e.HasMorePages = True
                End If
            End If
        Catch ex As Exception
            txtMsg.Text = ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' Uploading is turned off while the uploaded view is chosen. The hospital list is reloaded
    ''' because every hospital query filters by upload state. Errors are dropped without a message.
    ''' </summary>
    Private Sub radUploaded_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radUploaded.CheckedChanged
        Try
            If radUploaded.Checked = True Then
                cmdUpdate.Enabled = False
            Else
                cmdUpdate.Enabled = True
            End If
            If strSoftKind = "1" Then
                GetjxHospitalName()
            ElseIf strSoftKind = "2" Then
                GetxlHospitalName()
            Else
                GetHospitalName()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empty; hospital reloads are done in radUploaded_CheckedChanged and cmdRefresh_Click.
    ''' </summary>
    Private Sub radUnLoad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radUnLoad.CheckedChanged

    End Sub

    ''' <summary>
    ''' Reloads the hospital list for the current picker dates and upload state. Errors are dropped
    ''' without a message.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Try
            If strSoftKind = "1" Then
                GetjxHospitalName()
            ElseIf strSoftKind = "2" Then
                GetxlHospitalName()
            Else
                GetHospitalName()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
