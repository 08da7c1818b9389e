Imports Xunit

<Collection("site")>
Public Class DeleteTests
    Inherits PageTest

    Public Sub New(site As Site)
        MyBase.New(site)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheGroupWithItsAccess()
        AddUser("CORP\alice", "Alice", "Smith")
        ' Finance gets a member, a password-list grant and a security-administrator row below, so
        ' the delete must clear every one of the four tables checked afterwards.
        Dim id = AddGroup("Finance", members:={"CORP\alice"})
        AddGroup("Sales")
        AddPasswordList("Payroll", id)
        Site.Sql("INSERT INTO SecurityAdministrators (Role, SecurityGroupID) VALUES ('PS Security Groups', ?)", id)
        Dim browser As New Browser(Site)

        ' The postback targets the RadMenu1 found in Finance's row with index path "0:2", which is
        ' the second-level item at index 2 under that menu's first item.
        Dim html = browser.PostBack(InRow(browser.Open(), "Finance", "RadMenu1"), "0:2")

        Assert.DoesNotContain(">Finance</a>", html)
        Assert.Contains(">Sales</a>", html)
        Assert.Empty(Site.Sql("SELECT SecurityGroupID FROM SecurityGroups WHERE SecurityGroupID = ? UNION ALL SELECT SecurityGroupID FROM SecurityGroupsMembership WHERE SecurityGroupID = ? " &
                              "UNION ALL SELECT SecurityGroupID FROM PasswordListsACL WHERE SecurityGroupID = ? UNION ALL SELECT SecurityGroupID FROM SecurityAdministrators WHERE SecurityGroupID = ?", id, id, id, id))
        ' Assert.Contains on a result set needs a queued CORP\admin row whose Value2 equals
        ' Payroll, the list that lost the group's access.
        Assert.Contains("Payroll", Site.Sql("SELECT Value2 FROM EmailQueue WHERE UserID = 'CORP\admin'"))
        Assert.Contains(Site.Sql("SELECT Description FROM Auditing"), Function(d) d.ToString().Contains("'Finance'"))
    End Sub

    <Fact>
    Public Sub PassiveNodeDisablesTheActions()
        Setting("PassiveNode", True)
        AddGroup("Finance")
        Dim browser As New Browser(Site)
        Dim html = browser.Open()
        ' With PassiveNode on, the add button carries the disabled link class and the actions
        ' drop-down is rendered disabled.
        Assert.Matches("id=""AddLocalSGButton""[^>]*class=""[^""]*stLink_Disabled""", html)
        Assert.Matches("<select[^>]*name=""GridActionsComboBox""[^>]*disabled", html)

        ' The same delete is posted anyway. The single remaining SecurityGroups row shows the
        ' server also refuses it, not only the rendered page.
        browser.PostBack(InRow(html, "Finance", "RadMenu1"), "0:2")
        Assert.Single(Site.Sql("SELECT SecurityGroupID FROM SecurityGroups"))
    End Sub

End Class
