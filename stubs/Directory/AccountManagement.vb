' Stands in for System.DirectoryServices.AccountManagement (PrincipalContext, GroupPrincipal, UserPrincipal)
' over the LDAP connection of DirectoryServices.vb. Mono has no such assembly.
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports Novell.Directory.Ldap

Namespace System.DirectoryServices.AccountManagement

    Public Enum ContextType
        Domain = 1
    End Enum

    <Flags>
    Public Enum ContextOptions
        Negotiate = 1
        SecureSocketLayer = 4
    End Enum

    Public Enum IdentityType
        DistinguishedName = 3
    End Enum

    ' A server given as "host" or "host:port"; userName is the DN the directory binds.
    Public Class PrincipalContext
        Implements IDisposable

        Friend ReadOnly Server As LdapServer

        Public Sub New(contextType As ContextType, name As String, userName As String, password As String)
            Server = New LdapServer(name, False, userName, password)
        End Sub

        ''' <summary>
        ''' Both constructors ignore contextType, and this one also ignores container and uses only
        ''' the SSL bit of options. The .NET class uses container as the root of its searches.
        ''' </summary>
        Public Sub New(contextType As ContextType, name As String, container As String, options As ContextOptions, userName As String, password As String)
            Server = New LdapServer(name, (options And ContextOptions.SecureSocketLayer) <> 0, userName, password)
        End Sub

        ' The server's shared connection stays open.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Principal
        Implements IDisposable

        Friend ReadOnly Entry As LdapEntry

        Friend Sub New(context As PrincipalContext, entry As LdapEntry)
            Me.Context = context
            Me.Entry = entry
        End Sub

        ' Either kind of principal, by the entry's class.
        Friend Shared Function Make(context As PrincipalContext, entry As LdapEntry) As Principal
            Select Case LCase(Value(entry, "structuralObjectClass"))
                Case "group" : Return New GroupPrincipal(context, entry)
                Case "user" : Return New UserPrincipal(context, entry)
            End Select
            Return New Principal(context, entry)
        End Function

        Friend Shared Function Value(entry As LdapEntry, name As String) As String
            Dim attr = entry.getAttribute(name)
            Return If(attr Is Nothing, Nothing, attr.StringValue)
        End Function

        Public ReadOnly Property Context As PrincipalContext

        Public ReadOnly Property StructuralObjectClass As String
            Get
                Return Value(Entry, "structuralObjectClass")
            End Get
        End Property

        Public ReadOnly Property DistinguishedName As String
            Get
                Return Entry.DN
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Value(Entry, "cn")
            End Get
        End Property

        Public ReadOnly Property SamAccountName As String
            Get
                Return Value(Entry, "sAMAccountName")
            End Get
        End Property

        Public ReadOnly Property UserPrincipalName As String
            Get
                Return Value(Entry, "userPrincipalName")
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return Value(Entry, "displayName")
            End Get
        End Property

        Public Function GetUnderlyingObject() As Object
            Return New DirectoryEntry(Context.Server, Entry.DN)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class GroupPrincipal
        Inherits Principal

        Friend Sub New(context As PrincipalContext, entry As LdapEntry)
            MyBase.New(context, entry)
        End Sub

        ' identityValue is the group's objectSid or sAMAccountName.
        Public Shared Function FindByIdentity(context As PrincipalContext, identityValue As String) As GroupPrincipal
            ' The .NET method accepts any identity form (DN, GUID, SID, SAM account name, UPN,
            ' name) and throws MultipleMatchesException when several entries match. This stub
            ' tries only objectSid or sAMAccountName and returns the first match.
            Dim found = context.Server.Search("", LdapConnection.SCOPE_SUB, "(&(objectClass=group)(|(objectSid=" & identityValue & ")(sAMAccountName=" & identityValue & ")))", {"*", "structuralObjectClass"})
            Return If(found.Count = 0, Nothing, New GroupPrincipal(context, found(0)))
        End Function

        ' The members; with recursive the members of nested groups instead of those groups, each once.
        Public Function GetMembers(recursive As Boolean) As PrincipalSearchResult(Of Principal)
            Dim members As New PrincipalSearchResult(Of Principal)
            AddMembers(Me, recursive, members, New HashSet(Of String)({Entry.DN}, StringComparer.OrdinalIgnoreCase))
            Return members
        End Function

        Private Sub AddMembers(group As Principal, recursive As Boolean, members As List(Of Principal), seen As HashSet(Of String))
            Dim memberAttr = group.Entry.getAttribute("member")
            If memberAttr Is Nothing Then Return
            For Each dn In memberAttr.StringValueArray
                If Not seen.Add(dn) Then Continue For
                Dim entry = Context.Server.Read(dn)
                If entry Is Nothing Then Continue For
                Dim member = Make(Context, entry)
                If recursive AndAlso TypeOf member Is GroupPrincipal Then
                    AddMembers(member, recursive, members, seen)
                Else
                    members.Add(member)
                End If
            Next
        End Sub
    End Class

    Public Class UserPrincipal
        Inherits Principal

        Friend Sub New(context As PrincipalContext, entry As LdapEntry)
            MyBase.New(context, entry)
        End Sub

        ' The user entry at the distinguished name identityValue, or Nothing.
        Public Shared Function FindByIdentity(context As PrincipalContext, identityType As IdentityType, identityValue As String) As UserPrincipal
            ' identityType is ignored here and identityValue is always read as a DN, whereas the
            ' .NET method looks the value up by the given type.
            Dim entry = context.Server.Read(identityValue, "(objectClass=user)")
            Return If(entry Is Nothing, Nothing, New UserPrincipal(context, entry))
        End Function

        Public ReadOnly Property GivenName As String
            Get
                Return Value(Entry, "givenName")
            End Get
        End Property

        Public ReadOnly Property Surname As String
            Get
                Return Value(Entry, "sn")
            End Get
        End Property

        Public ReadOnly Property EmailAddress As String
            Get
                Return Value(Entry, "mail")
            End Get
        End Property

        ' Bit 2 of userAccountControl marks a disabled account; Nothing when the entry has none.
        Public ReadOnly Property Enabled As Boolean?
            Get
                Dim flags = Value(Entry, "userAccountControl")
                If flags Is Nothing Then Return Nothing
                Return (CInt(flags) And 2) = 0
            End Get
        End Property
    End Class

    Public Class PrincipalSearchResult(Of T)
        Inherits List(Of T)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
