''' <summary>
''' Lets the user link materials to products and saves each link in the braderixProSet table. On
''' load it fills the material list from the local braderixMeterial table, builds a two-level
''' product tree whose source tables depend on strSoftKind, then fetches the remote material list
''' and adds and saves any names not yet known locally. listMName and listMNum hold each material's
''' name and ID at the same position as its row in lvMeterial. The local load must run before the
''' remote merge so the name check sees the local materials. Choosing a material shows its linked
''' products, selecting a leaf in the tree adds a link for the material named in txtSelected, and
''' double-clicking a linked product removes its link.
''' </summary>
Public Class frmMPSet

    ''' <summary>
    ''' Material names, kept in the same order as the items in lvMeterial and as the IDs in
    ''' listMNum.
    ''' </summary>
    Dim listMName As New ArrayList
    Dim listMNum As New ArrayList

    ''' <summary>
    ''' An exception from the database or the remote call stops the remaining steps and is shown in
    ''' a message box; for example, if the tree query fails, the remote materials are not merged.
    ''' </summary>
    Private Sub frmMPSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            getLocalMeterial()

            ' strSoftKind picks the product source: "1" reads braderixProduct, "2" reads Category
            ' grouped by report name, and anything else reads Product. The select and delete
            ' handlers repeat the same three-way choice, so all of them must be changed together.
            If strSoftKind = "1" Then
                getjxLocalProduct()
            ElseIf strSoftKind = "2" Then
                getxlLocalProduct()
            Else
                getLocalProduct()
            End If

            getNetMeterial()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub getLocalMeterial()
        '功能:获取本地德国材料列表
        '创始:2011-03-18
        Dim rowCount As Integer = 0
        Dim sqlStr As String = ""
        Dim dtData As New DataTable

        sqlStr = "select MeterialName,MeterialID from braderixMeterial order by MeterialName"
        dtData = GetDataResult(sqlStr)
        ' Each row goes to the list view and to both lists in one pass, which keeps all three
        ' aligned by index.
        For rowCount = 0 To dtData.Rows.Count - 1
            lvMeterial.Items.Add(dtData.Rows(rowCount).Item(0).ToString)
            listMName.Add(dtData.Rows(rowCount).Item(0).ToString)
            listMNum.Add(dtData.Rows(rowCount).Item(1).ToString)
        Next
    End Sub


    Private Sub getLocalProduct()
        '功能:获取本地产品列表
        '创始:2011-03-19
        Dim dtData As New DataTable
        Dim sqlStr As String = ""
        Dim rowCount As Integer = 0
        Dim product As String = ""
        Dim index As Integer = -1
        Dim tvNode As New TreeNode

        tvProduct.Nodes.Clear()
        sqlStr = "select ID,kind,Name from product order by kind,name"
        dtData = GetDataResult(sqlStr)
        If dtData.Rows.Count > 0 Then
            ' Rows arrive sorted by kind, so each kind forms one run. A new top-level node is made
            ' whenever the kind changes, and index points at it. For rows (1,A,x), (2,A,y),
            ' (3,B,z) this gives A with children x and y, then B with child z. A group node's Tag
            ' is the ID of its first row.
            For rowCount = 0 To dtData.Rows.Count - 1
                If product <> dtData.Rows(rowCount).Item("kind").ToString Then
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("kind").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("ID").ToString
                    tvProduct.Nodes.Add(tvNode)
                    product = dtData.Rows(rowCount).Item("kind").ToString
                    index += 1
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("Name").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("ID").ToString
                    tvProduct.Nodes(index).Nodes.Add(tvNode)
                Else
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("Name").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("ID").ToString
                    tvProduct.Nodes(index).Nodes.Add(tvNode)
                End If
            Next
        End If
    End Sub


    Private Sub getjxLocalProduct()
        '功能:获取本地产品列表
        '创始:2012-05-31
        Dim dtData As New DataTable
        Dim sqlStr As String = ""
        Dim rowCount As Integer = 0
        Dim product As String = ""
        Dim index As Integer = -1
        Dim tvNode As New TreeNode

        tvProduct.Nodes.Clear()
        '追加产品条目信息
        sqlStr = "insert into braderixProduct select distinct itemname,itemclass from products where itemname not in (select name from braderixProduct)"
        ' Copies into braderixProduct each distinct item whose name is not there yet, so the tree
        ' also shows products added since the last load. A name that is already present is not
        ' inserted again.
        SqlCommandExecute(sqlStr)

        sqlStr = "select ID,kind,Name from braderixProduct order by kind,name"
        dtData = GetDataResult(sqlStr)
        If dtData.Rows.Count > 0 Then
            For rowCount = 0 To dtData.Rows.Count - 1
                If product <> dtData.Rows(rowCount).Item("kind").ToString Then
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("kind").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("ID").ToString
                    tvProduct.Nodes.Add(tvNode)
                    product = dtData.Rows(rowCount).Item("kind").ToString
                    index += 1
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("Name").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("ID").ToString
                    tvProduct.Nodes(index).Nodes.Add(tvNode)
                Else
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("Name").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("ID").ToString
                    tvProduct.Nodes(index).Nodes.Add(tvNode)
                End If
            Next
        End If
    End Sub

    '获得义齿协力的产品列表
    Private Sub getxlLocalProduct()
        '功能:获取本地产品列表
        '创始:2012-06-02
        Dim dtData As New DataTable
        Dim sqlStr As String = ""
        Dim rowCount As Integer = 0
        Dim product As String = ""
        Dim index As Integer = -1
        Dim tvNode As New TreeNode

        tvProduct.Nodes.Clear()

        ' Joins each category to its report. repName becomes the group node, and catnumber is
        ' stored as the Tag, which is the value saved as ProductID for this kind.
        sqlStr = "select catnumber,repName,Category.Name from Category,repcate where Category.reportid=repcate.repID order by repName,Category.Name"
        dtData = GetDataResult(sqlStr)
        If dtData.Rows.Count > 0 Then
            For rowCount = 0 To dtData.Rows.Count - 1
                ' Uses the same run-based grouping as getLocalProduct, keyed on repName instead of
                ' kind.
                If product <> dtData.Rows(rowCount).Item("repName").ToString Then
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("repName").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("catnumber").ToString
                    tvProduct.Nodes.Add(tvNode)
                    product = dtData.Rows(rowCount).Item("repName").ToString
                    index += 1
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("Name").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("catnumber").ToString
                    tvProduct.Nodes(index).Nodes.Add(tvNode)
                Else
                    tvNode = New TreeNode
                    tvNode.Text = dtData.Rows(rowCount).Item("Name").ToString
                    tvNode.Tag = dtData.Rows(rowCount).Item("catnumber").ToString
                    tvProduct.Nodes(index).Nodes.Add(tvNode)
                End If
            Next
        End If
    End Sub

    Private Sub getNetMeterial()
        '功能:获取千惠网德国材料列表
        '创始:2011-03-18
        Dim rowCount As Integer = 0
        Dim dtData As DataTable

        ' Fetches the remote material table with the stored user name and password; column 1 holds
        ' the name and column 2 the ID.
        dtData = CALRONOR.BradeRix.WebClient.BradeRixWebClient.GetToothMaterialInfo(strUserName, strPassWord)
        For rowCount = 0 To dtData.Rows.Count - 1
            ' Only names missing from listMName are added. The match is exact and case-sensitive,
            ' so a name that differs from a local one only in case is added again.
            If listMName.IndexOf(dtData.Rows(rowCount).Item(1).ToString) < 0 Then
                ' The ID is parsed as a whole number and written back in invariant form, so " 0042
                ' " becomes "42". A value that is not an integer throws, which ends the loop and
                ' is reported by the Load handler.
                Dim meterialID As String = Long.Parse(dtData.Rows(rowCount).Item(2).ToString.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
                lvMeterial.Items.Add(dtData.Rows(rowCount).Item(1).ToString)
                listMName.Add(dtData.Rows(rowCount).Item(1).ToString)
                listMNum.Add(meterialID)
                ' Saves the new material locally so later loads find it in braderixMeterial.
                ' Apostrophes in the name are doubled for the SQL literal.
                SqlCommandExecute("insert into braderixMeterial (MeterialName,MeterialID) values('" & dtData.Rows(rowCount).Item(1).ToString.Replace("'", "''") & "'," & meterialID & ")")
            End If
        Next

    End Sub

    Private Sub tvProduct_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvProduct.AfterSelect
        Try
            '将材料与产品的关系保存
            If IsNothing(tvProduct.SelectedNode) Then Exit Sub
            ' Only leaf nodes are linked, so selecting a group node does nothing.
            If tvProduct.SelectedNode.Nodes.Count <> 0 Then Return
            ' A product that already has a row in braderixProSet is skipped whichever material it
            ' belongs to, so each product links to at most one material.
            If GetDataResult("select ID from braderixProSet where ProductID=" & tvProduct.SelectedNode.Tag).Rows.Count > 0 Then Exit Sub

            ' The material ID is found by locating txtSelected's text in listMName and reading the
            ' same position in listMNum. If no material has been chosen, IndexOf gives -1, the
            ' lookup throws, and the message box shows the error.
            SqlCommandExecute("insert into braderixProSet (braderixMeterialID,ProductID) values('" & listMNum(listMName.IndexOf(txtSelected.Text)) & "'," & tvProduct.SelectedNode.Tag & ")")
            lvSelectPro.Items.Add(tvProduct.SelectedNode.Text)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub lvMeterial_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvMeterial.SelectedIndexChanged
        Try
            If lvMeterial.SelectedIndices.Count > 0 Then
                ' The selected row index maps straight into listMName because the list view and
                ' the lists were filled in the same order. When the selection is cleared,
                ' txtSelected keeps the previous material, and that material's products are shown
                ' again.
                txtSelected.Text = listMName.Item(lvMeterial.SelectedIndices(0))
            End If
            lvSelectPro.Items.Clear()

            Dim rowCount As Integer = 0
            ' The default query reads names from Product; the branches below switch the table to
            ' match strSoftKind.
            Dim sqlStr As String = "select Name from Product  where id in (select ProductID from braderixProSet where braderixMeterialID=" & listMNum(listMName.IndexOf(txtSelected.Text)) & ")"

            '根据 软件种类 区分
            If strSoftKind = "1" Then
                sqlStr = "select Name from braderixProduct  where id in (select ProductID from braderixProSet where braderixMeterialID=" & listMNum(listMName.IndexOf(txtSelected.Text)) & ")"
            ElseIf strSoftKind = "2" Then '义齿协力
                sqlStr = "select Name from Category  where catnumber in (select ProductID from braderixProSet where braderixMeterialID=" & listMNum(listMName.IndexOf(txtSelected.Text)) & ")"
            End If

            Dim dtData As DataTable = GetDataResult(sqlStr)
            For rowCount = 0 To dtData.Rows.Count - 1
                lvSelectPro.Items.Add(dtData.Rows(rowCount).Item(0).ToString)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub lvSelectPro_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSelectPro.DoubleClick
        Try
            If lvSelectPro.SelectedIndices.Count <= 0 Then Exit Sub
            Dim proName As String = lvSelectPro.SelectedItems(0).Text
            ' The index is captured before the delete so the same item can be removed from the
            ' list afterwards.
            Dim selectIndex As Integer = lvSelectPro.SelectedIndices(0)
            '将产品与德国材料的对应删除
            '根据 软件种类 区分
            Dim sqlstr As String = ""
            ' The link is found through the product's name because the list holds only names.
            ' Apostrophes are doubled so names that contain them still match.
            If strSoftKind = "1" Then
                sqlstr = "delete from braderixProSet where ProductID=(select ID from braderixProduct where Name='" & proName.Replace("'", "''") & "')"
            ElseIf strSoftKind = "2" Then '义齿协力
                sqlstr = "delete from braderixProSet where ProductID=(select catnumber from Category where Name='" & proName.Replace("'", "''") & "')"
            Else
                sqlstr = "delete from braderixProSet where ProductID=(select ID from Product where Name='" & proName.Replace("'", "''") & "')"
            End If

            SqlCommandExecute(sqlstr)

            ' The list item is removed only after the delete has run without an exception.
            lvSelectPro.Items(selectIndex).Remove()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Has no body; links are removed by double-clicking instead.
    ''' </summary>
    Private Sub lvSelectPro_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvSelectPro.SelectedIndexChanged

    End Sub
End Class
