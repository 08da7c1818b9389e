' Stands in for the SQL Server data provider (System.Data.SqlClient) that <asp:SqlDataSource> asks for:
' at application start the provider is pointed at SQLite and the T-SQL functions are registered.
Imports System.Data.Common
Imports System.Reflection
Imports System.Web
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Public Class SqlClientProviderModule
        Implements IHttpModule

        Private Shared Replaced As Boolean

        Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
            TSqlFunctions.Register()
            SyncLock GetType(SqlClientProviderModule)
                If Replaced Then Return
                ' Mono lists its own SqlClient ahead of web.config's <DbProviderFactories>, so the
                ' row is changed in the table that DbProviderFactories keeps.
                Dim table As DataTable = GetType(DbProviderFactories).GetMethod("GetProviderTable", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
                Dim column As DataColumn = table.Columns("AssemblyQualifiedName")
                column.ReadOnly = False
                For Each row As DataRow In table.Rows
                    If row("InvariantName").ToString = "System.Data.SqlClient" Then row(column) = GetType(SqliteFactory).AssemblyQualifiedName
                Next
                Replaced = True
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub

    End Class

End Namespace
