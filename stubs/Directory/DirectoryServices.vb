' Stands in for System.DirectoryServices (DirectoryEntry, DirectorySearcher) over Mono's Novell LDAP client.
' Values come back as strings; NativeGuid comes from the entry's entryUUID.
' Connections are kept open and shared, never disconnected nor dropped while their reader thread runs: Mono's
' Novell client aborts that thread on Disconnect and in its finalizers, and a thread abort can kill the host.
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports Novell.Directory.Ldap

Namespace System.DirectoryServices

    Public Enum AuthenticationTypes
        Secure = 1
        SecureSocketsLayer = 2
    End Enum

    Public Enum SearchScope
        Subtree = 2
    End Enum

    ' A server given as "host" or "host:port" and the account that binds to it before each search.
    Friend Class LdapServer
        ' One connection per host, port and SSL, shared by every caller: replaced only once it is no longer connected
        ' (the server closed it, or it never connected), when its reader thread has ended by itself.
        Private Shared ReadOnly Connections As New Dictionary(Of String, LdapConnection)
        Private ReadOnly Host As String, Port As Integer, Ssl As Boolean, User As String, Password As String

        Sub New(server As String, ssl As Boolean, user As String, password As String)
            Dim parts = server.Split(":"c)
            Host = parts(0)
            Port = If(parts.Length > 1, CInt(parts(1)), If(ssl, 636, 389))
            Me.Ssl = ssl
            Me.User = user
            Me.Password = password
        End Sub

        ' The shared connection, bound with this account; the caller holds the lock on Connections.
        Private Function Connection() As LdapConnection
            Dim key = Host & ":" & Port & ":" & Ssl
            Dim conn As LdapConnection = Nothing
            If Not Connections.TryGetValue(key, conn) OrElse Not conn.Connected Then
                conn = New LdapConnection()
                conn.SecureSocketLayer = Ssl
                Connections(key) = conn
                conn.Connect(Host, Port)
            End If
            conn.Bind(LdapConnection.Ldap_V3, User, Password)
            Return conn
        End Function

        ' Entries matching filter under base ("" is the server's default base); attrs Nothing reads all.
        Function Search(base As String, scope As Integer, filter As String, attrs As String()) As List(Of LdapEntry)
            Dim found As New List(Of LdapEntry)
            SyncLock Connections
                Dim conn = Connection()
                Try
                    Dim results = conn.Search(base, scope, filter, attrs, False)
                    While results.hasMore()
                        found.Add(results.next())
                    End While
                Catch ex As LdapException When ex.ResultCode = LdapException.NO_SUCH_OBJECT
                End Try
            End SyncLock
            Return found
        End Function

        ' The entry at dn with its attributes, its class and its entryUUID, if it matches filter; else Nothing.
        Function Read(dn As String, Optional filter As String = "(objectClass=*)") As LdapEntry
            Dim found = Search(dn, LdapConnection.SCOPE_BASE, filter, {"*", "structuralObjectClass", "entryUUID"})
            Return If(found.Count = 0, Nothing, found(0))
        End Function
    End Class

    Public Class DirectoryEntry
        Implements IDisposable

        Friend ReadOnly Server As LdapServer, Dn As String
        Private Entry As LdapEntry, Props As PropertyCollection

        ' path is "LDAP://host" or "LDAP://host:port": the server's default base.
        Public Sub New(path As String, username As String, password As String, authenticationType As AuthenticationTypes)
            Server = New LdapServer(path.Substring(7), authenticationType = AuthenticationTypes.SecureSocketsLayer, username, password)
            Dn = ""
        End Sub

        Friend Sub New(server As LdapServer, dn As String)
            Me.Server = server
            Me.Dn = dn
        End Sub

        Private Function Loaded() As LdapEntry
            If Entry Is Nothing Then Entry = Server.Read(Dn)
            Return Entry
        End Function

        Public ReadOnly Property Properties As PropertyCollection
            Get
                If Props Is Nothing Then Props = New PropertyCollection(Loaded())
                Return Props
            End Get
        End Property

        Public ReadOnly Property NativeGuid As String
            Get
                Dim uuid = Loaded().getAttribute("entryUUID")
                Return If(uuid Is Nothing, Nothing, uuid.StringValue.Replace("-", ""))
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PropertyCollection
        Private ReadOnly Values As New Dictionary(Of String, PropertyValueCollection)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(entry As LdapEntry)
            For Each attr As LdapAttribute In entry.getAttributeSet()
                Values(attr.Name) = New PropertyValueCollection(attr.StringValueArray)
            Next
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As PropertyValueCollection
            Get
                If Contains(propertyName) Then Return Values(propertyName)
                Return New PropertyValueCollection(New String() {})
            End Get
        End Property

        Public Function Contains(propertyName As String) As Boolean
            Return Values.ContainsKey(propertyName)
        End Function
    End Class

    Public Class PropertyValueCollection
        Private ReadOnly Strings As String()

        Friend Sub New(strings As String())
            Me.Strings = strings
        End Sub

        ' Nothing, the one value, or all values as an array.
        Public ReadOnly Property Value As Object
            Get
                If Strings.Length = 0 Then Return Nothing
                If Strings.Length = 1 Then Return Strings(0)
                Return Strings
            End Get
        End Property
    End Class

    Public Class DirectorySearcher
        Implements IDisposable

        Private ReadOnly Root As DirectoryEntry

        Public Sub New(searchRoot As DirectoryEntry)
            Root = searchRoot
        End Sub

        ' All results are read in one search (the server sets no size limit).
        Public Property PageSize As Integer
        Public Property SearchScope As SearchScope = SearchScope.Subtree
        Public ReadOnly Property PropertiesToLoad As New StringCollection
        Public Property Filter As String = "(objectClass=*)"

        Public Function FindAll() As SearchResultCollection
            Dim attrs As String() = Nothing
            If PropertiesToLoad.Count > 0 Then
                attrs = New String(PropertiesToLoad.Count - 1) {}
                PropertiesToLoad.CopyTo(attrs, 0)
            End If
            Dim results As New SearchResultCollection
            For Each entry In Root.Server.Search(Root.Dn, SearchScope, Filter, attrs)
                results.Add(New SearchResult(Root.Server, entry.DN))
            Next
            Return results
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SearchResultCollection
        Inherits List(Of SearchResult)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SearchResult
        Private ReadOnly Server As LdapServer, Dn As String

        Friend Sub New(server As LdapServer, dn As String)
            Me.Server = server
            Me.Dn = dn
        End Sub

        Public Function GetDirectoryEntry() As DirectoryEntry
            Return New DirectoryEntry(Server, Dn)
        End Function
    End Class

End Namespace
