Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Xunit

<Collection("site")>
Public Class GridTests
    Inherits PageTest

    Public Sub New(site As Site)
        MyBase.New(site)
    End Sub

    <Fact>
    Public Sub ListsEveryGroupWithItsDetails()
        AddDomain()
        AddUser("CORP\alice", "Alice", "Smith")
        AddUser("CORP\bob", "Bob", "Jones")
        AddGroup("Finance", "", "Money people", {"CORP\alice", "CORP\bob"})
        AddGroup("Sales")
        Dim admins = AddGroup("Admins", "S-1-5-21-7-500", "Directory admins", {"CORP\alice"})
        ' Only the Admins group gets a sync time, so only its row shows one and the other rows
        ' show --- in that column.
        Site.Sql("UPDATE SecurityGroups SET ADSyncTime = '2026-03-04 17:06:00' WHERE SecurityGroupID = ?", admins)

        Dim html = New Browser(Site).Open()
        ' Text folds a row to its visible words: the name, the member count in brackets, the
        ' description, Internal, then the sync time. AddGroup fills ADDomainNetBIOS only for
        ' groups with a SID, so only Admins shows (CORP) after its name.
        Assert.Contains("Finance (2) Money people Internal ---", Text(Row(html, "Finance")))
        Assert.Contains("Sales (0) Internal ---", Text(Row(html, "Sales")))
        Assert.Contains("Admins (CORP) (1) Directory admins Internal 3/4/2026 5:06 PM", Text(Row(html, "Admins")))
        ' The icon depends on the kind of group: groups without a SID get the local icon and
        ' directory groups get the plain one.
        Assert.Contains("securitygroupslocal.png", Row(html, "Finance"))
        Assert.Contains("images/securitygroups.png", Row(html, "Admins"))

        ' The user's own culture comes before the site's.
        Site.Sql("UPDATE UserAccounts SET CultureInfo = 'en-GB' WHERE UserID = 'CORP\admin'")
        ' en-GB puts the day before the month and uses a 24-hour clock, so the same stored time
        ' reads differently from the row above.
        Assert.Contains("04/03/2026 17:06", Text(Row(New Browser(Site).Open(), "Admins")))

        ' Forms-based sign-in has no directory: its links and the sync column go.
        Setting("FormsBasedAuthentication", True)
        html = New Browser(Site).Open()
        Assert.Contains(">Finance</a>", html)
        Assert.DoesNotContain("Add AD Security Group", html)
        Assert.DoesNotContain("Last AD Sync", html)
    End Sub

    <Fact>
    Public Sub SortsAndFiltersWithTheKeptFunctions()
        AddGroup("Finance")
        AddGroup("Sales")
        AddGroup("Admins")
        Dim browser As New Browser(Site)
        Dim html = browser.Open()

        ' The pattern takes only the filter-function dropdown of the name column. Singleline lets
        ' .*? cross lines, and Text turns the option tags into a space-separated list.
        Dim functions = Regex.Match(html, "<select name=""RadGrid1\$FilterFunction_SecurityGroupName"".*?</select>", RegexOptions.Singleline).Value
        Assert.Equal("NoFilter Contains DoesNotContain StartsWith EndsWith EqualTo NotEqualTo GreaterThan LessThan GreaterThanOrEqualTo LessThanOrEqualTo", Text(functions).Trim())

        ' The same browser keeps its state between postbacks, so sorting the same column twice
        ' gives ascending order first, then descending.
        Assert.Matches("Admins.*Finance.*Sales", Text(browser.PostBack("RadGrid1", "Sort$SecurityGroupName")))
        Assert.Matches("Sales.*Finance.*Admins", Text(browser.PostBack("RadGrid1", "Sort$SecurityGroupName")))

        ' With only the filter text given, IN keeps Finance and Admins but drops Sales, so the
        ' match ignores case.
        html = browser.PostBack("RadGrid1", "Filter", New Dictionary(Of String, String) From {{"RadGrid1$FilterTextBox_SecurityGroupName", "IN"}})
        Assert.Contains(">Finance</a>", html)
        Assert.Contains(">Admins</a>", html)
        Assert.DoesNotContain(">Sales</a>", html)
    End Sub

    <Fact>
    Public Sub ExpandedRowListsTheGroupsMembers()
        AddUser("CORP\alice", "Alice", "Smith")
        AddUser("CORP\bob", "Bob", "Jones")
        AddGroup("Finance", members:={"CORP\bob", "CORP\alice"})
        AddGroup("Sales")

        ' Each group row is followed by one nested row. Finance was given bob before alice but
        ' lists Alice first, so members come out sorted. Sales has no members, so its nested row
        ' has no text.
        Dim nested = Regex.Matches(New Browser(Site).Open(), "<tr class=""rgNestedRow"".*?</tr>", RegexOptions.Singleline)
        Assert.Equal(2, nested.Count)
        Assert.Equal("Alice Smith (CORP\alice) Bob Jones (CORP\bob)", Text(nested(0).Value).Trim())
        Assert.Equal("", Text(nested(1).Value).Trim())
    End Sub

    <Fact>
    Public Sub GridLayoutActionsSaveThePageSizeForTheUser()
        For i = 1 To 12
            AddGroup("Group " & i.ToString("00"))
        Next
        ' A saved page size of 20 for this account lets all twelve groups show on the first open.
        Site.Sql("INSERT INTO GridSettings (UserID, GridName, ScreenResolution, PageSize) VALUES ('CORP\admin', 'SecurityGroups', '', 20)")
        Dim browser As New Browser(Site)
        Assert.Contains(">Group 12</a>", browser.Open())

        ' Choosing 10 in the actions combo both saves the size and re-renders the grid, so twelve
        ' groups now fill two pages.
        Dim html = browser.PostBack("GridActionsComboBox", "", New Dictionary(Of String, String) From {{"GridActionsComboBox", "10"}})
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.')", html)
        Assert.Contains(">Group 10</a>", html)
        Assert.DoesNotContain(">Group 11</a>", html)
        Assert.Contains("Page 1 of 2", html)
        Assert.Equal(10L, CLng(Site.Sql("SELECT PageSize FROM GridSettings WHERE UserID = 'CORP\admin'")(0)))
        ' A fresh browser reads the saved size back from GridSettings, so the setting outlives the
        ' session.
        Assert.DoesNotContain(">Group 11</a>", New Browser(Site).Open())
    End Sub

    <Fact>
    Public Sub ToggleShowsThenHidesTheIDColumn()
        AddGroup("Finance")
        Dim browser As New Browser(Site)
        ' The ID column starts hidden and its sort link appears only while the column is shown.
        ' Each ToggleIDsButton postback flips the column's state.
        Assert.DoesNotContain("Sort$SecurityGroupID", browser.Open())
        Assert.Contains("Sort$SecurityGroupID", browser.PostBack("ToggleIDsButton"))
        Assert.DoesNotContain("Sort$SecurityGroupID", browser.PostBack("ToggleIDsButton"))
    End Sub

End Class
