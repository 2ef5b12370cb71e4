Imports BradeRix.StandIn
Imports lanteNia
Imports Xunit

' Signing in to the order service (frmQHLogin) and linking products to its materials (frmMPSet).
Public Class ServiceTests
    ''' <summary>
    ''' Fills in and submits the login form, then returns it so its labels can be read. The caller's
    ''' DialogCloser must already be running to close any message box the click shows.
    ''' </summary>
    Private Shared Function SignIn(user As String, password As String) As frmQHLogin
        Dim login As New frmQHLogin
        login.Show()
        login.txtUserName.Text = user
        login.txtPassName.Text = password
        Raise(login, "cmdLogin_Click")
        Return login
    End Function

    <Fact>
    Public Sub SignInStoresTheLoginOnlyForTheRightAccountAndCaption()
        StartService()
        CreateDatabase("signin")
        ' The local name 蓝岭义齿 is compared with the name the service has on record for the account.
        SqlCommandExecute("insert into systemset (Kind, Value1) values ('CapName', '蓝岭义齿')")
        Using closer As New DialogCloser
            Assert.NotEqual("登录成功", SignIn("heng9admin", "bad").lblMsg.Text)
            SignIn("otherlab", "654321")
            ' The wrong password fails the sign-in. otherlab's registered name, 北山义齿, does not
            ' match the local name.
            Assert.Equal({"登录失败，请联系商家。", "贵公司在网络上注册的名称为：北山义齿.与系统设置-基本信息中的定义不符。"}, closer.Messages)
            ' Neither failed attempt stores an account.
            Assert.Equal(0, GetDataResult("select * from braderixUser").Rows.Count)
            Dim right As frmQHLogin = SignIn("heng9admin", "123456")
            Assert.Equal("蓝岭义齿", right.txtCapName.Text)
            Assert.Equal("登录成功", right.lblMsg.Text)
        End Using
        ' Only the matching sign-in stores a row, holding the user, password and the service's
        ' code LL01.
        Dim stored As DataRow = GetDataResult("select UserName,UserPass,UserCoder from braderixUser").Rows(0)
        Assert.Equal({"heng9admin", "123456", "LL01"}, stored.ItemArray)
    End Sub

    <Fact>
    Public Sub MainWindowUsesTheAccountJustSignedIn()
        StartService()
        CreateDatabase("account")
        ' This time the local name matches otherlab's registered name, so that sign-in succeeds.
        SqlCommandExecute("insert into systemset (Kind, Value1) values ('CapName', '北山义齿')")
        Using closer As New DialogCloser, main As New frmQHUpdate
            main.Show()
            ' Runs when cmdQHSet opens the login form as a modal box, and signs in before the
            ' closer shuts it.
            closer.Answer = Sub(f)
                                Dim login As frmQHLogin = DirectCast(f, frmQHLogin)
                                login.txtUserName.Text = "otherlab"
                                login.txtPassName.Text = "654321"
                                Raise(login, "cmdLogin_Click")
                            End Sub
            Raise(main, "cmdQHSet_Click")
            Assert.True(main.cmdMPSet.Enabled)
        End Using
        ' The shared strUserName and strPassWord now hold the account that was just signed in.
        Assert.Equal("otherlab", strUserName)
        Assert.Equal("654321", strPassWord)
    End Sub

    <Fact>
    Public Sub ProductIsLinkedToTheSelectedMaterialAndUnlinked()
        StartService()
        CreateDatabase("products")
        ' Sets the shared account directly, since frmMPSet reads the service's materials with it.
        strUserName = "heng9admin" : strPassWord = "123456"
        SqlCommandExecute("insert into Product (Name, kind) values ('烤瓷牙', '固定')")
        SqlCommandExecute("insert into Product (Name, kind) values ('全冠', '固定')")
        Using closer As New DialogCloser, setup As New frmMPSet
            setup.Show()
            ' The service's catalogue is merged into the local materials.
            Assert.Equal(5, GetDataResult("select * from braderixMeterial").Rows.Count)
            ' Selecting a material puts its name in txtSelected, which the link check below
            ' compares with.
            setup.lvMeterial.Items(setup.lvMeterial.Items.Count - 1).Selected = True
            Dim material As String = setup.txtSelected.Text
            Dim crown As TreeNode = setup.tvProduct.Nodes(0).Nodes(1)
            Assert.Equal("全冠", crown.Text)
            ' Selecting a product node links it to the selected material; crown.Tag holds the
            ' product id used in the query.
            setup.tvProduct.SelectedNode = crown
            Dim link As DataTable = GetDataResult("select m.MeterialName from braderixProSet s, braderixMeterial m where s.braderixMeterialID = m.MeterialID and s.ProductID = " & crown.Tag)
            Assert.Equal(material, link.Rows(0)(0))
            Assert.Equal("全冠", setup.lvSelectPro.Items(0).Text)
            setup.lvSelectPro.Items(0).Selected = True
            ' A double-click on the linked product removes the link, so braderixProSet is left
            ' empty.
            Raise(setup, "lvSelectPro_DoubleClick")
            Assert.Equal(0, setup.lvSelectPro.Items.Count)
            Assert.Empty(closer.Messages)
        End Using
        Assert.Equal(0, GetDataResult("select * from braderixProSet").Rows.Count)
    End Sub
End Class
