Imports Xunit

<Collection("site")>
Public Class NavigationTests
    Inherits PageTest

    Public Sub New(site As Site)
        MyBase.New(site)
    End Sub

    <Fact>
    Public Sub RefusesAccountsWithoutTheRole()
        ' With SecurityAdministrators empty, the browser's account CORP\admin holds no role, so
        ' opening the page redirects to the non-admin error page.
        Site.Sql("DELETE FROM SecurityAdministrators")
        Dim browser As New Browser(Site)
        browser.Open()
        Assert.Equal("/error/nonsecurityadmin.aspx", browser.Location)

        ' The role held through a security group lets the account in.
        Dim id = AddGroup("Security Admins", members:={"CORP\admin"})
        Site.Sql("INSERT INTO SecurityAdministrators (Role, SecurityGroupID) VALUES ('PS Security Groups', ?)", id)
        browser = New Browser(Site)
        browser.Open()
        ' Location is Nothing when the page rendered without a redirect.
        Assert.Null(browser.Location)

        ' An account the database doesn't know, or a disabled one, gets no page.
        Site.Sql("UPDATE UserAccounts SET Enabled = 0")
        browser = New Browser(Site)
        ' Both checks are needed: the grid must not be rendered, and the browser must land on some
        ' error page.
        Assert.DoesNotContain("RadGrid1", browser.Open())
        Assert.StartsWith("/error/", browser.Location)
        Site.Sql("DELETE FROM UserAccounts")
        browser = New Browser(Site)
        Assert.DoesNotContain("RadGrid1", browser.Open())
        Assert.StartsWith("/error/", browser.Location)
    End Sub

    <Fact>
    Public Sub GroupNameOpensTheEditPageOfItsKind()
        AddGroup("Finance")
        AddGroup("Admins", "S-1-5-21-7-500")
        Dim browser As New Browser(Site)
        ' InRow builds the postback target from the row's RadGrid1_iN_ index. The name link goes
        ' to the local or the directory edit page, depending on whether the group has a SID.
        browser.PostBack(InRow(browser.Open(), "Finance", "LinkButton1"))
        Assert.EndsWith("/editlocalsg.aspx", browser.Location)
        browser.PostBack(InRow(browser.Open(), "Admins", "LinkButton1"))
        Assert.EndsWith("/editadsg.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub ManageMembersOpensTheMembersPageForLocalGroups()
        AddGroup("Finance")
        AddGroup("Admins", "S-1-5-21-7-500")
        Dim browser As New Browser(Site)
        Dim html = browser.Open()
        Assert.DoesNotContain("Manage Members", Row(html, "Admins"))
        ' The row menu of a directory group has no Manage Members item. For the local group,
        ' argument 0:0 on its RadMenu1 leads to the members page.
        browser.PostBack(InRow(html, "Finance", "RadMenu1"), "0:0")
        Assert.EndsWith("/viewmembers.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub LinksGoToTheSiblingScreens()
        Dim browser As New Browser(Site)
        For Each link In {"AddLocalSGButton addlocalsg.aspx", "AddADSGButton addadsg.aspx", "DebugGroupMembershipButton testad.aspx",
                          "DebugSyncDataButton debugadsyncdata.aspx", "ClonePermissionsButton clonepermissions.aspx"}
            ' Each entry is a button ID and the page it must redirect to. The page is reopened
            ' every time because the previous postback moved the browser away.
            browser.Open()
            browser.PostBack(link.Split(" "c)(0))
            Assert.EndsWith("/" & link.Split(" "c)(1), browser.Location)
        Next
    End Sub

End Class
