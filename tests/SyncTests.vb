Imports System.Text.RegularExpressions
Imports Xunit

<Collection("site")>
Public Class SyncTests
    Inherits PageTest

    Private Const Sid As String = "S-1-5-21-7-1001"

    Public Sub New(site As Site)
        MyBase.New(site)
        ' Every sync test needs the CORP domain, so it is added after the base constructor has
        ' reset the data.
        AddDomain()
    End Sub

    ''' <summary>Runs Manual Synchronization from the group's row menu, as a new session.</summary>
    Private Function Synchronize(Optional groupName As String = "Finance") As String
        Dim browser As New Browser(Site)
        ' A new Browser means a new session. The 0:1 argument on the row's RadMenu1 starts the
        ' sync, and the postback's HTML is returned.
        Return browser.PostBack(InRow(browser.Open(), groupName, "RadMenu1"), "0:1")
    End Function

    <Fact>
    Public Sub ManualSynchronizationMatchesTheDirectory()
        ' With ADSyncAutoAddUsers on, the sync creates accounts for directory members missing from
        ' UserAccounts, such as bob and carol here.
        Setting("ADSyncAutoAddUsers", True)
        Setting("ADNoSecurityGroups", 2)
        AddUser("CORP\alice", "Alice", "Smith")
        AddUser("CORP\dave", "Dave", "Brown")
        Dim id = AddGroup("Finance", Sid, members:={"CORP\dave"})
        AddPasswordList("Payroll", id)
        Site.Ldif(Site.UserEntry("alice", "Alice", "Smith") & Site.UserEntry("bob", "Bob", "Jones") & Site.UserEntry("carol", "Carol", "White") &
                  Site.GroupEntry("Inner", "S-1-5-21-7-1002", "carol") & Site.GroupEntry("Finance", Sid, "alice", "bob", "Inner"))

        ' Finance holds alice and bob directly and carol through the nested Inner group, so those
        ' three are expected. dave is not in the directory group and drops out.
        Dim html = Synchronize()

        Assert.Contains("syncProcessComplete();", html)
        Assert.Equal("corp\alice,corp\bob,corp\carol", Members(id))
        Assert.Equal("Bob Jones 1", Site.Sql("SELECT FirstName || ' ' || Surname || ' ' || Enabled FROM UserAccounts WHERE UserID = 'CORP\bob'")(0))
        ' dave, now in no group, ends disabled with ADNoSecurityGroups set to 2. The reminder
        ' about Payroll, which the group could use, goes to the list's administrator CORP\admin.
        Assert.Equal(False, Site.Sql("SELECT Enabled FROM UserAccounts WHERE UserID = 'CORP\dave'")(0))
        Assert.Contains("Payroll", Site.Sql("SELECT Value2 FROM EmailQueue WHERE UserID = 'CORP\admin'"))
        Assert.NotEqual(New DateTime(1900, 1, 1), Site.Sql("SELECT ADSyncTime FROM SecurityGroups")(0))
    End Sub

    <Fact>
    Public Sub NewAccountsStopAtTheLicenceLimitWithOneAlert()
        Setting("ADSyncAutoAddUsers", True)
        ' With one client access licence and one account already present (the count check below),
        ' neither bob nor carol is added. The group stays empty and the warning appears once, not
        ' once per user.
        Site.Sql("INSERT INTO Licenses (LicenseType, NoLicenses) VALUES ('Client Access Licenses', 1)")
        Dim id = AddGroup("Finance", Sid)
        Site.Ldif(Site.UserEntry("bob", "Bob", "Jones") & Site.UserEntry("carol", "Carol", "White") & Site.GroupEntry("Finance", Sid, "bob", "carol"))

        Dim html = Synchronize()

        Assert.Equal("", Members(id))
        Assert.Equal(1L, CLng(Site.Sql("SELECT Count(*) FROM UserAccounts")(0)))
        Assert.Single(Regex.Matches(html, "insufficient Client Access Licenses"))
    End Sub

    <Fact>
    Public Sub GroupRenamedInTheDirectoryIsRenamed()
        AddGroup("Finance", Sid)
        ' The group is matched by objectSid rather than by name, so the directory's Accounts entry
        ' renames the Finance row.
        Site.Ldif(Site.GroupEntry("Accounts", Sid))
        Synchronize()
        Assert.Equal("Accounts", Site.Sql("SELECT SecurityGroupName FROM SecurityGroups")(0))
    End Sub

    <Fact>
    Public Sub MemberDisabledInTheDirectoryIsDisabledWhenEnabledStateIsSynced()
        Setting("SyncADEnabledStatus", True)
        AddUser("CORP\alice", "Alice", "Smith")
        AddGroup("Finance", Sid, members:={"CORP\alice"})
        ' 514 marks alice disabled in the directory. The extra department line checks that other
        ' attributes are copied too.
        Site.Ldif(Site.UserEntry("alice", "Alice", "Smith", 514, "department: Audit") & Site.GroupEntry("Finance", Sid, "alice"))
        Synchronize()
        Assert.Equal(False, Site.Sql("SELECT Enabled FROM UserAccounts WHERE UserID = 'CORP\alice'")(0))
        Assert.Equal("Audit", Site.Sql("SELECT Department FROM UserAccounts WHERE UserID = 'CORP\alice'")(0))
    End Sub

    <Fact>
    Public Sub MemberDeletedFromTheDirectoryIsDisabledOrDeletedAsSet()
        AddUser("CORP\dave", "Dave", "Brown")
        Dim id = AddGroup("Finance", Sid, members:={"CORP\dave"})
        Site.Ldif(Site.GroupEntry("Finance", Sid))

        ' SyncADDeleteStatus 1 disables a member who is missing from the directory group, and 0
        ' deletes the account.
        Setting("SyncADDeleteStatus", 1)
        Synchronize()
        Assert.Equal(False, Site.Sql("SELECT Enabled FROM UserAccounts WHERE UserID = 'CORP\dave'")(0))

        Setting("SyncADDeleteStatus", 0)
        ' dave is made a member again so that the second sync has him to process.
        Site.Sql("INSERT INTO SecurityGroupsMembership (SecurityGroupID, UserID) VALUES (?, 'CORP\dave')", id)
        Synchronize()
        Assert.Empty(Site.Sql("SELECT UserID FROM UserAccounts WHERE UserID = 'CORP\dave'"))
    End Sub

    <Fact>
    Public Sub UnreadableDirectoryLeavesMembershipsAlone()
        Site.Sql("DELETE FROM ADDomains; DELETE FROM PrivilegedAccounts")
        ' Only the stored password differs from the working domain, so the bind fails and the
        ' directory cannot be read.
        AddDomain("wrong password")
        Setting("ADSyncAutoAddUsers", True)
        AddUser("CORP\alice", "Alice", "Smith")
        Dim id = AddGroup("Finance", Sid, members:={"CORP\alice"})
        Site.Ldif(Site.UserEntry("bob", "Bob", "Jones") & Site.GroupEntry("Finance", Sid, "bob"))
        Synchronize()
        ' The unreadable directory must leave alice's membership as it was and must not bring in
        ' bob.
        Assert.Equal("corp\alice", Members(id))
    End Sub

End Class
