''' <summary>
''' Runs the pages' SQL through the provider and connection string of the "Database" entry in
''' Web.config's connectionStrings. A failure leaves its message in erstring for the caller.
''' </summary>
Public Class ClassDbFunctions

    ''' <summary>
    ''' Fills a new DataSet under tableName. On any failure it still returns that DataSet, holding
    ''' whatever was read before the error, and puts the message in erstring; on success erstring is
    ''' left as the caller set it.
    ''' </summary>
    Public Function DatasetFill(ByVal tableName As String, ByVal sql As String, ByRef erstring As String) As DataSet
        Dim result As New DataSet
        Try
            Dim factory As DbProviderFactory = Nothing
            ' The Using list is set up left to right, so OpenConnection fills factory through
            ' ByRef before factory.CreateDataAdapter is called. The adapter comes from the same
            ' provider as the connection.
            Using connection As DbConnection = OpenConnection(factory), adapter As DbDataAdapter = factory.CreateDataAdapter()
                adapter.SelectCommand = connection.CreateCommand()
                adapter.SelectCommand.CommandText = sql
                adapter.Fill(result, tableName)
            End Using
        Catch ex As Exception
            erstring = ex.Message
        End Try
        Return result
    End Function

    Public Function SingleValue(ByVal sql As String, ByRef erstring As String) As String
        Try
            ' Nothing is passed because no factory is needed here.
            Using connection As DbConnection = OpenConnection(Nothing), command As DbCommand = connection.CreateCommand()
                command.CommandText = sql
                ' Convert.ToString gives "" both when there is no row (Nothing) and when the value
                ' is DBNull, the same as the failure return, so only erstring tells these apart.
                Return Convert.ToString(command.ExecuteScalar())
            End Using
        Catch ex As Exception
            erstring = ex.Message
            Return ""
        End Try
    End Function

    Private Function OpenConnection(ByRef factory As DbProviderFactory) As DbConnection
        ' If there is no "Database" entry, setting is Nothing and the next line throws; the
        ' calling method catches that and puts the message in erstring. The opened connection is
        ' owned and disposed by the caller's Using.
        Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("Database")
        factory = DbProviderFactories.GetFactory(setting.ProviderName)
        Dim connection As DbConnection = factory.CreateConnection()
        connection.ConnectionString = setting.ConnectionString
        connection.Open()
        Return connection
    End Function
End Class
