Imports System.Data.Common

Namespace Passwordstate

    ''' <summary>
    ''' Runs commands on the database that the page's own data source names, through that
    ''' connection string's provider. Values are passed as the parameters @p0, @p1, ... in order.
    ''' </summary>
    Friend Module Database

        Private Function CreateCommand(ByVal sql As String, ByVal values() As Object) As DbCommand
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("PasswordstateConnectionString")
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(settings.ProviderName)
            Dim connection As DbConnection = factory.CreateConnection()
            connection.ConnectionString = settings.ConnectionString
            Dim command As DbCommand = connection.CreateCommand()
            command.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                Dim parameter As DbParameter = command.CreateParameter()
                parameter.ParameterName = "@p" & i
                parameter.Value = If(values(i), DBNull.Value)
                command.Parameters.Add(parameter)
            Next
            connection.Open()
            Return command
        End Function

        Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using command As DbCommand = CreateCommand(sql, values), connection As DbConnection = command.Connection
                ' The rows keep no constraints of the tables they came from.
                Dim dt As New DataTable
                Dim ds As New DataSet With {.EnforceConstraints = False}
                ds.Tables.Add(dt)
                dt.Load(command.ExecuteReader())
                Return dt
            End Using
        End Function

        Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using command As DbCommand = CreateCommand(sql, values), connection As DbConnection = command.Connection
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' The signed-in user's ID, as the sign-in put it in the session.
        ''' </summary>
        Function CurrentUserID() As String
            Return Convert.ToString(HttpContext.Current.Session("UserID"))
        End Function

        ''' <summary>
        ''' "@p0, @p1, ..." for a list of that many values.
        ''' </summary>
        Function ParameterList(ByVal count As Integer) As String
            Return String.Join(", ", Enumerable.Range(0, count).Select(Function(i) "@p" & i))
        End Function

    End Module

End Namespace
