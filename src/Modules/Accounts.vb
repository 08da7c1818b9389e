Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Linq
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' Each query here opens its own connection from the PasswordstateConnectionString setting with
    ''' the SQLNCLI11 provider and closes it before returning. Each change is followed by a separate
    ''' audit write, so a change and its audit row never share a transaction.
    ''' </summary>
    Public Module Accounts

        ''' <summary>
        ''' "First Surname (UserID)" of the signed-in user, as the audit texts begin.
        ''' </summary>
        Private Function SignedInUser() As String
            Dim Session = HttpContext.Current.Session
            ' VB's & turns a missing Session value into "", so a session without the names gives
            ' blank names and an empty "()" rather than an error. Outside a request,
            ' HttpContext.Current is Nothing and this throws.
            Return Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ")"
        End Function

        ''' <summary>
        ''' The grid's rows: every security group with its domain, site and member count (domain values "" for local
        ''' groups). An array holding "" gives every site, else only the listed SiteIDs.
        ''' </summary>
        Public Function QuerySecurityGroups(ByVal SiteIDs As String()) As DataTable

            Dim DataTable As New DataTable
            ' Rows.Add in the read loop fills cells by position, so these fifteen columns must
            ' stay in the order the values are passed there. Typed columns keep a database NULL as
            ' a null cell.
            DataTable.Columns.Add("SecurityGroupID", GetType(Integer))
            DataTable.Columns.Add("SecurityGroupName")
            DataTable.Columns.Add("Description")
            DataTable.Columns.Add("ADSecurityGroup", GetType(Boolean))
            DataTable.Columns.Add("ADDomainNetBIOS")
            DataTable.Columns.Add("ObjectSID")
            DataTable.Columns.Add("FQDN")
            DataTable.Columns.Add("PAReadID")
            DataTable.Columns.Add("ADDomainLDAP")
            DataTable.Columns.Add("SiteID", GetType(Integer))
            DataTable.Columns.Add("LDAP")
            DataTable.Columns.Add("DomainControllerFQDN")
            DataTable.Columns.Add("ADSyncTime", GetType(DateTime))
            DataTable.Columns.Add("SiteLocation")
            DataTable.Columns.Add("Members", GetType(Integer))

            ' SecurityGroups.* supplies the group's own columns read below (ID, name, description,
            ' ADSecurityGroup, ADDomainNetBIOS, ObjectSID, SiteID, ADSyncTime). The named columns
            ' come from the joined tables.
            Dim sql As String = "SELECT SecurityGroups.*, ADDomains.FQDN, ADDomains.PAReadID, ADDomains.ADDomainLDAP, ADDomains.LDAP, ADDomains.DomainControllerFQDN, Sites.SiteLocation, "
            ' COUNT in the correlated subquery gives 0, not NULL, for a group with no members.
            sql += "(SELECT Count(SGMID) FROM [SecurityGroupsMembership] WHERE SecurityGroupsMembership.SecurityGroupID = SecurityGroups.SecurityGroupID) AS Members "
            sql += "FROM [SecurityGroups] "
            ' The LEFT JOINs keep groups with no matching domain or site. Their joined columns
            ' arrive as DBNull, which ToString in the read loop turns into "".
            sql += "LEFT JOIN [ADDomains] ON ADDomains.ADDomainNetBIOS = SecurityGroups.ADDomainNetBIOS "
            sql += "LEFT JOIN [Sites] ON Sites.SiteID = SecurityGroups.SiteID "
            ' One placeholder is added per ID, so {"2", "5"} gives "IN (?, ?)". A "" anywhere, as
            ' in {"3", ""}, drops the filter and returns every site.
            If Not SiteIDs.Contains("") Then sql += "WHERE SecurityGroups.SiteID IN (" & String.Join(", ", SiteIDs.Select(Function(s) "?")) & ") "
            sql += "ORDER BY SecurityGroups.SecurityGroupName"

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()
                Dim myCommand As New OleDbCommand(sql, myConnection)
                ' OleDb binds ? placeholders by position, not by the repeated name "SiteID".
                ' Values are therefore added in the array's order, and only when the same
                ' Contains("") test built the IN clause.
                If Not SiteIDs.Contains("") Then
                    For Each SiteID In SiteIDs
                        myCommand.Parameters.AddWithValue("SiteID", SiteID)
                    Next
                End If

                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    ' Integer, Boolean and date cells are passed as read, so NULLs stay null;
                    ' every text cell goes through ToString.
                    DataTable.Rows.Add(myReader("SecurityGroupID"), myReader("SecurityGroupName").ToString, myReader("Description").ToString, myReader("ADSecurityGroup"), myReader("ADDomainNetBIOS").ToString, myReader("ObjectSID").ToString, myReader("FQDN").ToString, myReader("PAReadID").ToString, myReader("ADDomainLDAP").ToString, myReader("SiteID"), myReader("LDAP").ToString, myReader("DomainControllerFQDN").ToString, myReader("ADSyncTime"), myReader("SiteLocation").ToString, myReader("Members"))
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

            Return DataTable

        End Function

        ''' <summary>
        ''' Every domain, the longest FQDN first, so that a child domain is matched before its parent.
        ''' </summary>
        Public Function QueryAllDomainsSortedByFQDNLength() As DataTable

            Dim DataTable As New DataTable
            DataTable.Columns.Add("ADDomainNetBIOS")
            DataTable.Columns.Add("FQDN")
            DataTable.Columns.Add("ADDomainLDAP")

            ' Rows are buffered so that the length sort can run in code after the connection has
            ' closed.
            Dim Rows As New List(Of Object())

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()
                Dim myCommand As New OleDbCommand("SELECT ADDomainNetBIOS, FQDN, ADDomainLDAP FROM [ADDomains]", myConnection)
                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    Rows.Add(New Object() {myReader("ADDomainNetBIOS").ToString, myReader("FQDN").ToString, myReader("ADDomainLDAP").ToString})
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

            ' The length of the FQDN (index 1) decides the order, longest first, so an FQDN of 15
            ' characters comes before one of 12. OrderByDescending is stable, so equal lengths
            ' keep the order in which the rows were read.
            For Each Row In Rows.OrderByDescending(Function(r) r(1).ToString.Length)
                DataTable.Rows.Add(Row)
            Next

            Return DataTable

        End Function

        ''' <summary>
        ''' "netbios\sam" in lower case for the first domain whose LDAP suffix ends the DN (case ignored); "" when none.
        ''' The privileged account is not needed for this.
        ''' </summary>
        Public Function GetUsersDomainNetBIOSFromDistinguishedName(ByVal Domains As DataTable, ByVal SamAccountName As String, ByVal DistinguishedName As String, ByVal PrivilegedAccountUserName As String, ByVal PrivilegedAccountPassword As String) As String

            ' Rows are tried in the table's order and the first match wins. For the DN
            ' "CN=X,DC=eu,DC=corp,DC=local", rows with LDAP "DC=eu,DC=corp,DC=local" and
            ' "DC=corp,DC=local" both match, so the child is chosen only if its row comes first.
            ' The length-sorted table arranges this when the child's FQDN is longer.
            For Each Row As DataRow In Domains.Rows
                ' Every string ends with "", so without the blank check a domain lacking an LDAP
                ' suffix would match any DN.
                If Row("ADDomainLDAP").ToString <> "" AndAlso DistinguishedName.EndsWith(Row("ADDomainLDAP").ToString, StringComparison.OrdinalIgnoreCase) Then
                    ' NetBIOS "EU" with SamAccountName "Ab12" gives "eu\ab12".
                    Return LCase(Row("ADDomainNetBIOS").ToString & "\" & SamAccountName)
                End If
            Next

            Return ""

        End Function

        Public Sub AddUserToSecurityGroup(ByVal SecurityGroupID As Integer, ByVal SecurityGroupName As String, ByVal UserName As String, ByVal UserID As String)

            ' The insert does not look for an existing membership first. The audit row is written
            ' only after the insert succeeds, with 0 for the list and password IDs because no list
            ' is involved.
            ExecuteSQL("INSERT INTO [SecurityGroupsMembership] (SecurityGroupID, UserID) VALUES (?, ?)", SecurityGroupID, UserID)
            AddAuditing("Security Group Membership Added", SignedInUser() & " added the User Account '" & UserName & " (" & UserID & ")' to the Security Group '" & SecurityGroupName & "'.", 0, 0)

        End Sub

        Public Sub RemoveUserFromSecurityGroup(ByVal SecurityGroupID As Integer, ByVal SecurityGroupName As String, ByVal UserName As String, ByVal UserID As String)

            ' The row count from ExecuteSQL is ignored, so the removal is audited even when no
            ' membership row matched.
            ExecuteSQL("DELETE FROM [SecurityGroupsMembership] WHERE (SecurityGroupID = ?) AND (UserID = ?)", SecurityGroupID, UserID)
            AddAuditing("Security Group Membership Removed", SignedInUser() & " removed the User Account '" & UserName & " (" & UserID & ")' from the Security Group '" & SecurityGroupName & "'.", 0, 0)

        End Sub

        Public Sub AddNewUserViaManualADSync(ByVal UserID As String, ByVal FirstName As String, ByVal Surname As String, ByVal EmailAddress As String, ByVal UserPrincipalName As String, ByVal Enabled As Boolean, ByVal Department As String, ByVal Office As String, ByVal SiteID As String)

            ' Values bind by position, so their order must match the column list; SiteID is passed
            ' as text.
            ExecuteSQL("INSERT INTO [UserAccounts] (UserID, FirstName, Surname, EmailAddress, UserPrincipalName, Enabled, Department, Office, SiteID) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)",
                       UserID, FirstName, Surname, EmailAddress, UserPrincipalName, Enabled, Department, Office, SiteID)
            AddAuditing("User Account Added", SignedInUser() & " added the User Account '" & FirstName & " " & Surname & " (" & UserID & ")' by Manual AD Synchronization.", 0, 0)

        End Sub

        ''' <summary>
        ''' Deletes the account with its memberships, list permissions and security administrator roles.
        ''' </summary>
        Public Sub DeleteUserAccount(ByVal UserID As String, ByVal FirstName As String, ByVal Surname As String)

            ' Table names come only from this fixed array, so concatenating them into the SQL adds
            ' no caller text. The account row goes last, after the rows that refer to it. Each
            ' delete runs on its own connection, so a failure partway leaves the earlier deletes
            ' done and writes no audit row.
            For Each Table In {"SecurityGroupsMembership", "PasswordListsACL", "SecurityAdministrators", "UserAccounts"}
                ExecuteSQL("DELETE FROM [" & Table & "] WHERE (UserID = ?)", UserID)
            Next
            AddAuditing("User Account Deleted", SignedInUser() & " deleted the User Account '" & FirstName & " " & Surname & " (" & UserID & ")'.", 0, 0)

        End Sub

        ''' <summary>
        ''' Deletes the group with its memberships, list permissions and security administrator roles.
        ''' </summary>
        Public Sub DeleteSecurityGroup(ByVal SecurityGroupID As String, ByVal SecurityGroupName As String, ByVal ADSecurityGroup As Boolean)

            For Each Table In {"SecurityGroupsMembership", "PasswordListsACL", "SecurityAdministrators", "SecurityGroups"}
                ' This follows the same order as DeleteUserAccount, keyed by SecurityGroupID, with
                ' the SecurityGroups row last. ADSecurityGroup only chooses "AD" or "Local" in the
                ' audit text.
                ExecuteSQL("DELETE FROM [" & Table & "] WHERE (SecurityGroupID = ?)", SecurityGroupID)
            Next
            AddAuditing("Security Group Deleted", SignedInUser() & " deleted the " & If(ADSecurityGroup, "AD", "Local") & " Security Group '" & SecurityGroupName & "'.", 0, 0)

        End Sub

        ''' <summary>
        ''' A new user's lists: a new private list the user administers, or the shared lists marked for new users with
        ''' their NewUserPermission.
        ''' </summary>
        Public Sub AddPasswordListNewUser(ByVal PrivateList As Boolean, ByVal FirstName As String, ByVal Surname As String, ByVal UserID As String)

            ' Each entry is {PasswordListID, list name, NewUserPermission}, read by index in the
            ' loop below.
            Dim Lists As New List(Of String())

            If PrivateList Then
                ExecuteSQL("INSERT INTO [PasswordLists] (PasswordList, PrivatePasswordList) VALUES (?, 1)", FirstName & " " & Surname & "'s Private Passwords")
                ' MAX(PasswordListID) is taken as the list just inserted. This relies on IDs
                ' rising and on no other list being added between the two statements, which use
                ' separate connections.
                ExecuteSQL("INSERT INTO [PasswordListsACL] (PasswordListID, UserID, Permission) SELECT MAX(PasswordListID), ?, 'A' FROM [PasswordLists]", UserID)
            End If

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()
                Dim sql As String = "SELECT PasswordListID, PasswordList, NewUserPermission FROM [PasswordLists] "
                ' With PrivateList, the query reads back only that newest list, for its ID and
                ' name in the audit, and no shared lists are granted. Otherwise it reads every
                ' shared list that has a NewUserPermission.
                sql += If(PrivateList, "WHERE PasswordListID = (SELECT MAX(PasswordListID) FROM [PasswordLists])", "WHERE (NewUserPermission <> '') AND (PrivatePasswordList = 0)")
                Dim myCommand As New OleDbCommand(sql, myConnection)
                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    Lists.Add(New String() {myReader("PasswordListID").ToString, myReader("PasswordList").ToString, myReader("NewUserPermission").ToString})
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

            For Each Item In Lists
                ' The private list already got its 'A' row above, so only shared lists are
                ' inserted here, each with its own NewUserPermission.
                If Not PrivateList Then ExecuteSQL("INSERT INTO [PasswordListsACL] (PasswordListID, UserID, Permission) VALUES (?, ?, ?)", Item(0), UserID, Item(2))
                ' Item(0) is text that is converted to AddAuditing's Integer PasswordListID, so
                ' each audit row carries the list's ID.
                AddAuditing("Password List Permissions Added", SignedInUser() & " gave the User Account '" & FirstName & " " & Surname & " (" & UserID & ")' access to the " & If(PrivateList, "new Private", "Shared") & " Password List '" & Item(1) & "'.", Item(0), 0)
            Next

        End Sub

    End Module

End Namespace
