Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' These are shared helpers for the other modules. ExecuteSQL is the path for every write, and
    ''' the audit and debug entries take their UserID from the Session.
    ''' </summary>
    Public Module General

        ''' <summary>
        ''' Runs one SQL statement, each ? taking the next value; returns the rows changed.
        ''' </summary>
        Friend Function ExecuteSQL(ByVal sql As String, ByVal ParamArray Values() As Object) As Integer

            ' Each call gets a new connection, so separate calls from one operation never share a
            ' transaction.
            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                Dim myCommand As New OleDbCommand(sql, myConnection)
                For Each Value In Values
                    ' Names are blank because OleDb binds by position. ExecuteSQL("... VALUES (?,
                    ' ?)", 7, "x") binds 7 to the first ? and "x" to the second, so Values must
                    ' match the placeholders in order and count.
                    myCommand.Parameters.AddWithValue("", Value)
                Next

                myConnection.Open()
                ' Assigning to the function's name sets its result, the number of rows changed,
                ' which SaveGridSettings tests for 0.
                ExecuteSQL = myCommand.ExecuteNonQuery()
                myCommand.Dispose()

            End Using

        End Function

        Public Sub AddAuditing(ByVal ActivityType As String, ByVal Description As String, ByVal PasswordListID As Integer, ByVal PasswordID As Integer)

            ' Session UserID & "" stores "" when no user is in the Session. AuditTime comes from
            ' GETDATE(), the database server's clock.
            ExecuteSQL("INSERT INTO [Auditing] (ActivityType, Description, PasswordListID, PasswordID, UserID, AuditTime) VALUES (?, ?, ?, ?, ?, GETDATE())",
                       ActivityType, Description, PasswordListID, PasswordID, HttpContext.Current.Session("UserID") & "")

        End Sub

        ''' <summary>
        ''' Queues an e-mail for the larger program's mail service, when its type is switched on.
        ''' </summary>
        Public Sub QueueEmail(ByVal EmailType As String, ByVal UserID As String, ByVal EmailAddress As String, ByVal FirstName As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String, ByVal Value7 As String, ByVal Value8 As String)

            Dim sql As String = "INSERT INTO [EmailQueue] (EmailType, UserID, EmailAddress, FirstName, Value1, Value2, Value3, Value4, Value5, Value6, Value7, Value8, QueuedTime) "
            ' INSERT ... SELECT copies one row per matching EmailTypes row, so an unknown or
            ' disabled type queues nothing and raises no error.
            sql += "SELECT EmailType, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, GETDATE() FROM [EmailTypes] WHERE (EmailType = ?) AND (Enabled = 1)"
            ' EmailType binds last because its ? sits in the WHERE clause, after the eleven
            ' placeholders in the select list.
            ExecuteSQL(sql, UserID, EmailAddress, FirstName, Value1, Value2, Value3, Value4, Value5, Value6, Value7, Value8, EmailType)

        End Sub

        ''' <summary>
        ''' Queues a password reset reminder for the list to each enabled administrator of it with an e-mail address
        ''' (an A permission of the user or of a group the user is a member of).
        ''' </summary>
        Public Sub RecommendPasswordReset(ByVal PasswordListID As String, ByVal PasswordID As String, ByVal PasswordList As String, ByVal PasswordTitle As String, ByVal AdditionalBodyText As String)

            ' EmailAddress <> '' also leaves out NULL addresses, since a comparison with NULL is
            ' never true.
            Dim sql As String = "SELECT UserID, FirstName, EmailAddress FROM [UserAccounts] WHERE (Enabled = 1) AND (EmailAddress <> '') AND "
            ' Direct 'A' grants and 'A' grants through a group are joined by OR inside IN tests on
            ' UserAccounts. A user who holds both therefore appears once and gets one reminder.
            sql += "(UserID IN (SELECT UserID FROM [PasswordListsACL] WHERE PasswordListID = ? AND Permission = 'A') OR UserID IN "
            sql += "(SELECT SecurityGroupsMembership.UserID FROM [SecurityGroupsMembership] INNER JOIN [PasswordListsACL] ON PasswordListsACL.SecurityGroupID = SecurityGroupsMembership.SecurityGroupID "
            sql += "WHERE PasswordListsACL.PasswordListID = ? AND PasswordListsACL.Permission = 'A'))"

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()
                Dim myCommand As New OleDbCommand(sql, myConnection)
                myCommand.Parameters.AddWithValue("PasswordListID", PasswordListID)
                ' The value is added twice because the list ID fills two placeholders.
                myCommand.Parameters.AddWithValue("PasswordListID", PasswordListID)

                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    ' Value1 to Value5 carry the list ID, list name, password ID, title and extra
                    ' text, and the last three stay blank. QueueEmail writes through ExecuteSQL on
                    ' its own connection, so this reader stays open meanwhile.
                    QueueEmail("Password Reset Recommended", myReader("UserID").ToString, myReader("EmailAddress").ToString, myReader("FirstName").ToString, PasswordListID, PasswordList, PasswordID, PasswordTitle, AdditionalBodyText, "", "", "")
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

        End Sub

        ''' <summary>
        ''' The text without its HTML tags; with KeepLineBreaks, line break tags become new lines.
        ''' </summary>
        Public Function StripHTML(ByVal Text As String, ByVal KeepLineBreaks As Boolean) As String

            ' Line breaks are replaced before the general pattern would remove them. <br>, <BR/>
            ' and <br /> all match, so "a<BR/>b<b>c</b>" ends as "a", a new line, then "bc".
            If KeepLineBreaks Then Text = Regex.Replace(Text, "<br\s*/?>", vbCrLf, RegexOptions.IgnoreCase)
            ' Everything from a < to the next > is removed; entities such as &amp; stay encoded.
            Return Regex.Replace(Text, "<[^>]*>", "")

        End Function

        ''' <summary>
        ''' Records the entry and redirects to the error page, which shows Session("ErrorCode"). The response is not
        ''' ended, so the caller's code runs on.
        ''' </summary>
        Public Sub AddDebugInfoData(ByVal DebugType As String, ByVal DebugText As String, ByVal DebugLevel As String)

            AddDebugInfoDataNoRedirect(DebugType, DebugText, DebugLevel)
            HttpContext.Current.Response.Redirect("/error/generalerror.aspx", False)

        End Sub

        ''' <summary>
        ''' This writes the same entry with no redirect, for callers that keep control of the
        ''' response.
        ''' </summary>
        Public Sub AddDebugInfoDataNoRedirect(ByVal DebugType As String, ByVal DebugText As String, ByVal DebugLevel As String)

            ExecuteSQL("INSERT INTO [DebugInfo] (DebugType, DebugText, DebugLevel, UserID, DebugTime) VALUES (?, ?, ?, ?, GETDATE())",
                       DebugType, DebugText, DebugLevel, HttpContext.Current.Session("UserID") & "")

        End Sub

        ''' <summary>
        ''' Applies the signed-in user's saved page size for the grid and screen resolution (0 = no paging).
        ''' </summary>
        Public Sub LoadGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As Telerik.Web.UI.RadGrid)

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()
                Dim myCommand As New OleDbCommand("SELECT PageSize FROM [GridSettings] WHERE (UserID = ?) AND (GridName = ?) AND (ScreenResolution = ?)", myConnection)
                myCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID") & "")
                myCommand.Parameters.AddWithValue("GridName", GridName)
                myCommand.Parameters.AddWithValue("ScreenResolution", ScreenResolution & "")

                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                ' If no saved row matches, the grid's paging stays as it was. If several rows
                ' match, the last one read wins.
                While myReader.Read()
                    If myReader("PageSize") = 0 Then
                        Grid.AllowPaging = False
                    Else
                        Grid.AllowPaging = True
                        Grid.PageSize = myReader("PageSize")
                    End If
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

        End Sub

        Public Sub SaveGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As Telerik.Web.UI.RadGrid, ByVal PageSize As Integer)

            ' Turned-off paging is stored as 0, which LoadGridSettings reads back as no paging.
            If Not Grid.AllowPaging Then PageSize = 0

            Dim UserID As String = HttpContext.Current.Session("UserID") & ""
            ' The update runs first and the insert only when no row changed, which keeps one row
            ' per user, grid and resolution. The two statements use separate connections, so they
            ' are not atomic.
            If ExecuteSQL("UPDATE [GridSettings] SET PageSize = ? WHERE (UserID = ?) AND (GridName = ?) AND (ScreenResolution = ?)", PageSize, UserID, GridName, ScreenResolution & "") = 0 Then
                ExecuteSQL("INSERT INTO [GridSettings] (UserID, GridName, ScreenResolution, PageSize) VALUES (?, ?, ?, ?)", UserID, GridName, ScreenResolution & "", PageSize)
            End If

        End Sub

        ''' <summary>
        ''' The style element for the page head: the site's theme colour for the BaseColor class.
        ''' </summary>
        Public Function ReturnCSSStyling() As String

            ' The colour stays "" when SystemSettings has no row; with several rows, the last one
            ' read wins.
            Dim ThemeColour As String = ""

            Using myConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                myConnection.Open()
                Dim myCommand As New OleDbCommand("SELECT ThemeColour FROM [SystemSettings]", myConnection)
                Dim myReader As OleDbDataReader = myCommand.ExecuteReader()
                While myReader.Read()
                    ThemeColour = myReader("ThemeColour").ToString
                End While

                myReader.Dispose()
                myCommand.Dispose()

            End Using

            ' HtmlEncode turns <, >, & and quotes in the stored colour into entities. A value such
            ' as #1a2b3c passes unchanged, while one holding a < cannot end the style element
            ' early.
            Return "<style type=""text/css"">.BaseColor { background-color: " & HttpUtility.HtmlEncode(ThemeColour) & "; color: #ffffff; }</style>"

        End Function

    End Module

End Namespace
