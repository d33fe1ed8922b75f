' Stand-in for SQL Server: there is none here, so SQLite serves the "System.Data.SqlClient"
' provider name. Mono keeps its own SqlClient row in DbProviderFactories' private table and
' drops web.config's row of that name, so this module sets that row's type, once per
' application, to the one that web.config's <system.data> section gives.

Imports System.Data.Common
Imports System.Reflection

Public Class SqlClientToSqlite
    Implements IHttpModule

    Private Const ProviderName As String = "System.Data.SqlClient"
    Private Shared done As Boolean

    Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
        SyncLock GetType(SqlClientToSqlite)
            If done Then Return
            Dim configured As DataTable = CType(Configuration.ConfigurationManager.GetSection("system.data"), DataSet).Tables("DbProviderFactories")
            Dim typeName As String = configured.Select("InvariantName = '" & ProviderName & "'")(0)("AssemblyQualifiedName").ToString()
            DbProviderFactories.GetFactoryClasses()
            Dim providers As DataTable = CType(GetType(DbProviderFactories).GetField("_providerTable", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), DataTable)
            providers.Columns("AssemblyQualifiedName").ReadOnly = False
            providers.Rows.Find(ProviderName)("AssemblyQualifiedName") = typeName
            done = True
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

End Class
