' Stands in for the SQL Server built-in functions that the page's T-SQL uses and SQLite lacks:
' GETDATE() and CHARINDEX(find, in).
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Public Class TSqlFunctions

        Private Shared Registered As Boolean

        ' Mono.Data.Sqlite adds the registered functions to each connection it opens afterwards.
        Public Shared Sub Register()
            SyncLock GetType(TSqlFunctions)
                If Registered Then Return
                SqliteFunction.RegisterFunction(GetType(GetDateFunction))
                SqliteFunction.RegisterFunction(GetType(CharIndexFunction))
                Registered = True
            End SyncLock
        End Sub

    End Class

    ' The local time, in a form read back as DateTime from a DATETIME column.
    <SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class GetDateFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

    ' The 1-based position of the first argument in the second, 0 when absent; case-insensitive like
    ' SQL Server's default collation.
    <SqliteFunction(Name:="CHARINDEX", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class CharIndexFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Convert.ToString(args(1)).IndexOf(Convert.ToString(args(0)), StringComparison.OrdinalIgnoreCase) + 1
        End Function

    End Class

End Namespace
