Imports Xunit

<Collection("site")>
Public Class DirectoryTests
    Inherits PageTest

    Public Sub New(site As Site)
        MyBase.New(site)
    End Sub

    <Fact>
    Public Sub CheckADAccountStatusAnswersFromTheDirectory()
        Site.Ldif(Site.UserEntry("alice", "Alice", "Smith") & Site.UserEntry("bob", "Bob", "Jones", 514))
        Dim page = NewPage()
        ' Each lookup binds to the LDAP server that Site started on LdapPort. An enabled account
        ' gives 0 and a 514 (disabled) account gives 1. A name missing from the directory gives 2,
        ' and a name without a DOMAIN\ prefix gives -1.
        Dim status = Function(userID As String) page.CheckADAccountStatus(userID, "corp.local", "dc=corp,dc=local", "cn=admin,dc=corp,dc=local", "admin", "", "", True, "127.0.0.1:" & Site.LdapPort)

        Assert.Equal(0, status("corp\alice"))
        Assert.Equal(1, status("corp\bob"))
        Assert.Equal(2, status("corp\carol"))
        Assert.Equal(-1, status("alice"))
    End Sub

End Class
