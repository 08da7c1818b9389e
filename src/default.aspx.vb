' Drives an admin grid of security groups and runs on-demand synchronization of directory-backed
' groups against the application's database. Each grid row's menu carries eleven values joined
' with the ¿ character, built in RadGrid1_ItemDataBound; RadMenu1_ItemClick splits them and routes
' to member management, deletion or ManualResynchronize. A sync loads the group's local members
' and all domain users from the database and reads the group's directory members into page-level
' DataTables. It then adds missing users and memberships, removes memberships no longer in the
' directory, and reconciles each member's enabled, deleted and profile fields. Those DataTables
' and the privileged credentials held in Session are shared state, so the query methods must run
' before the Process and Update methods that read them.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports Telerik.Web.UI
Imports Telerik
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports Passwordstate.Security
Imports Passwordstate
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.IO

Partial Class admin_securitygroups_default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Users who are members of the group being synced, with their domain connection details and
    ''' decrypted privileged password; it is filled by QueryUserAccounts(SecurityGroupID), grows
    ''' when new users are auto-added, and drives UpdateUserAccountEnabedDeletedStatus.
    ''' </summary>
    Public UserAccounts_DataTable As New DataTable
    ''' <summary>
    ''' Every domain-qualified user in the database (any UserID containing a backslash);
    ''' ProcessNewUsersInADSecurityGroup uses it to decide whether a directory member already exists
    ''' as a user or must be created.
    ''' </summary>
    Public AllUserAccounts_DataTable As New DataTable
    ''' <summary>
    ''' Current local memberships of the group being synced, including a "First Surname" UserName
    ''' column that is used in removal calls and notification text.
    ''' </summary>
    Public SecurityGroupsMembership_PS_DataTable As New DataTable
    ''' <summary>
    ''' Directory members of the group as read by QuerySecurityGroupsMembership_AD; it is disposed
    ''' and set to Nothing part-way through ManualResynchronize, so later steps must use the
    ''' combined copy instead.
    ''' </summary>
    Public SecurityGroupsMembership_AD_DataTable As New DataTable
    ''' <summary>
    ''' Copy of the directory member rows that outlives the directory table, so the enabled-status
    ''' and profile-field pass that runs after the directory table is disposed can still look users
    ''' up.
    ''' </summary>
    Public SecurityGroupsMembership_AD_Combined_DataTable As New DataTable
    ''' <summary>
    ''' Holds one ObjectSID column; the page is a new instance on every request, so Page_Load adds
    ''' the column in both branches before ManualResynchronize appends the synced group's SID.
    ''' </summary>
    Public SecurityGroupProcessed As New DataTable
    ''' <summary>
    ''' Guards the licence alert so it is raised at most once per sync; ManualResynchronize resets
    ''' it to False after the add and remove passes.
    ''' </summary>
    Public boolLicenseRestrictionEmailSent As Boolean = False
    Public WindowsSyncUserID As String = ""
    Public WindowsSyncPassword As String = ""

    ''' <summary>
    ''' On first load, performs the session and admin-role checks and shapes the UI; on postback,
    ''' only rebuilds the page-level table column that the sync code needs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then

            ' Session status is checked against this page's path before any other setup runs.
            QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = Environment.NewLine & ReturnCSSStyling()

            ' Grid layout settings are keyed by the "SecurityGroups" name and the session's screen
            ' resolution; GridActionsComboBox_SelectedIndexChanged saves them under the same key.
            LoadGridSettings("SecurityGroups", CType(Session("ScreenResolution"), String), RadGrid1)

            ' Make sure this is a Security Admin before we continue
            If QueryIfSecurityAdminRole("PS Security Groups") = False Then Response.Redirect("/error/nonsecurityadmin.aspx", True)

            ' With forms-based login there are no directory groups to manage, so directory
            ' controls and the sync time column are hidden.
            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                AD_UI1.Visible = False
                AD_UI2.Visible = False
                RadGrid1.MasterTableView.GetColumn("ADSyncTime").Visible = False
            End If

            ' The session timeout is raised to 60 minutes while this page is open; the navigation
            ' and sync handlers set it back to the session's InactivityTimeout value.
            HttpContext.Current.Session.Timeout = 60

            SecurityGroupProcessed.Columns.Add("ObjectSID")

            ' On a passive node every control that would change data is disabled, and
            ' OnClientClick is cleared so the client script cannot trigger the action either.
            If Session("PassiveNode") = True Then
                GridActionsComboBox.Enabled = False
                AddLocalSGButton.Enabled = False
                AddLocalSGButton.OnClientClick = Nothing
                AddLocalSGButton.CssClass = "stLink_Disabled"
                ClonePermissionsButton.Enabled = False
                ClonePermissionsButton.OnClientClick = Nothing
                ClonePermissionsButton.CssClass = "stLink_Disabled"
                AddADSGButton.Enabled = False
                AddADSGButton.OnClientClick = Nothing
                AddADSGButton.CssClass = "stLink_Disabled"
            End If

        Else

            ' The column has to be added on postbacks too, because the fields are rebuilt for each
            ' request and a sync started from the menu writes a row into this table.
            SecurityGroupProcessed.Columns.Add("ObjectSID")

        End If

    End Sub

    ''' <summary>
    ''' Loads the privileged account used to read the directory and puts its user name and password
    ''' into Session, where QuerySecurityGroupsMembership_AD reads them.
    ''' </summary>
    Public Sub QueryPrivilegedAccountCredentials(ByVal PrivilegedAccountID As String)

        Dim DataTable As New DataTable
        DataTable = QueryPrivilegedAccount(PrivilegedAccountID, "", True)

        ' If several rows come back, the last one wins; if none do, the Session values from an
        ' earlier call are left as they were.
        For Each DataRow As DataRow In DataTable.Rows
            Session("PrivilegedAccountUserName") = DataRow("UserName").ToString
            Session("PrivilegedAccountPassword") = DataRow("Password").ToString
        Next

        DataTable.Dispose()

    End Sub

    ''' <summary>
    ''' The session timeout is restored before leaving so the 60-minute value set in Page_Load does
    ''' not carry over to the next page.
    ''' </summary>
    Protected Sub AddLocalSGButton_Click(sender As Object, e As EventArgs) Handles AddLocalSGButton.Click

        HttpContext.Current.Session.Timeout = HttpContext.Current.Session("InactivityTimeout")
        Response.Redirect("addlocalsg.aspx")

    End Sub

    Protected Sub AddADSGButton_Click(sender As Object, e As EventArgs) Handles AddADSGButton.Click

        HttpContext.Current.Session.Timeout = HttpContext.Current.Session("InactivityTimeout")
        Response.Redirect("addadsg.aspx")

    End Sub


    ''' <summary>
    ''' Handles the row menu: the clicked item's Value holds the eleven ¿-separated fields packed in
    ''' RadGrid1_ItemDataBound, and the item's Text picks the action.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)

        Dim value As String = e.Item.Value.ToString
        ' The fields are positional: 0 ID, 1 name, 2 directory flag, 3 NetBIOS name, 4 ObjectSID,
        ' 5 FQDN, 6 privileged account ID, 7 domain LDAP path, 8 SiteID, 9 LDAP flag, 10 domain
        ' controller. A value that contains ¿ would shift every later index.
        Dim array = value.Split("¿"c)

        Session("SecurityGroupID") = array(0)
        Session("SecurityGroupName") = array(1)
        Session("ADSecurityGroup") = array(2)
        ' SiteID is index 8; index 3 is the NetBIOS name.
        Session("SiteID") = array(8)

        Select Case e.Item.Text

            Case "Manage Members"
                ' The string "False" is compared with a Boolean, so only local groups are
                ' redirected to the member page; for directory groups this item is hidden anyway.
                If array(2) = False Then

                    Response.Redirect("viewmembers.aspx")

                End If

            Case "Manual Synchronization"

                ' Fields 3 to 10 are passed in the order that ManualResynchronize's parameters
                ' expect, so a change to the packing in ItemDataBound must be made here too.
                ManualResynchronize(array(0), array(1), array(3), array(4), array(5), array(6), array(7), array(8), array(9), array(10))
                RadGrid1.Rebind()

                HttpContext.Current.Session.Timeout = HttpContext.Current.Session("InactivityTimeout")

                ' Registers a client-side call that runs when the response reaches the browser,
                ' after the sync and the grid rebind have finished on the server.
                Dim scriptString As String = "syncProcessComplete();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RunJavascript", scriptString, True)

            Case "Delete"

                ' The reminder query joins through this group's membership and ACL rows, so it
                ' runs before DeleteSecurityGroup, while the group still stands as it was.
                Dim AdditionalBodyText = "This was caused by the Security Group " & array(1) & " being deleted from Passwordstate. "
                SendPasswordResetReminder(array(0), "", StripHTML(AdditionalBodyText, False))
                DeleteSecurityGroup(array(0), array(1), array(2))
                RadGrid1.Rebind()

        End Select

    End Sub

    ''' <summary>
    ''' Syncs one directory-backed group. It loads credentials and local data, reads directory
    ''' membership, and only when that read succeeds does it add and remove members and reconcile
    ''' account status. Errors anywhere are caught, stored in Session and logged rather than thrown
    ''' to the page.
    ''' </summary>
    Sub ManualResynchronize(ByVal SecurityGroupID As Integer, ByVal SecurityGroupName As String, ByVal ADDomainNetBIOS As String, ByVal ObjectSID As String, ByVal FQDN As String, ByVal PAReadID As String, ByVal ADDomainLDAP As String, ByVal SiteID As String, ByVal LDAP As Boolean, ByVal DomainControllerFQDN As String)

        Dim strPreviousUser As String = ""
        Dim strPreviousEnabled As String = ""
        Dim boolUserMembershipQueriedSuccessfully As Boolean = False

        ' This must come first: QuerySecurityGroupsMembership_AD builds its directory connection
        ' from the Session credentials stored here.
        QueryPrivilegedAccountCredentials(PAReadID)

        Try

            UserAccounts_DataTable = New DataTable
            UserAccounts_DataTable.Columns.Add("UserID")
            UserAccounts_DataTable.Columns.Add("FirstName")
            UserAccounts_DataTable.Columns.Add("Surname")
            UserAccounts_DataTable.Columns.Add("EmailAddress")
            UserAccounts_DataTable.Columns.Add("UserPrincipalName")
            UserAccounts_DataTable.Columns.Add("Enabled").DataType = GetType(System.Boolean)
            UserAccounts_DataTable.Columns.Add("FQDN")
            UserAccounts_DataTable.Columns.Add("ADDomainLDAP")
            UserAccounts_DataTable.Columns.Add("PrivilegedAccountUserName")
            UserAccounts_DataTable.Columns.Add("PrivilegedAccountPassword")
            UserAccounts_DataTable.Columns.Add("Department")
            UserAccounts_DataTable.Columns.Add("Office")
            UserAccounts_DataTable.Columns.Add("LDAP").DataType = GetType(System.Boolean)
            UserAccounts_DataTable.Columns.Add("DomainControllerFQDN")
            ' The table is replaced by the one QueryUserAccounts builds, so its column layout
            ' comes from that function.
            UserAccounts_DataTable = QueryUserAccounts(SecurityGroupID)
            ' An empty ID selects the every-domain-user query instead of the group-member query.
            AllUserAccounts_DataTable = QueryUserAccounts("")

            Dim SpecificDomainController = ""

            ' An explicitly configured domain controller takes priority; otherwise the domain's
            ' FQDN is used as the server name.
            If DomainControllerFQDN = "" Then
                SpecificDomainController = FQDN
            Else
                SpecificDomainController = DomainControllerFQDN
            End If

            SecurityGroupsMembership_AD_Combined_DataTable = New DataTable
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("SecurityGroupName")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("ObjectSID")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("UserID")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("FirstName")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("Surname")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("EmailAddress")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("UserPrincipalName")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("Enabled").DataType = GetType(System.Boolean)
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("Department")
            SecurityGroupsMembership_AD_Combined_DataTable.Columns.Add("Office")

            SecurityGroupsMembership_PS_DataTable = New DataTable
            SecurityGroupsMembership_PS_DataTable.Columns.Add("SGMID")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("SecurityGroupID")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("UserID")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("FirstName")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("Surname")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("UserName")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("Department")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("Office")
            SecurityGroupsMembership_PS_DataTable.Columns.Add("EmailAddress")

            SecurityGroupsMembership_AD_DataTable = New DataTable
            SecurityGroupsMembership_AD_DataTable.Columns.Add("SecurityGroupName")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("ObjectSID")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("UserID")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("FirstName")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("Surname")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("EmailAddress")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("UserPrincipalName")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("Enabled").DataType = GetType(System.Boolean)
            SecurityGroupsMembership_AD_DataTable.Columns.Add("Department")
            SecurityGroupsMembership_AD_DataTable.Columns.Add("Office")

            ' Local membership must be loaded before the directory read, because the add pass
            ' checks each directory member against it.
            SecurityGroupsMembership_PS_DataTable = QuerySecurityGroupsMembership_PS(SecurityGroupID)

            ' The group's SID is recorded before the directory read, so it is in the table even if
            ' that read fails.
            SecurityGroupProcessed.Rows.Add(ObjectSID)
            ' The result is False only when an exception was caught in the read; a group SID that
            ' resolves to nothing still returns True with no member rows.
            boolUserMembershipQueriedSuccessfully = QuerySecurityGroupsMembership_AD(SecurityGroupID, SecurityGroupName, FQDN, ObjectSID, LDAP, SpecificDomainController)

            If boolUserMembershipQueriedSuccessfully Then

                ' The directory rows are copied before the directory table is disposed below,
                ' because the status pass at the end still needs them.
                For Each DataRow In SecurityGroupsMembership_AD_DataTable.Rows

                    SecurityGroupsMembership_AD_Combined_DataTable.Rows.Add(DataRow("SecurityGroupName").ToString, DataRow("ObjectSID").ToString, DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, DataRow("UserPrincipalName").ToString, DataRow("Enabled"), DataRow("Department").ToString, DataRow("Office").ToString)

                Next

                ' Adds first, then removes. Users created during the add pass are appended to
                ' UserAccounts_DataTable, so the status pass later covers them too.
                ProcessNewUsersInADSecurityGroup(SecurityGroupID, SecurityGroupName, ADDomainNetBIOS, ObjectSID, SiteID)
                ' If the directory returned no members, every local member counts as missing and
                ' is removed.
                ProcessUsersDontExistInADSecurityGroup(SecurityGroupID, SecurityGroupName, ADDomainNetBIOS, ObjectSID)

            End If

            ' The sync time is stamped whether or not the directory read succeeded.
            UpdateADSyncTime(SecurityGroupID)

            SecurityGroupsMembership_PS_DataTable.Clear()
            SecurityGroupsMembership_PS_DataTable.Dispose()
            SecurityGroupsMembership_PS_DataTable = Nothing

            SecurityGroupsMembership_AD_DataTable.Clear()
            SecurityGroupsMembership_AD_DataTable.Dispose()
            SecurityGroupsMembership_AD_DataTable = Nothing

            ' Reset after the add pass so a later sync on the same page instance can raise the
            ' licence alert again.
            boolLicenseRestrictionEmailSent = False

            ' The status pass is skipped on a failed read; otherwise every member would look
            ' absent from the combined table and fall back to a per-user directory query.
            If boolUserMembershipQueriedSuccessfully Then UpdateUserAccountEnabedDeletedStatus()

            ' The tables are cleared and released only after the status pass, which reads both
            ' UserAccounts_DataTable and the combined table.
            UserAccounts_DataTable.Clear()
            UserAccounts_DataTable.Dispose()
            UserAccounts_DataTable = Nothing

            AllUserAccounts_DataTable.Clear()
            AllUserAccounts_DataTable.Dispose()
            AllUserAccounts_DataTable = Nothing

            SecurityGroupsMembership_AD_Combined_DataTable.Clear()
            SecurityGroupsMembership_AD_Combined_DataTable.Dispose()
            SecurityGroupsMembership_AD_Combined_DataTable = Nothing

        Catch ex As Exception
            HttpContext.Current.Session("ErrorCode") = ex.Message.ToString
            HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString
            AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Returns users with their domain connection details and the privileged account password,
    ''' decrypted by AES_Decrypt. A group ID gives that group's members, joined to the domain
    ''' through the group's NetBIOS name; an empty string gives every domain-qualified user.
    ''' </summary>
    Function QueryUserAccounts(ByVal SecurityGroupID As String) As DataTable

        Dim strPreviousUser As String = ""
        Dim sql As String = ""

        Dim Datatable As New DataTable
        Datatable.Columns.Add("UserID")
        Datatable.Columns.Add("FirstName")
        Datatable.Columns.Add("Surname")
        Datatable.Columns.Add("EmailAddress")
        Datatable.Columns.Add("UserPrincipalName")
        Datatable.Columns.Add("Enabled").DataType = GetType(System.Boolean)
        Datatable.Columns.Add("FQDN")
        Datatable.Columns.Add("ADDomainLDAP")
        Datatable.Columns.Add("PrivilegedAccountUserName")
        Datatable.Columns.Add("PrivilegedAccountPassword")
        Datatable.Columns.Add("Department")
        Datatable.Columns.Add("Office")
        Datatable.Columns.Add("LDAP").DataType = GetType(System.Boolean)
        Datatable.Columns.Add("DomainControllerFQDN")

        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            myConnection.Open()

            ' The group query finds the domain through the group's NetBIOS name, so every member
            ' row gets the group's domain and privileged account.
            If SecurityGroupID <> "" Then

                sql = "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname, UserAccounts.EmailAddress, UserAccounts.UserPrincipalName, UserAccounts.Enabled, UserAccounts.Department, UserAccounts.Office, ADDomains.FQDN, ADDomains.ADDomainLDAP, ADDomains.LDAP, ADDomains.DomainControllerFQDN, PrivilegedAccounts.UserName, PrivilegedAccounts.Password "
                sql += "FROM [UserAccounts] "
                sql += "INNER JOIN [SecurityGroupsMembership] ON SecurityGroupsMembership.UserID = UserAccounts.UserID "
                sql += "INNER JOIN [SecurityGroups] ON SecurityGroups.SecurityGroupID = SecurityGroupsMembership.SecurityGroupID "
                sql += "INNER JOIN [ADDomains] ON ADDomains.ADDomainNetBIOS = SecurityGroups.ADDomainNetBIOS "
                sql += "INNER JOIN [PrivilegedAccounts] ON PrivilegedAccounts.PrivilegedAccountID = ADDomains.PAReadID "
                sql += "WHERE (SecurityGroupsMembership.SecurityGroupID = ?)"

            Else

                ' The domain is taken from the text before the first backslash; for "corp\jsmith",
                ' CHARINDEX returns 5 and SUBSTRING(UserID, 1, 4) gives "corp", which is joined to
                ' ADDomains.ADDomainNetBIOS.
                sql = "SELECT UserID, FirstName, Surname, EmailAddress, UserPrincipalName, Enabled, Department, Office, SUBSTRING(UserID, 1, (CHARINDEX('\', UserID) - 1)) AS ADDomainNetBIOS, ADDomains.FQDN, ADDomains.ADDomainLDAP, ADDomains.DomainControllerFQDN, ADDomains.LDAP, PrivilegedAccounts.UserName, PrivilegedAccounts.Password "
                sql += "FROM [UserAccounts] "
                sql += "INNER JOIN [ADDomains] ON ADDomains.ADDomainNetBIOS = SUBSTRING(UserID, 1, (CHARINDEX('\', UserID) - 1)) "
                sql += "INNER JOIN [PrivilegedAccounts] ON PrivilegedAccounts.PrivilegedAccountID = ADDomains.PAReadID "
                sql += "WHERE CHARINDEX('\', UserID) <> 0 --Needed so we don't include any 'Local' accounts which don't have any domain information"

            End If

            Dim myCommand As New OleDbCommand(sql, myConnection)
            ' OleDb binds parameters by position, so this single value fills the one ?
            ' placeholder; the all-users query has none.
            If SecurityGroupID <> "" Then myCommand.Parameters.AddWithValue("SecurityGroupID", SecurityGroupID)

            Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
            If myReader.HasRows Then

                While myReader.Read()

                    ' UserID is lowercased when loaded, while the other text fields are copied as
                    ' stored. Values are added in the table's column order, so the two lists must
                    ' stay aligned.
                    Datatable.Rows.Add(myReader("UserID").ToLower, myReader("FirstName").ToString, myReader("Surname").ToString, myReader("EmailAddress").ToString, myReader("UserPrincipalName").ToString, myReader("Enabled"), myReader("FQDN"), myReader("ADDomainLDAP"), myReader("UserName"), Passwordstate.Crypto.AES_Decrypt(CheckNullByte(myReader("Password"))), myReader("Department").ToString, myReader("Office").ToString, myReader("LDAP"), myReader("DomainControllerFQDN").ToString)

                End While

            End If

            myReader.Dispose()
            myCommand.Dispose()

            myConnection.Dispose()

        End Using

        Return Datatable

    End Function

    ''' <summary>
    ''' Returns the group's current local memberships joined to user details; the UserName column is
    ''' built here as FirstName, a space, then Surname.
    ''' </summary>
    Function QuerySecurityGroupsMembership_PS(ByVal SecurityGroupID As String) As DataTable

        Dim strPreviousUser As String = ""
        Dim sql As String = ""

        Dim Datatable As New DataTable
        Datatable.Columns.Add("SGMID")
        Datatable.Columns.Add("SecurityGroupID")
        Datatable.Columns.Add("UserID")
        Datatable.Columns.Add("FirstName")
        Datatable.Columns.Add("Surname")
        Datatable.Columns.Add("UserName")
        Datatable.Columns.Add("Department")
        Datatable.Columns.Add("Office")
        Datatable.Columns.Add("EmailAddress")

        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            myConnection.Open()

            sql = "SELECT SecurityGroupsMembership.*, UserAccounts.FirstName, UserAccounts.Surname, UserAccounts.Department, UserAccounts.Office, UserAccounts.EmailAddress "
            sql += "FROM [SecurityGroupsMembership] "
            sql += "INNER JOIN [UserAccounts] ON UserAccounts.UserID = SecurityGroupsMembership.UserID "
            sql += "WHERE (SecurityGroupsMembership.SecurityGroupID = ?)"

            Dim myCommand As New OleDbCommand(sql, myConnection)
            myCommand.Parameters.AddWithValue("SecurityGroupID", SecurityGroupID)

            Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
            If myReader.HasRows Then

                While myReader.Read()
                    ' SGMID keeps its database value; the other fields are converted to strings,
                    ' so database nulls become empty text.
                    Datatable.Rows.Add(myReader("SGMID"), myReader("SecurityGroupID").ToString, myReader("UserID").ToString, myReader("FirstName").ToString, myReader("Surname").ToString, myReader("FirstName").ToString + " " + myReader("Surname").ToString, myReader("Department").ToString, myReader("Office").ToString, myReader("EmailAddress").ToString)
                End While

            End If

            myReader.Dispose()
            myCommand.Dispose()

            myConnection.Dispose()

        End Using

        Return Datatable

    End Function

    ''' <summary>
    ''' Connects to the directory with the Session credentials, finds the group by its SID, renames
    ''' the local group if the directory name differs, and loads each user member into
    ''' SecurityGroupsMembership_AD_DataTable. Returns True unless an exception is caught, in which
    ''' case the error is logged and the default False is returned.
    ''' </summary>
    Function QuerySecurityGroupsMembership_AD(ByVal intSecurityGroupID As Integer, ByVal strSecurityGroup As String, ByVal FQDN As String, ByVal ObjectSID As String, ByVal LDAP As Boolean, ByVal DomainControllerFQDN As String) As Boolean

        Dim boolUserMembershipQueriedSuccessfully As Boolean = False
        ' Declared as Object so either PrincipalContext constructor can be assigned; Dispose is
        ' then called through late binding.
        Dim principalContext As New Object
        Dim group As GroupPrincipal = Nothing

        Try
            Dim ADDomains As New DataTable
            ' The domain list is passed to GetUsersDomainNetBIOSFromDistinguishedName for every
            ' member to resolve the user's domain prefix.
            ADDomains = QueryAllDomainsSortedByFQDNLength()

            Dim SpecificDomainController = ""

            If DomainControllerFQDN = "" Then
                SpecificDomainController = FQDN
            Else
                SpecificDomainController = DomainControllerFQDN
            End If

            ' With LDAP set to True, the context uses the default options on the server name.
            ' Otherwise it uses Negotiate with SSL on port 636, which must be reachable on the
            ' domain controller.
            If LDAP.ToString() = "True" Then
                principalContext = New PrincipalContext(ContextType.Domain, SpecificDomainController, Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())
            Else
                principalContext = New PrincipalContext(ContextType.Domain, SpecificDomainController & ":636", Nothing, ContextOptions.Negotiate Or ContextOptions.SecureSocketLayer, Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())
            End If

            ' The group is looked up by its ObjectSID, not by name, so a group renamed in the
            ' directory is still found.
            group = GroupPrincipal.FindByIdentity(principalContext, ObjectSID)

            ' If no group matches, nothing is added and the method still reports success with an
            ' empty member table.
            If Not group Is Nothing Then

                ' Update the Group name if required
                If LCase(group.Name.ToString) <> LCase(strSecurityGroup) Then

                    Dim strSQL As String = ""
                    Dim dbResult As Integer = 0

                    ' The name comparison ignores case, so only a real rename triggers this
                    ' update, which is keyed on ObjectSID rather than the group ID.
                    Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                        strSQL = "UPDATE [SecurityGroups] SET SecurityGroupName = ? WHERE (ObjectSID = ?)"

                        Dim myCommand As New OleDbCommand(strSQL, myConnection)

                        myCommand.Parameters.AddWithValue("SecurityGroupName", group.Name.ToString)
                        myCommand.Parameters.AddWithValue("ObjectSID", ObjectSID)

                        myConnection.Open()

                        dbResult = myCommand.ExecuteNonQuery()

                        myConnection.Close()
                        myCommand.Dispose()
                        myConnection.Dispose()

                    End Using

                End If

                ' The directory name of each group that is found is written to the debug log as an
                ' Info entry.
                AddDebugInfoDataNoRedirect("Info", group.Name, "Info")

                ' GetMembers(True) is the recursive form, so members of nested groups are listed
                ' as well.
                Using groupMembers As PrincipalSearchResult(Of Principal) = group.GetMembers(True)
                    For Each member As Principal In groupMembers

                        ' Entries whose structural class is "group" are skipped; only the other
                        ' members are looked up as users.
                        If member.StructuralObjectClass <> "group" Then

                            ' Each member is looked up again by distinguished name in its own
                            ' context, so members from another domain are resolved against that
                            ' domain.
                            Dim user As UserPrincipal = UserPrincipal.FindByIdentity(member.Context, IdentityType.DistinguishedName, member.DistinguishedName)

                            If Not user Is Nothing Then
                                Dim Office As String = ""
                                Dim Department As String = ""

                                Dim userDisplayName As String = user.DisplayName
                                Dim userFirstName As String = user.GivenName
                                Dim userSurname As String = user.Surname
                                Dim userEmailAddress As String = user.EmailAddress
                                Dim userDomain As String = ""
                                Dim UserPrincipalName As String = user.UserPrincipalName
                                ' The UserID is built as a domain-prefixed account name, using the
                                ' domain list and the privileged credentials to place the member
                                ' in its own domain.
                                userDomain = GetUsersDomainNetBIOSFromDistinguishedName(ADDomains, user.SamAccountName, member.DistinguishedName.ToString(), Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())

                                ' If userDomain is 0 length the domain is not located in PasswordState, so use current group details
                                If userDomain = "" Then userDomain = LCase(GetUsersNetBIOSDomain(FQDN) + "\" + user.SamAccountName)

                                ' Department and office are read from the underlying directory
                                ' entry; a missing attribute leaves the empty default.
                                Dim directoryEntry As System.DirectoryServices.DirectoryEntry = TryCast(user.GetUnderlyingObject(), DirectoryEntry)
                                If directoryEntry.Properties.Contains("department") Then
                                    Department = directoryEntry.Properties("department").Value.ToString
                                End If

                                If directoryEntry.Properties.Contains("physicalDeliveryOfficeName") Then
                                    Office = directoryEntry.Properties("physicalDeliveryOfficeName").Value.ToString
                                End If

                                ' user.Enabled can be null; its ToString is then empty, which is
                                ' not "true", so such an account is treated as disabled.
                                Dim UserEnabled As Boolean = True
                                If LCase(user.Enabled.ToString) = "true" Then
                                    UserEnabled = True
                                Else
                                    UserEnabled = False
                                End If

                                ' Make dam sure the userDomain variable is populated, because where this is blank for some reason, we are getting user accounts like @domail.local 
                                If userDomain <> "" Then SecurityGroupsMembership_AD_DataTable.Rows.Add(strSecurityGroup, ObjectSID, userDomain, userFirstName, userSurname, userEmailAddress, UserPrincipalName, UserEnabled, Left(Department, 300), Left(Office, 300))

                                ' Each user's directory entry and principal are disposed inside
                                ' the loop, so large groups do not hold connections open until the
                                ' end.
                                directoryEntry.Dispose()
                                directoryEntry = Nothing

                                user.Dispose()
                                user = Nothing

                                userDisplayName = ""
                                userFirstName = ""
                                userSurname = ""
                                userEmailAddress = ""
                            End If

                        End If

                    Next
                End Using

                ' The group is disposed on success; the Finally block checks it again for the
                ' exception path.
                group.Dispose()
            End If

            ' The context is set to Nothing here, so the TypeOf test in Finally is False
            ' afterwards and it is not disposed a second time.
            principalContext.Dispose()
            principalContext = Nothing

            ADDomains.Clear()
            ADDomains.Dispose()
            ADDomains = Nothing

            ' Success is reported only after every member has been processed and the resources
            ' released.
            boolUserMembershipQueriedSuccessfully = True
            Return boolUserMembershipQueriedSuccessfully

        Catch ex As Exception
            ' Error details go into Session and the debug log; the function then ends without a
            ' Return and gives back False.
            HttpContext.Current.Session("ErrorCode") = ex.Message.ToString
            HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString
            AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")

        Finally
            ' Runs on both paths, so a failure part-way through still releases the group and the
            ' directory context.
            If group IsNot Nothing Then group.Dispose()
            If TypeOf principalContext Is IDisposable Then principalContext.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Adds directory members that are missing from the group's local membership. Users already in
    ''' the database are only linked to the group. Unknown users are created first, when auto-add is
    ''' on and the licence count allows it.
    ''' </summary>
    Sub ProcessNewUsersInADSecurityGroup(ByVal intSecurityGroupID As Integer, ByVal strSecurityGroup As String, ByVal strDomainName As String, ByVal ObjectSID As String, ByVal SiteID As String)

        ' Default value
        Dim boolAddUserAccountSucceeded As Boolean = True

        Dim intLicensesAllowed As Integer
        ' The count of enabled users is taken once at the start and raised locally as new enabled
        ' users are admitted.
        Dim intNumberOfUsers As Integer = QueryNumberOfUsers()

        ' We only enforce No of licenses for the Default Passwordstate Site, all other Sites do not have access to Passwordstate licensing information
        If SiteID = "0" Then
            ' A limit of 0 or -1 skips the licence check below; sites other than "0" always get 0.
            intLicensesAllowed = QueryNumberOfLicenses()
        Else
            intLicensesAllowed = 0
        End If

        ' Add any users in AD, but missing from Passwordstate
        For Each DataRow As DataRow In SecurityGroupsMembership_AD_DataTable.Rows

            ' Query both the sets of DataTables (in PasswordState), and see if the user is part of the security Group
            If CheckIfUserIDIn_SecurityGroupsMembership_PS_DataTable(DataRow("UserID")) Then

            Else

                ' Check to see if the user is part of the System
                If CheckIfUserIDIn_AllUserAccounts_DataTable(DataRow("UserID")) Then
                    ' The user already exists in the database, so only the membership is added and
                    ' no licence is counted.
                    AddUserToSecurityGroup(intSecurityGroupID, strSecurityGroup, DataRow("FirstName").ToString & " " & DataRow("Surname").ToString, DataRow("UserID").ToString)
                Else
                    ' We need to double check group membership situations where users in the domain are a member of the group, but that domain which contains that user, is not yet processed in Passwordstate
                    If Session("ADSyncAutoAddUsers") = "True" Then

                        ' Only enabled users raise the count. With 10 licences and 9 enabled
                        ' users, the first new enabled user makes 10 and is added; the next makes
                        ' 11 and is refused. The count is not lowered after a refusal, so every
                        ' later new user in the loop is refused too.
                        If DataRow("Enabled") = "True" Then intNumberOfUsers = intNumberOfUsers + 1

                        ' Add User to the system, and then add them to the security group
                        If intLicensesAllowed = 0 Or intLicensesAllowed = -1 Or intNumberOfUsers <= intLicensesAllowed Then

                            ' Creates the user record first; the membership and password list
                            ' additions below rely on the user existing.
                            AddNewUserViaManualADSync(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, DataRow("UserPrincipalName").ToString, DataRow("Enabled"), DataRow("Department").ToString, DataRow("Office").ToString, SiteID)

                            ' Add to the UserAccounts DataTable
                            UserAccounts_DataTable.Rows.Add(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, DataRow("UserPrincipalName").ToString, DataRow("Enabled"), DataRow("Department").ToString, DataRow("Office").ToString)
                            ' The new user is appended so the status pass at the end of the sync
                            ' also reconciles them. Only the first eight columns are supplied, so
                            ' the rest stay empty.
                            UserAccounts_DataTable.AcceptChanges()

                            ' Add to the AllUserAccounts Datatable as well
                            AllUserAccounts_DataTable.Rows.Add(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, DataRow("UserPrincipalName").ToString, DataRow("Enabled"), DataRow("Department").ToString, DataRow("Office").ToString)
                            ' Adding the user here keeps a later directory row with the same
                            ' UserID on the existing-user path instead of creating the user again.
                            AllUserAccounts_DataTable.AcceptChanges()

                            ' Add to security group
                            AddUserToSecurityGroup(intSecurityGroupID, strSecurityGroup, DataRow("FirstName").ToString & " " & DataRow("Surname").ToString, DataRow("UserID").ToString)

                            ' Add user to private / shared passwordlists if configured in the system for auto adding of users to passwordlist
                            If HttpContext.Current.Session("AddPrivatePasswordList") = True Then AddPasswordListNewUser(True, DataRow("FirstName").ToString, DataRow("Surname").ToString, LCase(DataRow("UserID").ToString))
                            ' Private and shared password list creation are controlled by separate
                            ' Session flags and may both run for the same user.
                            If HttpContext.Current.Session("AddSharedPasswordList") = True Then AddPasswordListNewUser(False, DataRow("FirstName").ToString, DataRow("Surname").ToString, LCase(DataRow("UserID").ToString))
                        Else
                            ' A single refused user is enough to raise the licence alert after the
                            ' loop.
                            boolAddUserAccountSucceeded = False
                        End If
                    End If

                End If

            End If

        Next

        ' The alert goes to the browser through the AJAX manager and is raised only once, because
        ' the guard flag is set.
        If Session("ADSyncAutoAddUsers") = "True" And boolAddUserAccountSucceeded = False Then
            If boolLicenseRestrictionEmailSent = False Then
                RadAjaxManager1.Alert("Please note not all user accounts where added to the Security Group because of insufficient Client Access Licenses. Additional licenses can be purchased if you wish to synchronize more Active Directory user accounts.")
                boolLicenseRestrictionEmailSent = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes local memberships whose user is no longer a directory member of the group, then may
    ''' delete or disable the user depending on ADNoSecurityGroups. For each removal it queues
    ''' password reset recommendations for the lists the group can access.
    ''' </summary>
    Sub ProcessUsersDontExistInADSecurityGroup(ByVal intSecurityGroupID As Integer, ByVal strSecurityGroup As String, ByVal strDomainName As String, ByVal ObjectSID As String)

        ' Remove any users in Passwordstate, but missing from AD
        Dim AdditionalBodyText As String = ""

        ' Iterates the local membership loaded before the add pass, so members added during this
        ' sync are not considered for removal.
        For Each DataRow As DataRow In SecurityGroupsMembership_PS_DataTable.Rows

            If CheckIfUserIDIn_SecurityGroupsMembership_AD_DataTable(DataRow("UserID")) Then

            Else
                ' The removal comes first, so the membership check below sees the table as
                ' RemoveUserFromSecurityGroup leaves it.
                RemoveUserFromSecurityGroup(intSecurityGroupID, strSecurityGroup, DataRow("UserName").ToString, DataRow("UserID").ToString)

                ' With setting "0", a user left in no security group is deleted; with "2" such a
                ' user is disabled; any other value keeps the account.
                If Session("ADNoSecurityGroups") = "0" Then
                    Dim UserInSecurityGroups As Boolean = CheckIfUserInSecurityGroups(DataRow("UserID"))
                    If UserInSecurityGroups = False Then
                        DeleteUserAccount(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString)
                    End If
                End If

                If Session("ADNoSecurityGroups") = "2" Then
                    Dim UserInSecurityGroups As Boolean = CheckIfUserInSecurityGroups(DataRow("UserID"))
                    If UserInSecurityGroups = False Then
                        DisableUserAccount(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, True)
                    End If
                End If

                ' The explanatory text names the removed user and the group; StripHTML runs on it
                ' before it is passed on.
                AdditionalBodyText = "This was caused by the user " & DataRow("UserName").ToString & " (" & DataRow("UserID").ToString & ") having their account removed from the Security Group " & strSecurityGroup & ". "

                ' Called once per removed user, so removing three users sends the group's list
                ' recommendations three times with different text.
                SendPasswordResetReminder(intSecurityGroupID, "", StripHTML(AdditionalBodyText, False))

            End If

        Next

    End Sub


    ''' <summary>
    ''' Returns True if any row's UserID matches, ignoring case, so "CORP\JSmith" matches
    ''' "corp\jsmith".
    ''' </summary>
    Function CheckIfUserIDIn_SecurityGroupsMembership_PS_DataTable(ByVal UserID As String) As Boolean

        Dim boolResult As Boolean = False
        ' The query is lazy and runs on the loop below; a null UserID in a row would throw when
        ' ToLower is called.
        Dim rows = From myRow In SecurityGroupsMembership_PS_DataTable Where myRow.Field(Of String)("UserID").ToLower = UserID.ToLower

        For Each row In rows
            boolResult = True
        Next

        Return boolResult

    End Function

    ''' <summary>
    ''' Case-insensitive match against the directory members read in this sync; a False result marks
    ''' the local membership for removal.
    ''' </summary>
    Function CheckIfUserIDIn_SecurityGroupsMembership_AD_DataTable(ByVal UserID As String) As Boolean

        Dim boolResult As Boolean = False
        Dim rows = From myRow In SecurityGroupsMembership_AD_DataTable Where myRow.Field(Of String)("UserID").ToLower = UserID.ToLower

        For Each row In rows
            boolResult = True
        Next

        Return boolResult

    End Function

    ''' <summary>
    ''' Case-insensitive membership test against the group's users loaded for this sync.
    ''' </summary>
    Function CheckIfUserIDIn_UserAccounts_DataTable(ByVal UserID As String) As Boolean

        Dim boolResult As Boolean = False
        Dim rows = From myRow In UserAccounts_DataTable Where myRow.Field(Of String)("UserID").ToLower = UserID.ToLower

        For Each row In rows
            boolResult = True
        Next

        Return boolResult

    End Function

    ''' <summary>
    ''' Case-insensitive test against every domain user; True means the directory member already
    ''' exists and only needs linking to the group.
    ''' </summary>
    Function CheckIfUserIDIn_AllUserAccounts_DataTable(ByVal UserID As String) As Boolean

        Dim boolResult As Boolean = False
        Dim rows = From myRow In AllUserAccounts_DataTable Where myRow.Field(Of String)("UserID").ToLower = UserID.ToLower

        For Each row In rows
            boolResult = True
        Next

        Return boolResult

    End Function

    ''' <summary>
    ''' For each group user, refreshes profile fields from the combined directory rows, then applies
    ''' the directory enabled state when SyncADEnabledStatus is "True". Users missing from the
    ''' combined rows are queried in the directory one by one.
    ''' </summary>
    Sub UpdateUserAccountEnabedDeletedStatus()

        Dim strAccountEnabledStatus As String = ""

        ' Check the user account 'Enabled' status after the sync, and check for users being disabled or deleted

        For Each DataRow As DataRow In UserAccounts_DataTable.Rows

            ' Returns "True" or "False" for a user found in the group's directory membership, and
            ' an empty string when the user is not there.
            strAccountEnabledStatus = CheckIfUserIDIn_SecurityGroupsMembership_AD_Combined_DataTable(DataRow("UserID"))
            ' Department, office, email and UPN are compared with the directory copy and written
            ' back when any of them differs.
            CheckDepartmentOfficeFieldsforUser(DataRow("UserID"), DataRow("Department").ToString, DataRow("Office").ToString, DataRow("EmailAddress").ToString, DataRow("UserPrincipalName").ToString)

            ' Add check here if we are syncing enabled accounts
            If Session("SyncADEnabledStatus") = "True" Then
                ' The stored Enabled value and the directory value are both compared as lowercase
                ' text, so "True" and "true" count as equal.
                If strAccountEnabledStatus <> "" Then
                    If LCase(DataRow("Enabled").ToString) <> LCase(strAccountEnabledStatus) Then
                        If LCase(strAccountEnabledStatus) = "true" Then
                            EnableUserAccount(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString)
                        Else
                            DisableUserAccount(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, True)
                        End If
                    End If
                End If
            End If

            ' An empty status means the user was not in the group's directory membership, so the
            ' user's own account is checked directly.
            If strAccountEnabledStatus = "" Then CheckUserAccountStatusInAD(DataRow("UserID").ToString, DataRow("FirstName").ToString, DataRow("Surname").ToString, DataRow("EmailAddress").ToString, DataRow("Enabled"), DataRow("FQDN"), DataRow("ADDomainLDAP"), DataRow("PrivilegedAccountUserName"), DataRow("PrivilegedAccountPassword"), DataRow("Department").ToString, DataRow("Office").ToString, DataRow("LDAP"), DataRow("DomainControllerFQDN"))
            strAccountEnabledStatus = ""

        Next

    End Sub

    ''' <summary>
    ''' Applies the result code of CheckADAccountStatus: -1 does nothing, 0 enables, 1 disables, 2
    ''' deletes or disables. Each action depends on the SyncADEnabledStatus and SyncADDeleteStatus
    ''' Session settings.
    ''' </summary>
    Sub CheckUserAccountStatusInAD(ByVal UserID As String, ByVal FirstName As String, ByVal Surname As String, ByVal EmailAddress As String, ByVal Enabled As Boolean, ByVal FQDN As String, ByVal ADDomainLDAP As String, ByVal PrivilegedAccountUserName As String, ByVal PrivilegedAccountPassword As String, ByVal Department As String, ByVal Office As String, ByVal LDAP As Boolean, ByVal DomainControllerFQDN As String)

        Dim strSql As String = ""
        Dim ADAccountQueryCode As Integer = 0

        ' This call may also update the user's department and office in the database when the
        ' account is active.
        ADAccountQueryCode = CheckADAccountStatus(UserID, FQDN, ADDomainLDAP, PrivilegedAccountUserName, PrivilegedAccountPassword, Department, Office, LDAP, DomainControllerFQDN)

        Select Case ADAccountQueryCode
            ' -1 means the directory query failed, so the account is left unchanged.
            Case -1

            Case 0 ' Account Enabled in AD.
                If Session("SyncADEnabledStatus") = "True" AndAlso Enabled = False Then
                    EnableUserAccount(UserID, FirstName, Surname, EmailAddress)
                End If

            Case 1 ' Account Disabled in AD
                If Session("SyncADEnabledStatus") = "True" Then
                    If Enabled = True Then
                        DisableUserAccount(UserID, FirstName, Surname, EmailAddress, Enabled)
                    End If
                End If

            Case 2 ' Account Deleted in AD
                ' SyncADDeleteStatus "0" deletes an account that is gone from the directory, "1"
                ' disables it, and any other value keeps it.
                If Session("SyncADDeleteStatus") = "0" Or Session("SyncADDeleteStatus") = "1" Then
                    If Session("SyncADDeleteStatus") = "0" Then
                        DeleteUserAccount(UserID, FirstName, Surname)
                    End If
                    If Session("SyncADDeleteStatus") = "1" Then
                        DisableUserAccount(UserID, FirstName, Surname, EmailAddress, Enabled)
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match; if several rows match, the last row's Enabled value is
    ''' returned.
    ''' </summary>
    Function CheckIfUserIDIn_SecurityGroupsMembership_AD_Combined_DataTable(ByVal UserID As String) As String

        Dim strResult As String = ""
        ' Unlike the other CheckIf functions, there is no ToLower here, so the stored and
        ' directory UserIDs must match exactly in case.
        Dim rows = From myRow In SecurityGroupsMembership_AD_Combined_DataTable Where myRow.Field(Of String)("UserID") = UserID

        For Each row In rows
            strResult = row("Enabled").ToString
        Next

        Return strResult

    End Function

    ''' <summary>
    ''' Writes the directory's department, office, UPN and optionally email to the user record when
    ''' any of the four differ from the stored values.
    ''' </summary>
    Sub CheckDepartmentOfficeFieldsforUser(ByVal UserID As String, ByVal Department As String, ByVal Office As String, ByVal EmailAddress As String, ByVal UserPrincipalName As String)

        Dim rows = From myRow In SecurityGroupsMembership_AD_Combined_DataTable Where myRow.Field(Of String)("UserID") = UserID
        Dim intResult As Integer = 0

        For Each row In rows
            ' Email is always part of the comparison, so an email-only difference still triggers
            ' the update even when email sync is off; the other three fields are then written
            ' unchanged or refreshed.
            If row("Department").ToString <> Department Or row("Office").ToString <> Office Or row("EmailAddress").ToString <> EmailAddress Or row("UserPrincipalName").ToString <> UserPrincipalName Then

                Dim strSql As String = ""

                Using myConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                    Dim myCommand As OleDbCommand

                    ' The email column is written only when the SyncEmailAddress Session value is
                    ' "True".
                    If HttpContext.Current.Session("SyncEmailAddress") = "True" Then
                        strSql = "UPDATE [UserAccounts] SET Department = ?, Office = ?, EmailAddress = ?, UserPrincipalName = ? WHERE UserID = ?"
                    Else
                        strSql = "UPDATE [UserAccounts] SET Department = ?, Office = ?, UserPrincipalName = ? WHERE UserID = ?"
                    End If

                    myCommand = New OleDbCommand(strSql, myConnection)
                    ' Values are cut to 300 characters for department and office and 100 for
                    ' email, UPN and UserID.
                    myCommand.Parameters.AddWithValue("Department", Left(row("Department").ToString, 300))
                    myCommand.Parameters.AddWithValue("Office", Left(row("Office").ToString, 300))
                    If HttpContext.Current.Session("SyncEmailAddress") = "True" Then
                        myCommand.Parameters.AddWithValue("EmailAddress", Left(row("EmailAddress").ToString, 100))
                    End If
                    myCommand.Parameters.AddWithValue("UserPrincipalName", Left(row("UserPrincipalName").ToString, 100))
                    ' The parameters are added in the same order as the ? placeholders, with email
                    ' slotted in only when the SQL includes it; OleDb binds by position.
                    myCommand.Parameters.AddWithValue("UserID", Left(UserID, 100))

                    myConnection.Open()
                    intResult = myCommand.ExecuteNonQuery()

                    myCommand.Dispose()
                End Using

            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the client access licence count. The result is 0 when a trial period is set or no
    ''' licence row exists, and the caller treats 0 as no limit.
    ''' </summary>
    Function QueryNumberOfLicenses() As Integer

        Dim Connection_Result As Integer
        Dim strSQL As String = ""
        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            myConnection.Open()
            Dim dbResult As Integer = 0
            Connection_Result = 0

            strSQL = "SELECT NoLicenses, TrialPeriod FROM [Licenses] WHERE (LicenseType = 'Client Access Licenses')"
            Dim myCommand As New OleDbCommand(strSQL, myConnection)

            Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
            If myReader.HasRows Then
                While myReader.Read()
                    ' Any non-empty TrialPeriod value makes the result 0, whatever NoLicenses
                    ' holds.
                    If myReader("TrialPeriod").ToString <> "" Then
                        Connection_Result = Convert.ToInt16(0)
                    Else
                        ' The value is converted through Int16, so a count above 32767 would
                        ' throw.
                        Connection_Result = Convert.ToInt16(myReader("NoLicenses"))
                    End If
                End While
            End If

            myReader.Dispose()
            myCommand.Dispose()

            myConnection.Dispose()

        End Using

        Return Connection_Result

    End Function

    ''' <summary>
    ''' True when the user has at least one membership row in any security group.
    ''' </summary>
    Function CheckIfUserInSecurityGroups(ByVal UserID As String) As Boolean

        Dim strSQL As String = ""
        Dim UserInSecurityGroup As Boolean = False

        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            myConnection.Open()
            strSQL = "SELECT SGMID FROM [SecurityGroupsMembership] WHERE (UserID = ?)"

            Dim myCommand As New OleDbCommand(strSQL, myConnection)
            myCommand.Parameters.AddWithValue("UserID", UserID)

            Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
            ' Only the presence of a row matters, so the SGMID values are never read.
            If myReader.HasRows Then
                UserInSecurityGroup = True
            End If

            myReader.Dispose()
            myCommand.Dispose()

        End Using

        Return UserInSecurityGroup

    End Function

    ''' <summary>
    ''' Counts enabled users only; the licence check in ProcessNewUsersInADSecurityGroup compares
    ''' against this number.
    ''' </summary>
    Function QueryNumberOfUsers() As Integer

        Dim NoUsers As Integer
        Dim strSQL As String = ""
        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            myConnection.Open()
            ' COUNT always returns one row, so NoUsers is set even when the table is empty, with a
            ' value of 0.
            strSQL = "SELECT Count(UserID) As NoUsers FROM [UserAccounts] WHERE Enabled = 1"
            Dim myCommand As New OleDbCommand(strSQL, myConnection)

            Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
            If myReader.HasRows Then
                While myReader.Read()
                    NoUsers = myReader("NoUsers")
                End While
            End If

            myReader.Dispose()
            myCommand.Dispose()

            myConnection.Dispose()

        End Using

        Return NoUsers

    End Function

    ''' <summary>
    ''' Recommends a password reset for each password list reachable through a group or a user; a
    ''' non-empty SecurityGroupID takes priority over UserID.
    ''' </summary>
    Sub SendPasswordResetReminder(ByVal SecurityGroupID As String, ByVal UserID As String, ByVal AdditionalBodyText As String)

        Dim sql As String = ""
        Dim PasswordListName As String = ""
        Dim PasswordListID As String = ""
        Dim intFolder As Integer = 0

        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            ' This command is built with an empty SQL string and is replaced in both branches
            ' before it runs.
            Dim myCommand As New OleDbCommand(sql, myConnection)

            myConnection.Open()

            If SecurityGroupID <> "" Then

                ' Joining through the membership table means the lists are found only if the group
                ' has at least one member row; DISTINCT removes the repeats that several members
                ' would produce.
                sql = "SELECT DISTINCT PasswordListsACL.PasswordListID, PasswordLists.PasswordList, PasswordLists.Folder "
                sql += "FROM [SecurityGroupsMembership] "
                sql += "INNER JOIN [PasswordListsACL] ON SecurityGroupsMembership.SecurityGroupID = PasswordListsACL.SecurityGroupID "
                sql += "INNER JOIN [PasswordLists] ON PasswordLists.PasswordListID = PasswordListsACL.PasswordListID "
                sql += "WHERE (SecurityGroupsMembership.SecurityGroupID = ?) "

                myCommand = New OleDbCommand(sql, myConnection)
                myCommand.Parameters.AddWithValue("SecurityGroupID", SecurityGroupID)

            Else

                ' The user branch keeps only lists with Folder = 0 and combines lists granted
                ' through the user's groups with lists granted to the user directly.
                sql = "SELECT PasswordListsACL.PasswordListID, PasswordLists.PasswordList, PasswordLists.Folder "
                sql += "FROM [SecurityGroupsMembership] "
                sql += "INNER JOIN [PasswordListsACL] ON SecurityGroupsMembership.SecurityGroupID = PasswordListsACL.SecurityGroupID "
                sql += "INNER JOIN [PasswordLists] ON PasswordLists.PasswordListID = PasswordListsACL.PasswordListID "
                sql += "WHERE (SecurityGroupsMembership.UserID = ?) AND (PasswordLists.Folder = 0) "
                sql += "UNION "
                sql += "SELECT PasswordListsACL.PasswordListID, PasswordLists.PasswordList, PasswordLists.Folder "
                sql += "FROM [UserAccounts] "
                sql += "INNER JOIN [PasswordListsACL] ON UserAccounts.UserID = PasswordListsACL.UserID "
                sql += "INNER JOIN [PasswordLists] ON PasswordLists.PasswordListID = PasswordListsACL.PasswordListID "
                sql += "WHERE (UserAccounts.UserID = ?) AND (PasswordLists.Folder = 0)"

                myCommand = New OleDbCommand(sql, myConnection)
                ' The UNION has two ? placeholders and OleDb binds by position, so the same UserID
                ' is added twice.
                myCommand.Parameters.AddWithValue("UserID", UserID)
                myCommand.Parameters.AddWithValue("UserID", UserID)

            End If

            Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
            If myReader.HasRows Then

                While myReader.Read()

                    ' One recommendation is made per list row, each carrying the same explanatory
                    ' text.
                    RecommendPasswordReset(myReader("PasswordListID"), "", myReader("PasswordList"), "", AdditionalBodyText)

                End While

            End If

            myReader.Dispose()
            myCommand.Dispose()

            myConnection.Dispose()

        End Using

    End Sub

    ''' <summary>
    ''' Disables the user only when the Enabled argument is True; then optionally queues a
    ''' notification email and always writes an audit entry naming the session user as the actor.
    ''' </summary>
    Sub DisableUserAccount(ByVal UserID As String, ByVal strFirstName As String, ByVal strSurname As String, ByVal EmailAddress As String, ByVal Enabled As Boolean)

        Dim strSql As String = ""
        Dim intResults As Integer = 0

        Using myConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            Dim myCommand As OleDbCommand
            ' Callers pass the current Enabled state, so an account already disabled is skipped
            ' with no update, email or audit entry.
            If Enabled = True Then

                strSql = "UPDATE [UserAccounts] SET Enabled = 0 WHERE UserID = ?"
                myCommand = New OleDbCommand(strSql, myConnection)
                myCommand.Parameters.AddWithValue("UserID", UserID)

                myConnection.Open()
                intResults = myCommand.ExecuteNonQuery()
                myCommand.Dispose()
                myConnection.Dispose()

                ' The email is sent only when the "User Account Disabled" Session setting is on
                ' and the user has an email address.
                If HttpContext.Current.Session("User Account Disabled") = True And EmailAddress.ToString <> "" Then
                    QueueEmail("User Account Disabled", UserID, EmailAddress.ToString, strFirstName, "", "", "", "", "", "", "", "")
                End If

                ' The audit text takes the acting admin's name and ID from Session, so a sync is
                ' recorded against the admin who started it.
                AddAuditing("User Account Disabled", HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") disabled the User Account '" & strFirstName & " " & strSurname & "(" & UserID & ")'.", 0, 0)

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Enables the user without checking the current state, then optionally emails and always
    ''' audits; callers compare the states before calling.
    ''' </summary>
    Sub EnableUserAccount(ByVal UserID As String, ByVal strFirstName As String, ByVal strSurname As String, ByVal EmailAddress As String)

        Dim strSql As String = ""
        Dim intResults As Integer = 0

        Using myConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            strSql = "UPDATE [UserAccounts] SET Enabled = 1 WHERE UserID = ?"
            Dim myCommand As New OleDbCommand(strSql, myConnection)
            myCommand.Parameters.AddWithValue("UserID", UserID)

            myConnection.Open()
            intResults = myCommand.ExecuteNonQuery()
            myCommand.Dispose()
            myConnection.Dispose()

            ' Controlled by the "User Account Enabled" Session setting and skipped when there is
            ' no email address.
            If HttpContext.Current.Session("User Account Enabled") = True And EmailAddress.ToString <> "" Then
                QueueEmail("User Account Enabled", UserID, EmailAddress.ToString, strFirstName, "", "", "", "", "", "", "", "")
            End If

            AddAuditing("User Account Enabled", HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") enabled the User Account '" & strFirstName & " " & strSurname & "(" & UserID & ")'.", 0, 0)

        End Using

    End Sub

    ''' <summary>
    ''' Stamps the group's last sync time with the database server's clock.
    ''' </summary>
    Sub UpdateADSyncTime(ByVal SecurityGroupID As Integer)

        Dim strSql As String = ""
        Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            ' GetDate() is evaluated on the server, so the web server's clock and time zone do not
            ' affect the stored time.
            strSql = "UPDATE [SecurityGroups] SET ADSyncTime = GetDate() WHERE (SecurityGroupID = ?)"
            Dim myCommand As New OleDbCommand(strSql, myConnection)
            myCommand.Parameters.AddWithValue("SecurityGroupID", SecurityGroupID)

            myConnection.Open()
            Dim dbResult As Integer = myCommand.ExecuteNonQuery()
            myCommand.Dispose()
            myConnection.Dispose()

        End Using

    End Sub


    ''' <summary>
    ''' Looks up a user by the account name after the backslash in UserID and returns 0 for active,
    ''' 1 for disabled, 2 for not found, or -1 on any error. For active accounts it also writes
    ''' changed department and office values to the database.
    ''' </summary>
    Function CheckADAccountStatus(ByVal UserID As String, ByVal FQDN As String, ByVal ADDomainLDAP As String, ByVal PrivilegedAccountUserName As String, ByVal PrivilegedAccountPassword As String, ByVal Department As String, ByVal Office As String, ByVal LDAP As Boolean, ByVal DomainControllerFQDN As String) As Integer

        Dim LDAPConnectionType As AuthenticationTypes = AuthenticationTypes.Secure
        Dim ADUserAccountEnabledStatus As Integer = -1
        Dim rowCount As Integer = 0
        Dim AccountStatusResult As Integer

        Try

            ' A UserID without a backslash has no index 1, so the exception is caught and -1 is
            ' returned.
            Dim UserAccountDomain() = UserID.Split("\"c)
            Dim UserAccountSAMDomain = UserAccountDomain(0)
            Dim UserAccountSAMName = UserAccountDomain(1)

            Dim SpecificDomainController = ""

            ' The search root is the configured domain controller if one is set, otherwise the
            ' domain's FQDN.
            If DomainControllerFQDN = "" Then
                SpecificDomainController = FQDN
            Else
                SpecificDomainController = DomainControllerFQDN
            End If

            ' The same rule applies here. LDAP False switches from Secure to SecureSocketsLayer and
            ' appends port 636.
            If LDAP = False Then
                LDAPConnectionType = AuthenticationTypes.SecureSocketsLayer
                SpecificDomainController = SpecificDomainController + ":636"
            End If

            ' The privileged account from the user's domain row is used to bind, not the Session
            ' credentials.
            Using SSLEntry As DirectoryEntry = New DirectoryEntry("LDAP://" & SpecificDomainController, PrivilegedAccountUserName, PrivilegedAccountPassword, LDAPConnectionType)

                Using Searcher As DirectorySearcher = New DirectorySearcher(SSLEntry)

                    ' Setting a page size turns on paged results, so the search is not stopped at
                    ' the server's size limit.
                    Searcher.PageSize = 1000
                    Searcher.SearchScope = SearchScope.Subtree
                    Searcher.PropertiesToLoad.Add("department")
                    Searcher.PropertiesToLoad.Add("physicalDeliveryOfficeName")
                    Searcher.PropertiesToLoad.Add("userAccountControl")
                    ' The account name is inserted into the filter as is, and the domain part of
                    ' UserID takes no part in the match.
                    Searcher.Filter = "(&(objectClass=user)(SAMAccountName=" & UserAccountSAMName & "))"

                    Using mySearchResultColl As SearchResultCollection = Searcher.FindAll()

                        ' If more than one object matches, the last one decides the returned code.
                        For Each result In mySearchResultColl

                            Dim UserAccountDepartment As String = ""
                            Dim UserAccountOffice As String = ""

                            ' GetDirectoryEntry is called again for each property read, so every
                            ' call returns a fresh entry for the same result.
                            If IsActive(result.GetDirectoryEntry) Then
                                ADUserAccountEnabledStatus = 0

                                If result.GetDirectoryEntry().Properties.Contains("department") Then
                                    UserAccountDepartment = result.GetDirectoryEntry().Properties("department").Value.ToString
                                End If

                                If result.GetDirectoryEntry().Properties.Contains("physicalDeliveryOfficeName") Then
                                    UserAccountOffice = result.GetDirectoryEntry().Properties("physicalDeliveryOfficeName").Value.ToString
                                End If

                                ' The database is updated only when department or office differ
                                ' from the values passed in, with the same 300-character limit as
                                ' elsewhere.
                                If UserAccountDepartment <> Department Or UserAccountOffice <> Office Then
                                    Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                                        Dim intUpdateSucceeded As Integer = 0
                                        Dim strSql As String = "UPDATE [UserAccounts] SET Department = ?, Office = ? WHERE UserID = ?"
                                        Dim myCommand As New OleDbCommand(strSql, myConnection)
                                        myCommand.Parameters.AddWithValue("Department", Left(UserAccountDepartment, 300))
                                        myCommand.Parameters.AddWithValue("Office", Left(UserAccountOffice, 300))
                                        myCommand.Parameters.AddWithValue("UserID", Left(UserID, 100))
                                        myConnection.Open()
                                        intUpdateSucceeded = myCommand.ExecuteNonQuery()
                                        myCommand.Dispose()
                                        myConnection.Dispose()

                                    End Using

                                End If

                            Else
                                ' A matched account that is not active gets code 1, and its
                                ' department and office are not refreshed.
                                ADUserAccountEnabledStatus = 1
                            End If

                            rowCount += 1

                        Next
                        ' No match at all gives code 2, which CheckUserAccountStatusInAD treats as
                        ' a deleted account.
                        If rowCount = 0 Then ADUserAccountEnabledStatus = 2

                    End Using

                End Using

            End Using

            AccountStatusResult = ADUserAccountEnabledStatus

        Catch ex As Exception
            ' Bind, search and update errors all give -1, which leaves the account unchanged.
            AccountStatusResult = -1
        End Try

        Return AccountStatusResult

    End Function

    ''' <summary>
    ''' Treats an entry with no NativeGuid as inactive; otherwise reads the userAccountControl
    ''' flags.
    ''' </summary>
    Private Function IsActive(ByVal de As DirectoryEntry) As Boolean

        ' An entry without a GUID is reported as inactive, so the caller returns code 1 for it.
        If de.NativeGuid Is Nothing Then
            Return False
        End If

        ' disabled users will have bit 2 set ...
        Dim flags As Integer = CType(de.Properties("userAccountControl").Value, Integer)

        ' The common flag value 512 gives 512 And 2 = 0, so the account is active; 514 gives 2, so
        ' it is not.
        Return Not Convert.ToBoolean(flags And &H2)

    End Function


    ''' <summary>
    ''' Maps a domain FQDN to its stored NetBIOS name, returning "" when no row matches and
    ''' redirecting to the directory error page on a database error.
    ''' </summary>
    Function GetUsersNetBIOSDomain(ByVal FQDN As String) As String

        Dim strResult As String = ""
        Dim strSQL As String = ""

        Try
            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                myConnection.Open()
                strSQL = "SELECT * FROM [ADDomains] WHERE (FQDN = ?)"
                Dim myCommand As New OleDbCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("FQDN", FQDN)
                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                ' If several domains share the FQDN, the last row read wins.
                If myReader.HasRows Then
                    While myReader.Read()
                        strResult = myReader("ADDomainNetBIOS").ToString
                    End While
                End If

                myReader.Dispose()
                myCommand.Dispose()
                myConnection.Dispose()
            End Using

        Catch ex As Exception
            ' The FQDN is URL-encoded before being placed in the error page's query string.
            AddDebugInfoDataNoRedirect("General Error", "Error querying Active Directory - Error: " & ex.Message.ToString, "Error")
            ' Redirect to error page and display error
            HttpContext.Current.Response.Redirect("/error/aderror.aspx?FQDN=" & HttpContext.Current.Server.UrlEncode(FQDN))
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' Packs each row's keys into the menu item values that RadMenu1_ItemClick later splits, and
    ''' shows only the menu items that apply to the row type and node state.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound

        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then

            Dim menu As RadMenu = CType(e.Item.FindControl("RadMenu1"), RadMenu)

            ' Every value comes from the grid's DataKeyValues, so each of these names must be
            ' listed in the grid's data key names.
            Dim SecurityGroupID = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SecurityGroupID").ToString
            Dim SecurityGroupName = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SecurityGroupName").ToString
            Dim ADSecurityGroup = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ADSecurityGroup").ToString
            Dim ADDomainNetBIOS = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ADDomainNetBIOS").ToString
            Dim ObjectSID = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ObjectSID").ToString
            Dim ADDomains_FQDN = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("FQDN").ToString
            Dim ADDomains_PAReadID = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PAReadID").ToString
            Dim ADDomains_ADDomainLDAP = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ADDomainLDAP").ToString
            Dim SiteID = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SiteID").ToString
            Dim LDAP = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("LDAP").ToString
            Dim DomainControllerFQDN = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("DomainControllerFQDN").ToString

            ' CBool parses the "True"/"False" text; local groups lose Manual Synchronization and
            ' directory groups lose Manage Members.
            If Not CBool(ADSecurityGroup) Then
                menu.FindItemByText("Manual Synchronization").Visible = False
            Else
                menu.FindItemByText("Manage Members").Visible = False
            End If

            ' Field order here defines the indices that RadMenu1_ItemClick reads, so both must
            ' change together.
            Dim SecurityGroupParameters As String = SecurityGroupID & "¿" & SecurityGroupName & "¿" & ADSecurityGroup & "¿" & ADDomainNetBIOS & "¿" & ObjectSID & "¿" & ADDomains_FQDN & "¿" & ADDomains_PAReadID & "¿" & ADDomains_ADDomainLDAP & "¿" & SiteID & "¿" & LDAP & "¿" & DomainControllerFQDN
            menu.FindItemByText("Manage Members").Value = SecurityGroupParameters
            menu.FindItemByText("Manual Synchronization").Value = SecurityGroupParameters
            menu.FindItemByText("Delete").Value = SecurityGroupParameters

            If TypeOf e.Item Is GridDataItem Then
                Dim item As GridDataItem = CType(e.Item, GridDataItem)
                ' Rows whose sync time equals this date value are shown as "---" instead of the
                ' date.
                If item.GetDataKeyValue("ADSyncTime") = "1900-01-01 00:00:00" Then item("ADSyncTime").Text = "---"
            End If

            ' Sync and delete are disabled per row on a passive node, matching the toolbar buttons
            ' disabled in Page_Load.
            If Session("PassiveNode") = True Then
                menu.FindItemByText("Manual Synchronization").Enabled = False
                menu.FindItemByText("Delete").Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles the edit command; the argument is split on ¿, with field 0 read as the directory
    ''' flag and field 1 as the group ID.
    ''' </summary>
    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand

        If e.CommandName = "EditSecurityGroup" Then

            Dim value As String = e.CommandArgument.ToString()
            ' The argument is expected to hold at least two fields; fewer would make array(1)
            ' throw.
            Dim array = value.Split("¿"c)
            Dim PageToRedirectTo As String = ""

            Session("SecurityGroupID") = array(1)

            ' The string "False" converts to a Boolean here; local groups go to the local editor
            ' and every other value to the directory editor.
            If array(0) = False Then
                PageToRedirectTo = "editlocalsg.aspx"
            Else
                PageToRedirectTo = "editadsg.aspx"
            End If

            Response.Redirect(PageToRedirectTo)

        End If

    End Sub

    ''' <summary>
    ''' Applies the chosen page size or keeps the current one, saves the grid layout, returns to the
    ''' first page and shows a confirmation popup.
    ''' </summary>
    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim PageSize = GridActionsComboBox.SelectedValue
        ' "0" turns paging off and is saved as the page size value.
        If PageSize = "0" Then
            RadGrid1.AllowPaging = False
        ElseIf PageSize = "Save" Then
            ' "Save" keeps the current layout and saves the grid's existing page size.
            PageSize = RadGrid1.PageSize
        Else
            RadGrid1.AllowPaging = True
            ' Any other value is treated as a page size and converted to an integer on assignment.
            RadGrid1.PageSize = PageSize
        End If

        ' Saved under the same name and screen resolution key that Page_Load reads with
        ' LoadGridSettings.
        SaveGridSettings("SecurityGroups", Session("ScreenResolution"), RadGrid1, PageSize)

        ' The grid returns to page 0 so a smaller page size cannot leave it on a page that no
        ' longer exists.
        RadGrid1.CurrentPageIndex = 0

        RadGrid1.Rebind()

        ' The selection is reset to the prompt text so that choosing the same action again still
        ' fires the change event.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        ' Call javascript function to display message box on screen
        Dim scriptString As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", scriptString, True)

    End Sub

    ''' <summary>
    ''' Supplies the group list and formats the sync time column with the user's culture, or the
    ''' session default culture when the user has none.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        ' One empty-string filter is passed to QuerySecurityGroups.
        RadGrid1.DataSource = QuerySecurityGroups(New String() {""})

        ' Display date/time using the specific culture settings
        Dim dateColumn As GridBoundColumn = CType(RadGrid1.Columns.FindByUniqueName("ADSyncTime"), GridBoundColumn)

        ' For "en-US" the short patterns give a format of "{0:M/d/yyyy h:mm tt}".
        If Session("UserCultureInfo").ToString <> "" Then
            Dim dtfi As DateTimeFormatInfo = New CultureInfo(Session("UserCultureInfo").ToString, False).DateTimeFormat
            dateColumn.DataFormatString = "{0:" + dtfi.ShortDatePattern + " " + dtfi.ShortTimePattern + "}"
        Else
            Dim dtfi As DateTimeFormatInfo = New CultureInfo(Session("CultureInfo").ToString, False).DateTimeFormat
            dateColumn.DataFormatString = "{0:" + dtfi.ShortDatePattern + " " + dtfi.ShortTimePattern + "}"
        End If

    End Sub

    ''' <summary>
    ''' Trims the grid's filter menu down to eleven allowed operators; every other item is removed.
    ''' </summary>
    Private Sub RadGrid1_Init(sender As Object, e As EventArgs) Handles RadGrid1.Init

        ' This is some trickery to only display a subset of the filtering menu
        Dim menu As GridFilterMenu = RadGrid1.FilterMenu
        Dim i As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts the following
        ' items down into the current index.
        While i < menu.Items.Count
            If menu.Items(i).Text = "NoFilter" Or menu.Items(i).Text = "Contains" Or menu.Items(i).Text = "DoesNotContain" Or menu.Items(i).Text = "StartsWith" Or menu.Items(i).Text = "EndsWith" Or menu.Items(i).Text = "EqualTo" Or menu.Items(i).Text = "NotEqualTo" Or menu.Items(i).Text = "GreaterThan" Or menu.Items(i).Text = "LessThan" Or menu.Items(i).Text = "GreaterThanOrEqualTo" Or menu.Items(i).Text = "LessThanOrEqualTo" Then
                i = i + 1
                Continue While
            End If
            ' Each item not in the allowed list is removed at the current index.
            menu.Items.RemoveAt(i)
        End While

    End Sub

    ''' <summary>
    ''' Removes the expand control from rows whose detail label is empty, and sets the ID column's
    ''' visibility from the Session toggle.
    ''' </summary>
    Protected Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender

        ' This clears off the detail grid if there are no user accounts to display
        Dim tbView As GridTableView = RadGrid1.MasterTableView
        Dim DetailTables As GridItem() = tbView.GetItems(GridItemType.NestedView)
        Dim DetailItems As GridNestedViewItem
        Dim lblNoRecords As Label
        Dim tc As TableCell
        ' For each nested detail view, the label's text decides whether the parent row keeps its
        ' expand cell controls.
        For Each DetailItems In DetailTables
            lblNoRecords = DirectCast(DetailItems.FindControl("Label1"), Label)
            ' An empty label means there is nothing to show, so the parent row's ExpandColumn cell
            ' is emptied.
            If lblNoRecords.Text = "" Then
                Dim item As GridDataItem = DetailItems.ParentItem
                tc = item("ExpandColumn")
                tc.Controls.Clear()
            End If
        Next

        ' ToggleIDsButton_Click flips this Session value and rebinds, and the visibility is then
        ' applied here.
        If Session("ShowPasswordListIDs") = True Then
            RadGrid1.MasterTableView.GetColumn("SecurityGroupID").Visible = True
        Else
            RadGrid1.MasterTableView.GetColumn("SecurityGroupID").Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Navigates to the directory membership test page.
    ''' </summary>
    Protected Sub DebugGroupMembershipButton_Click(sender As Object, e As EventArgs) Handles DebugGroupMembershipButton.Click

        Response.Redirect("testad.aspx")

    End Sub

    ''' <summary>
    ''' Navigates to the permission cloning page; on a passive node the button is disabled in
    ''' Page_Load.
    ''' </summary>
    Protected Sub ClonePermissionsButton_Click(sender As Object, e As EventArgs) Handles ClonePermissionsButton.Click

        Response.Redirect("clonepermissions.aspx")

    End Sub

    ''' <summary>
    ''' Flips the ShowPasswordListIDs Session value and rebinds; RadGrid1_PreRender then shows or
    ''' hides the ID column.
    ''' </summary>
    Protected Sub ToggleIDsButton_Click(sender As Object, e As EventArgs) Handles ToggleIDsButton.Click
        If Session("ShowPasswordListIDs") = True Then
            Session("ShowPasswordListIDs") = False
            RadGrid1.Rebind()
        Else
            Session("ShowPasswordListIDs") = True
            RadGrid1.Rebind()
        End If
    End Sub


    ''' <summary>
    ''' Navigates to the directory sync debug data page.
    ''' </summary>
    Protected Sub DebugSyncDataButton_Click(sender As Object, e As EventArgs) Handles DebugSyncDataButton.Click

        Response.Redirect("debugadsyncdata.aspx")

    End Sub

End Class
