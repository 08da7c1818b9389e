Imports System.Configuration
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The base of the page's tests: puts the starting data back before each test and sets up groups, accounts and the
''' directory domain the way the larger application stores them.
''' </summary>
Public MustInherit Class PageTest

    Protected ReadOnly Site As Site

    Protected Sub New(site As Site)
        Me.Site = site
        site.Reset()
    End Sub

    ''' <summary>
    ''' The page's code-behind, to call its functions directly. It is made without running Page's constructor, which
    ''' would start ASP.NET's runtime and hand the configuration (the test's App.config) over to web.config files.
    ''' </summary>
    Protected Shared Function NewPage() As admin_securitygroups_default
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(admin_securitygroups_default)), admin_securitygroups_default)
    End Function

    ''' <summary>The page's visible text, tags dropped and white space folded.</summary>
    Protected Shared Function Text(html As String) As String
        Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", " ")), "\s+", " ")
    End Function

    ''' <summary>The grid row of a group, by the name its link shows.</summary>
    Protected Shared Function Row(html As String, groupName As String) As String
        Return Regex.Match(html, "<tr class=""rg(Alt)?Row"">((?!</tr>).)*>" & Regex.Escape(groupName) & "</a>((?!</tr>).)*</tr>", RegexOptions.Singleline).Value
    End Function

    ''' <summary>The __EVENTTARGET of a control inside a group's row, e.g. RadMenu1 or LinkButton1.</summary>
    Protected Shared Function InRow(html As String, groupName As String, control As String) As String
        Return "RadGrid1$i" & Regex.Match(Row(html, groupName), "RadGrid1_i(\d+)_").Groups(1).Value & "$" & control
    End Function

    Protected Sub AddUser(userID As String, first As String, surname As String, Optional enabled As Boolean = True)
        Site.Sql("INSERT INTO UserAccounts (UserID, FirstName, Surname, EmailAddress, Enabled) VALUES (?, ?, ?, ?, ?)", userID, first, surname, first.ToLower() & "@corp.local", enabled)
    End Sub

    Protected Function AddGroup(name As String, Optional sid As String = "", Optional description As String = "", Optional members As String() = Nothing) As Long
        Dim id = CLng(Site.Sql("INSERT INTO SecurityGroups (SecurityGroupName, Description, ADSecurityGroup, ADDomainNetBIOS, ObjectSID) VALUES (?, ?, ?, ?, ?); SELECT last_insert_rowid()",
                               name, description, sid <> "", If(sid = "", "", "CORP"), sid)(0))
        For Each userID In If(members, New String() {})
            Site.Sql("INSERT INTO SecurityGroupsMembership (SecurityGroupID, UserID) VALUES (?, ?)", id, userID)
        Next
        Return id
    End Function

    ''' <summary>The CORP domain on the directory stand-in, read with its administrator as the privileged account.</summary>
    Protected Sub AddDomain(Optional password As String = "admin")
        Dim aes = System.Security.Cryptography.Aes.Create()
        aes.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(ConfigurationManager.AppSettings("EncryptionKey")))
        Dim data = Encoding.UTF8.GetBytes(password)
        Dim blob = aes.IV.Concat(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)).ToArray()
        Site.Sql("INSERT INTO PrivilegedAccounts (PrivilegedAccountID, UserName, Password) VALUES (1, 'cn=admin,dc=corp,dc=local', ?)", blob)
        Site.Sql("INSERT INTO ADDomains (ADDomainNetBIOS, FQDN, ADDomainLDAP, DomainControllerFQDN, PAReadID) VALUES ('CORP', 'corp.local', 'dc=corp,dc=local', ?, 1)", "127.0.0.1:" & Site.LdapPort)
    End Sub

    ''' <summary>A password list that a group can use, administered by CORP\admin (who gets its reminders).</summary>
    Protected Sub AddPasswordList(name As String, groupID As Long)
        Dim id = Site.Sql("INSERT INTO PasswordLists (PasswordList) VALUES (?); SELECT last_insert_rowid()", name)(0)
        Site.Sql("INSERT INTO PasswordListsACL (PasswordListID, SecurityGroupID, Permission) VALUES (?, ?, 'M')", id, groupID)
        Site.Sql("INSERT INTO PasswordListsACL (PasswordListID, UserID, Permission) VALUES (?, 'CORP\admin', 'A')", id)
    End Sub

    Protected Sub Setting(name As String, value As Object)
        Site.Sql("UPDATE SystemSettings SET [" & name & "] = ?", value)
    End Sub

    Protected Function Members(groupID As Long) As String
        Return String.Join(",", Site.Sql("SELECT lower(UserID) FROM SecurityGroupsMembership WHERE SecurityGroupID = ? ORDER BY 1", groupID))
    End Function

End Class
