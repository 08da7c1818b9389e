Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Starts the site the README's way (./start) on free ports, with a fresh database and a fresh directory, once for
''' all tests, and stops it afterwards. Reset puts the starting data back and empties the directory between tests.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Repo is the nearest folder, walking up from the test binaries, that holds the start script.
    ''' </summary>
    Public ReadOnly Repo As String
    Public ReadOnly Folder As String
    Public ReadOnly Url As String
    Public ReadOnly LdapPort As Integer
    Private ReadOnly Host As Process

    Public Sub New()
        Repo = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Repo, "start"))
            ' TrimEnd drops a trailing slash so that GetDirectoryName returns the parent rather
            ' than the same folder.
            Repo = Path.GetDirectoryName(Repo.TrimEnd("/"c))
        Loop
        ' Each run copies the site into its own uniquely named temp folder, which Dispose removes.
        Folder = Path.Combine(Path.GetTempPath(), "sgtests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Run("cp", "-r " & Path.Combine(Repo, "site") & " " & Folder)
        ' The copied database file is deleted, so the site in the temp folder starts without the
        ' repository's database.
        File.Delete(Path.Combine(Folder, "site/App_Data/database.db"))
        ' In this test process, connection strings that use |DataDirectory|, such as those in a
        ' page made by NewPage, resolve to the copied App_Data.
        AppDomain.CurrentDomain.SetData("DataDirectory", Path.Combine(Folder, "site/App_Data"))

        Dim port = FreePort()
        LdapPort = FreePort()
        ' start receives three separate ports through environment variables (web, FastCGI and
        ' LDAP) along with the copied site folder and a run folder.
        Dim info As New ProcessStartInfo("bash", Path.Combine(Repo, "start")) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("PORT") = port.ToString()
        info.EnvironmentVariables("FCGI_PORT") = FreePort().ToString()
        info.EnvironmentVariables("LDAP_PORT") = LdapPort.ToString()
        info.EnvironmentVariables("SITE") = Path.Combine(Folder, "site")
        info.EnvironmentVariables("RUN") = Path.Combine(Folder, "run")
        Host = Process.Start(info)
        Dim line As String
        ' The script's output is read until a line starting with "Serving "; the rest of that line
        ' after its 8 characters is the site's URL. If output ends first, the script has exited,
        ' and the constructor throws.
        Do
            line = Host.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New Exception("The site did not start; see " & Folder & "/run")
        Loop Until line.StartsWith("Serving ")
        Url = line.Substring(8)
    End Sub

    Private Shared Function FreePort() As Integer
        ' Binding to port 0 lets the OS pick a free port. The listener is stopped right away so
        ' the site can bind that port.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Runs a program to completion with input written to its stdin. Stdin is closed in every case,
    ''' so programs such as ldapadd see end of input. Returns stdout and throws on a non-zero exit
    ''' code.
    ''' </summary>
    Public Shared Function Run(program As String, arguments As String, Optional input As String = Nothing) As String
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            If input IsNot Nothing Then p.StandardInput.Write(input)
            p.StandardInput.Close()
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            Run = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(program & " " & arguments & " exited with " & p.ExitCode)
        End Using
    End Function

    ''' <summary>Runs SQL on the site's database; each ? takes the next value.</summary>
    Public Function Sql(statement As String, ParamArray values() As Object) As List(Of Object)
        Dim result As New List(Of Object)
        ' Each call opens its own connection. WAL journal mode lets readers here and in the
        ' running site work while the other side writes.
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(Folder, "site/App_Data/database.db") & ";Journal Mode=WAL")
            connection.Open()
            Using command As New SqliteCommand(statement, connection)
                For Each value In values
                    command.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' Only the first column of each row is kept, giving callers a flat list
                        ' such as the new ID from last_insert_rowid() at index 0.
                        result.Add(reader(0))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Adds directory entries (LDIF) to the directory stand-in.</summary>
    Public Sub Ldif(text As String)
        Run("ldapadd", LdapArguments(), text)
    End Sub

    ''' <summary>The LDIF of a directory user under dc=corp,dc=local (512 enabled, 514 disabled).</summary>
    Public Shared Function UserEntry(sam As String, first As String, surname As String, Optional control As Integer = 512, Optional more As String = "") As String
        ' Every attribute line ends with a line feed and a blank line ends the entry, so several
        ' entries can be joined into one ldapadd input. more adds one extra attribute line.
        Return "dn: cn=" & sam & ",dc=corp,dc=local" & vbLf & "objectClass: user" & vbLf & "cn: " & sam & vbLf & "sn: " & surname & vbLf &
            "givenName: " & first & vbLf & "sAMAccountName: " & sam & vbLf & "userAccountControl: " & control & vbLf &
            "userPrincipalName: " & sam & "@corp.local" & vbLf & If(more = "", "", more & vbLf) & vbLf
    End Function

    ''' <summary>The LDIF of a directory group with the given member names (users or groups).</summary>
    Public Shared Function GroupEntry(name As String, sid As String, ParamArray members() As String) As String
        ' Members are given by cn and become DNs under dc=corp,dc=local, so they must match the cn
        ' of entries that are added as well.
        Return "dn: cn=" & name & ",dc=corp,dc=local" & vbLf & "objectClass: group" & vbLf & "cn: " & name & vbLf & "objectSid: " & sid & vbLf &
            String.Concat(Array.ConvertAll(members, Function(m) "member: cn=" & m & ",dc=corp,dc=local" & vbLf)) & vbLf
    End Function

    Private Function LdapArguments() As String
        ' Simple bind (-x) as the directory administrator, shared by ldapadd, ldapsearch and
        ' ldapdelete.
        Return "-x -H ldap://127.0.0.1:" & LdapPort & " -D cn=admin,dc=corp,dc=local -w admin"
    End Function

    Public Sub Reset()
        ' Every non-internal table is emptied and data.sql is reloaded, so each test starts from
        ' the same rows whatever the previous test left.
        Dim tables = Sql("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'")
        Sql(String.Join(";", tables.ConvertAll(Function(t) "DELETE FROM [" & t.ToString() & "]")))
        Sql(File.ReadAllText(Path.Combine(Folder, "site/App_Data/data.sql")))
        ' Lists only the direct children of dc=corp,dc=local as LDIF dn lines, one entry per
        ' blank-line-separated block. Folded continuation lines (LF plus a space) are joined,
        ' Substring(4) drops "dn: ", and -r deletes each subtree.
        Dim entries = Run("ldapsearch", LdapArguments() & " -b dc=corp,dc=local -s one -LLL dn")
        For Each dn In entries.Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Run("ldapdelete", LdapArguments() & " -r """ & dn.Replace(vbLf & " ", "").Trim().Substring(4) & """")
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends SIGTERM to the bash process running start and waits up to 30 seconds before
        ' removing the temp folder.
        Run("kill", "-TERM " & Host.Id)
        Host.WaitForExit(30000)
        Run("rm", "-rf " & Folder)
    End Sub

End Class

''' <summary>
''' xUnit creates one Site for the whole "site" collection and disposes it after the last test.
''' Tests in one collection do not run in parallel, so they share the site and database in turn.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
