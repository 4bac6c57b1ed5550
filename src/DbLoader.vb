''' <summary>
''' Runs connection tests and database listing for a DbObjectConnection through DbSqlConnect, and
''' reports outcomes from the shared status in DbLastExecuteStatus. Each server type supplies its
''' query texts through an IDbServerQueries class that reads them from the project's resources.
''' TestConnection and LoadDatabases take those queries from the connection's provider. Because the
''' status is shared, ShowLastMessage, LastMessage and LastStatus describe whichever database call
''' ran last.
''' </summary>
Friend NotInheritable Class DbLoader
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shows a warning only when the last status is not Ok; call it right after the operation to
    ''' report, before another database call replaces the status.
    ''' </summary>
    Friend Shared Sub ShowLastMessage(ByVal title As String)
        If LastStatus() <> DbExecuteStatus.Ok Then
            MsgBox(LastMessage(), MsgBoxStyle.Exclamation, title)
        End If
    End Sub

    Friend Shared Function LastMessage() As String
        Return DbLastExecuteStatus.LastMessage
    End Function

    Friend Shared Function LastStatus() As DbExecuteStatus
        Return DbLastExecuteStatus.LastStatus
    End Function

    Friend Shared ReadOnly Property ExecutablePath() As String
        Get
            ' Element 0 of the command-line arguments is the program path as it was launched.
            Return Environment.GetCommandLineArgs()(0)
        End Get
    End Property

    ''' <summary>
    ''' Returns UnknownProviderName when the server has no query set; otherwise the server's
    ''' database-name query is passed on with the connection's provider, connection string,
    ''' encryption and trust settings.
    ''' </summary>
    Friend Shared Function TestConnection(ByVal connection As DbObjectConnection, ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
        If connection.Provider.Server.Queries Is Nothing Then
            Return DbExecuteStatus.UnknownProviderName
        End If

        Dim databaseName As String = connection.Provider.Server.Queries.GetDatabaseName()
        Return DbSqlConnect.TestConnection(connection.DatabaseProvider, connection.DatabaseConnectionString, connection.Encrypt, connection.Trust, force, connectionTimeout, databaseName)
    End Function

    Friend Shared Function LoadDatabases(ByVal connection As DbObjectConnection, ByVal databaseList As IList(Of String)) As Boolean
        Dim commandText As String = connection.Provider.Server.Queries.GetDatabases()
        ' Azure SQL gets its own database list query in place of the server's.
        If connection.Provider.Server.ServerType = DbServerType.SqlServer AndAlso connection.IsSqlAzure Then
            commandText = My.Resources.SqlGetDatabasesAzure
        End If

        ' DbDataReaderToStringList adds each name to databaseList; a False result means the query
        ' failed.
        If Not DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString, commandText, AddressOf DbSqlConnect.DbDataReaderToStringList, CObj(databaseList)) Then
            ' try to avoid error in the exclusive SQL Server version with using sysdatabases instead of sys.databases
            If DbLastExecuteStatus.LastMessage.IndexOf("sys.databases", StringComparison.OrdinalIgnoreCase) > 0 Then
                commandText = commandText.Replace("sys.databases", "sysdatabases")
                Return DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString, commandText, AddressOf DbSqlConnect.DbDataReaderToStringList, CObj(databaseList))
            End If

            Return False
        End If

        Return True
    End Function
End Class

''' <summary>
''' SQL Server query texts, read from resources.
''' </summary>
Friend Class DbServerQueriesSqlServer
    Implements IDbServerQueries

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.Resources.SqlGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.Resources.SqlGetDatabases
    End Function
End Class

Friend Class DbServerQueriesSqlServerCE
    Implements IDbServerQueries

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.Resources.SqlCeGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        ' No database list query exists for this server type, so Nothing is returned.
        Return Nothing
    End Function
End Class

Friend Class DbServerQueriesOracle
    Implements IDbServerQueries

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.Resources.OraGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.Resources.OraGetDatabases
    End Function
End Class

Friend Class DbServerQueriesDB2
    Implements IDbServerQueries

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.Resources.Db2GetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.Resources.Db2GetDatabases
    End Function
End Class

Friend Class DbServerQueriesMySql
    Implements IDbServerQueries

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.Resources.MySqlGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.Resources.MySqlGetDatabases
    End Function
End Class

Friend Class DbServerQueriesNuoDB
    Implements IDbServerQueries

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.Resources.NuoDbGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.Resources.NuoDbGetDatabases
    End Function
End Class
