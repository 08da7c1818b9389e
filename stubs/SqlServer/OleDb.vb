' Stands in for System.Data.OleDb over SQL Server (not implemented in Mono): the OLE DB classes the page
' calls, in the global namespace so that its unqualified names bind here, running its SQL on SQLite.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class OleDbConnection
    Implements IDisposable

    Friend ReadOnly Connection As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        ' The Provider= key names the SQL Server driver, which SQLite has no use for.
        Connection = New SqliteConnection(Regex.Replace(connectionString, "Provider=[^;]*;?", "", RegexOptions.IgnoreCase))
    End Sub

    Public Sub Open()
        SqlServerStandIn.TSqlFunctions.Register()
        Connection.Open()
    End Sub

    Public Sub Close()
        Connection.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub

End Class

Public Class OleDbCommand
    Implements IDisposable

    Private ReadOnly Command As SqliteCommand

    Public ReadOnly Parameters As OleDbParameterCollection

    Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
        Command = New SqliteCommand(sql, connection.Connection)
        Parameters = New OleDbParameterCollection(Command)
    End Sub

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Command.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Command.Dispose()
    End Sub

End Class

Public Class OleDbParameterCollection

    Private ReadOnly Command As SqliteCommand

    Friend Sub New(ByVal command As SqliteCommand)
        Me.Command = command
    End Sub

    ' OLE DB binds the ? placeholders by position and ignores the names, so the values are added
    ' unnamed, in order (a repeated name must not replace the earlier value).
    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        Command.Parameters.AddWithValue(Nothing, value)
    End Sub

End Class

Public Class OleDbDataReader
    Implements IDisposable

    Private ReadOnly Reader As SqliteDataReader

    Friend Sub New(ByVal reader As SqliteDataReader)
        Me.Reader = reader
    End Sub

    Public ReadOnly Property HasRows As Boolean
        Get
            Return Reader.HasRows
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return Reader(name)
        End Get
    End Property

    Public Function Read() As Boolean
        Return Reader.Read()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Reader.Dispose()
    End Sub

End Class
