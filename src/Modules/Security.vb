Imports System.Configuration
Imports System.Web

Namespace Passwordstate.Security

    ''' <summary>
    ''' QuerySessionStatus fills the Session from which the other modules read UserID and names.
    ''' QueryIfSecurityAdminRole checks roles for that UserID.
    ''' </summary>
    Public Module SessionSecurity

        ''' <summary>
        ''' On a session's first page, loads the signed-in Windows account (enabled, known to the database) and the
        ''' site settings into the Session. Anyone else goes to the error page and the response ends.
        ''' </summary>
        Public Sub QuerySessionStatus(ByVal PagePath As String)

            Dim Context As HttpContext = HttpContext.Current
            ' A non-empty UserID means the session is already loaded. The user and settings are
            ' therefore read once per session, and later changes to SystemSettings don't reach it.
            If Context.Session("UserID") & "" <> "" Then Exit Sub

            Dim boolFound As Boolean = False

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()

                Dim myCommand As New OleDbCommand("SELECT UserID, FirstName, Surname, CultureInfo FROM [UserAccounts] WHERE (UserID = ?) AND (Enabled = 1)", myConnection)
                ' Identity.Name is the authenticated account name. The row must match it as stored
                ' in UserID and be enabled, so a disabled or unknown account yields no row.
                myCommand.Parameters.AddWithValue("UserID", Context.User.Identity.Name)

                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    boolFound = True
                    Context.Session("UserID") = myReader("UserID").ToString
                    Context.Session("FirstName") = myReader("FirstName").ToString
                    Context.Session("Surname") = myReader("Surname").ToString
                    Context.Session("UserCultureInfo") = myReader("CultureInfo").ToString
                End While
                myReader.Dispose()
                myCommand.Dispose()

                ' Settings load only for a found user; an unknown user's Session is left
                ' untouched.
                If boolFound Then

                    ' The page compares some switches with True and others with "True", "0", "1" or "2".
                    myCommand = New OleDbCommand("SELECT * FROM [SystemSettings]", myConnection)
                    myReader = myCommand.ExecuteReader()
                    ' Each SystemSettings row overwrites the previous one, so with several rows
                    ' the last one wins.
                    While myReader.Read()
                        Context.Session("CultureInfo") = myReader("CultureInfo").ToString
                        Context.Session("InactivityTimeout") = myReader("InactivityTimeout")
                        Context.Session("FormsBasedAuthentication") = myReader("FormsBasedAuthentication")
                        Context.Session("PassiveNode") = myReader("PassiveNode")
                        Context.Session("AddPrivatePasswordList") = myReader("AddPrivatePasswordList")
                        Context.Session("AddSharedPasswordList") = myReader("AddSharedPasswordList")
                        Context.Session("ADSyncAutoAddUsers") = myReader("ADSyncAutoAddUsers").ToString
                        Context.Session("SyncADEnabledStatus") = myReader("SyncADEnabledStatus").ToString
                        Context.Session("SyncEmailAddress") = myReader("SyncEmailAddress").ToString
                        Context.Session("ADNoSecurityGroups") = myReader("ADNoSecurityGroups").ToString
                        Context.Session("SyncADDeleteStatus") = myReader("SyncADDeleteStatus").ToString
                    End While
                    myReader.Dispose()
                    myCommand.Dispose()

                    myCommand = New OleDbCommand("SELECT EmailType, Enabled FROM [EmailTypes] WHERE EmailType IN ('User Account Disabled', 'User Account Enabled')", myConnection)
                    myReader = myCommand.ExecuteReader()
                    While myReader.Read()
                        ' The e-mail type's name becomes the Session key, so Session("User Account
                        ' Enabled") holds that type's Enabled value. A type with no row leaves its
                        ' key as Nothing.
                        Context.Session(myReader("EmailType").ToString) = myReader("Enabled")
                    End While
                    myReader.Dispose()
                    myCommand.Dispose()

                    ' The larger program's sign-in takes this from the browser.
                    Context.Session("ScreenResolution") = ""

                End If

            End Using

            ' This runs after the Using block, so the connection is already closed, and True ends
            ' the response. UserID stays empty, so the account is checked again on the next
            ' request.
            If Not boolFound Then Context.Response.Redirect("/error/unknownaccount.aspx", True)

        End Sub

        ''' <summary>
        ''' True when the signed-in user holds the role, directly or through a security group.
        ''' </summary>
        Public Function QueryIfSecurityAdminRole(ByVal Role As String) As Boolean

            Dim boolResult As Boolean = False

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()

                ' The role counts when held directly through UserID or through any group the user
                ' belongs to. The two UserID placeholders are filled by the two identical
                ' parameters below.
                Dim sql As String = "SELECT SecurityAdminID FROM [SecurityAdministrators] WHERE (Role = ?) AND (UserID = ? OR SecurityGroupID IN "
                sql += "(SELECT SecurityGroupID FROM [SecurityGroupsMembership] WHERE UserID = ?))"
                Dim myCommand As New OleDbCommand(sql, myConnection)
                myCommand.Parameters.AddWithValue("Role", Role)
                myCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID"))
                myCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID"))

                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                ' HasRows answers without reading any row: one match gives True, and none gives
                ' False.
                boolResult = myReader.HasRows
                myReader.Dispose()
                myCommand.Dispose()

            End Using

            Return boolResult

        End Function

    End Module

End Namespace
