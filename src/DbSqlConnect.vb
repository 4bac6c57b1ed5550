Public NotInheritable Class DbSqlConnect


    Private Sub New()
        ' do not allow ceating instance of this class
    End Sub


#Region " Trace SQL statement execution"

    ''' <summary>
    ''' The switch is read from the "TraceSQL" entry of the application configuration; one stopwatch
    ''' is shared by all tracing methods.
    ''' </summary>
    Friend Shared Property TraceSQL As BooleanSwitch = New BooleanSwitch("TraceSQL", "Trace SQL commands")
    Private Shared TraceStopWatch As Stopwatch = New Stopwatch()

#End Region

#Region " Properties"

    Public Shared Property ExecutablePath As String

    ''' <summary>
    ''' Get or set connection Timeout for establishing database connection 
    ''' </summary>
    ''' <value>-1 means use default value</value>
    ''' <remarks>Get or set connection Timeout for establishing database connection</remarks>
    Public Shared Property ConnectionTimeout As Integer = -1

    ''' <summary>
    ''' Get or set Timeout before terminating the attempt to execute a command and generating an error
    ''' </summary>
    ''' <value>-1 means use default value</value>
    ''' <remarks>Get or set Timeout before terminating the attempt to execute a command and generating an error</remarks>
    Public Shared Property CommandTimeout As Integer = -1


    ''' <summary>
    ''' Get or set flag indicating whether use transaction while executing SQL command
    ''' </summary>
    ''' <value>True if use transaction; False otherwise</value>
    ''' <remarks>Some SQL commands don't support transaction and require using of UseTransaction = False</remarks>
    Public Shared Property UseTransaction As Boolean = True

#End Region ' Properties


#Region "Static requests"

    ''' <summary>
    ''' Execute SQL statement and invoke specified handler known as Processor to process data returned by reader
    ''' </summary>
    ''' <typeparam name="T">type of context</typeparam>
    ''' <param name="provider">DbSql provider</param>
    ''' <param name="connectionString">database connection string which has been encrypted based on provider type</param>
    ''' <param name="query">SQL statement to retrieve data from database server</param>
    ''' <param name="processor">processor to process data returned by reader</param>
    ''' <param name="context">context information passed to the processor</param>
    ''' <returns>True if data retrieval is successful; False otherwise</returns>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Public Shared Function DbExecuteReader(Of T)(
        provider As DbProvider, connectionString As String,
        query As String, processor As DbDataReaderProcessor(Of T), ByRef context As T
    ) As Boolean
        ' encrypt False means an unsupported-encryption error is never retried.
        ' trustServerCertificate True allows one retry with TrustServerCertificate removed.
        ' DbExecute returns nothing, so success is read from DbLastExecuteStatus.
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        DbExecute(provider, connectionString, query,
                  processor, context,
                  Nothing, Nothing,
                  encrypt, trustServerCertificate)

        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

    ''' <summary>
    ''' Execute SQL statement and don't return any data
    ''' </summary>
    ''' <param name="provider">DbSql provider</param>
    ''' <param name="connectionString">database connection string which has been encrypted based on provider type</param>
    ''' <param name="query">SQL statement to retrieve data from database server</param>
    ''' <returns>True if SQL statement execution is successful; False otherwise</returns>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Public Shared Function DbExecuteNonQuery(
        provider As DbProvider, connectionString As String,
        query As String
    ) As Boolean
        Return DbExecuteNonQuery(provider, connectionString, query, Nothing)
    End Function

    ''' <summary>
    ''' Execute SQL statement and intercept any message sent by SQL Server before terminating batch command
    ''' </summary>
    ''' <param name="provider">DbSql provider</param>
    ''' <param name="connectionString">database connection string which has been encrypted based on provider type</param>
    ''' <param name="query">SQL statement to retrieve data from database server</param>
    ''' <param name="infoMessageHandler">method (callback) to receive data from SqlServer</param>
    ''' <returns>True if SQL statement execution is successful; False otherwise</returns>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Public Shared Function DbExecuteNonQuery(
        provider As DbProvider, connectionString As String,
        query As String, infoMessageHandler As Global.System.EventHandler(Of DbInfoMessageEventArgs)
    ) As Boolean
        Dim dummy_context As Object
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        dummy_context = Nothing
        DbExecute(provider, connectionString, query,
                  Nothing, dummy_context,
                  Nothing, infoMessageHandler,
                  encrypt, trustServerCertificate)

        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

    ''' <summary>
    ''' Execute batch command and don't return bany data. It doesn't terminate batch on error
    ''' </summary>
    ''' <param name="provider">DbSql provider</param>
    ''' <param name="connectionString">database connection string which has been encrypted based on provider type</param>
    ''' <param name="batchCommands">list of batch commands to retrieve data from database server</param>
    ''' <returns>True if batch command execution is successful; False otherwise</returns>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.
    ''' It doesn't terminate batch on error</remarks>
    Public Shared Function DbExecuteBatchCommands(
        provider As DbProvider, connectionString As String,
        batchCommands As Global.System.Collections.Generic.IList(Of DbBatchCommand)
    ) As Boolean
        Dim dummy_context As Object
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        dummy_context = Nothing
        ' A Nothing query makes DbExecute run only the preamble of the first batch command and
        ' then all batch rows in one transaction.
        DbExecute(provider, connectionString, Nothing,
                  Nothing, dummy_context,
                  batchCommands, Nothing,
                  encrypt, trustServerCertificate)

        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

#End Region ' Static requests

#Region "Shared connection"

    ' May cause memory leak. Use it at your own risk
    Friend Shared Property KeepConnectionOpened As Boolean
        Get
            Return _KeepConnectionOpened
        End Get
        Set(ByVal value As Boolean)
            ' Switching this off also closes and disposes any connection kept open.
            _KeepConnectionOpened = value
            If Not value Then
                CloseSharedConnection()
            End If
        End Set
    End Property
    Private Shared _KeepConnectionOpened As Boolean = False

    Private Shared SharedConnection As Global.System.Data.Common.DbConnection = Nothing
    Private Shared SharedConnectionProvider As DbProvider = Nothing
    Private Shared SharedConnectionString As String = Nothing

    Private Shared Sub CloseSharedConnection()
        If SharedConnection IsNot Nothing Then
            ' close shared connection
            If SharedConnection.State <> Global.System.Data.ConnectionState.Closed Then SharedConnection.Close()
            SharedConnection.Dispose()
            SharedConnection = Nothing
        End If
    End Sub

    Private Shared Sub AddSharedConnection(connection As Global.System.Data.Common.DbConnection, provider As DbProvider, connectionString As String)
        ' Only one connection is ever kept; a new one replaces and closes the previous one.
        If KeepConnectionOpened Then
            ' close previously opened connection
            CloseSharedConnection()
            ' keep connection opened
            SharedConnection = connection
            SharedConnectionProvider = provider
            SharedConnectionString = connectionString
        End If
    End Sub

    Private Shared Function GetSharedConnection(provider As DbProvider, connectionString As String) As Global.System.Data.Common.DbConnection
        ' Reuse needs both the provider and the expanded connection string to match exactly
        ' (ordinal, case-sensitive).
        If SharedConnection IsNot Nothing AndAlso
            DbProvider.Equals(SharedConnectionProvider, provider) AndAlso
            String.Equals(SharedConnectionString, connectionString) Then
            ' reuse shared connection
            Return SharedConnection
        End If
        Return Nothing
    End Function


#End Region


#Region "Create connection and Factory"

    Private Shared Function GetFactory(provider As DbProvider) As Global.System.Data.Common.DbProviderFactory
        Dim factory As Global.System.Data.Common.DbProviderFactory
        factory = Nothing
        Try
            factory = Global.System.Data.Common.DbProviderFactories.GetFactory(provider.ProviderName)
            Return factory

        Catch ex As Global.System.Data.Common.DbException
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As Global.System.ArgumentException
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As Global.System.Exception
            ' Exception types other than DbException and ArgumentException are shown to the user
            ' and rethrown.
            MsgBox(ex.[GetType]().ToString() & ":" & vbCr & vbLf & ex.Message, MsgBoxStyle.Critical)
            Throw
        End Try
        ' Reached only after a caught DbException or ArgumentException; CreateDbConnection then
        ' tries the prefix-based fallback.
        factory = Nothing
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnknownProviderName
        Return Nothing
    End Function

    Private Shared Function CreateDbConnectionByFactory(provider As DbProvider, connectionString As String) As Global.System.Data.Common.DbConnection
        Dim factory As Global.System.Data.Common.DbProviderFactory
        factory = GetFactory(provider)
        If factory Is Nothing Then
            Return Nothing
        End If
        Dim connection As Global.System.Data.Common.DbConnection
        connection = Nothing
        Try
            connection = factory.CreateConnection()
            connection.ConnectionString = connectionString

            AddSharedConnection(connection, provider, connectionString)
            Return connection

        Catch ex As Global.System.Data.Common.DbException
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As Global.System.ArgumentException
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As Global.System.Exception
            MsgBox(ex.[GetType]().ToString() & ":" & vbCr & vbLf & ex.Message, MsgBoxStyle.Critical)
            Throw
        End Try
        If connection IsNot Nothing Then
            connection.Dispose()
            connection = Nothing
        End If
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the first %NAME% pair is replaced. For example "Data Source=%DBHOST%" with DBHOST=srv1
    ''' gives "Data Source=srv1". An unset or empty variable, or a single "%", leaves the string
    ''' unchanged.
    ''' </summary>
    Public Shared Function ExpandConnectionString(connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return connectionString

        Dim startIndex As Integer = connectionString.IndexOf("%"c)
        If startIndex < 0 Then Return connectionString

        Dim endIndex As Integer = connectionString.IndexOf("%"c, startIndex + 1)
        If endIndex < 0 Then Return connectionString

        Dim environmentVariable As String = connectionString.Substring(startIndex + 1, endIndex - startIndex - 1)
        Dim environmentValue As String = Global.System.Environment.GetEnvironmentVariable(environmentVariable)
        If String.IsNullOrEmpty(environmentValue) Then Return connectionString

        Return connectionString.Remove(startIndex, endIndex - startIndex + 1).Insert(startIndex, environmentValue)
    End Function

    Private Shared Function CreateDbConnection(provider As DbProvider, connectionString As String) As Global.System.Data.Common.DbConnection
        Dim connection As Global.System.Data.Common.DbConnection
        Dim existingConnection As Global.System.Data.Common.DbConnection

        ' Expansion happens before the shared-connection lookup, so the cached string is the
        ' expanded one.
        connectionString = ExpandConnectionString(connectionString)

        existingConnection = GetSharedConnection(provider, connectionString)
        If existingConnection IsNot Nothing Then Return existingConnection

        connection = CreateDbConnectionByFactory(provider, connectionString)
        If connection IsNot Nothing Then Return connection

        Try
            ' Fallback when no provider factory is available: the connection string prefix picks
            ' OLE DB or ODBC. Only SQL Server has a further fallback; other servers return Nothing
            ' and keep the status set by the factory attempt.
            If connectionString.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) Then
                connection = New Global.System.Data.OleDb.OleDbConnection(connectionString)
            ElseIf connectionString.StartsWith("Driver=", StringComparison.OrdinalIgnoreCase) Then
                connection = New Global.System.Data.Odbc.OdbcConnection(connectionString)
            ElseIf connectionString.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
                connection = New Global.System.Data.Odbc.OdbcConnection(connectionString)
            Else
                Select Case provider.Server.ServerType
                    Case DbServerType.SqlServer
                        connection = New Global.System.Data.SqlClient.SqlConnection(connectionString)
                    Case Else
                        ' should have applied to provider factory
                        Return Nothing
                End Select
            End If

            ' The factory attempt may have set a failure status; it is reset here because the
            ' fallback succeeded.
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
            DbLastExecuteStatus.LastMessage = "OK"

            AddSharedConnection(connection, provider, connectionString)
            Return connection

        Catch ex As Global.System.Data.Common.DbException
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As Global.System.ArgumentException
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As Global.System.IO.IOException
            DbLastExecuteStatus.LastMessage = ex.Message

        End Try
        If connection IsNot Nothing Then
            connection.Dispose()
            connection = Nothing
        End If
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
        Return Nothing
    End Function

    Private Shared Function OpenConnection(
        provider As DbProvider, connection As Global.System.Data.Common.DbConnection,
        ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean
    ) As Boolean
        ' Each pass opens the connection once; a failure may strip one connection-string option
        ' and loop again. The two ByRef flags are cleared after their retry, so at most three
        ' attempts are made and the caller sees which options were dropped.
        While connection.State <> Global.System.Data.ConnectionState.Open
            Try
                If TraceSQL.Enabled Then TraceStopWatch.Restart()
                Try
                    connection.Open()
                Finally
                    ' Timing sits in the inner Finally so that failed attempts are also traced
                    ' before the outer Catch classifies the error.
                    If TraceSQL.Enabled Then
                        TraceStopWatch.Stop()
                        Trace.WriteLine(String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "Opening connection: {0} ms", TraceStopWatch.ElapsedMilliseconds))
                    End If
                End Try
                Return True
            Catch ex As Exception
                ProcessException(ex, provider, True)
                If DbLastExecuteStatus.LastStatus = DbExecuteStatus.EncryptionNotSupported Then
                    If encrypt Then
                        If CorrectConnectionEncrypt(connection) Then
                            encrypt = False
                            Continue While
                        End If
                    End If
                End If
                If DbLastExecuteStatus.LastStatus = DbExecuteStatus.CertificateNotTrusted Then
                    If trustServerCertificate Then
                        If CorrectConnectionCertificate(connection) Then
                            trustServerCertificate = False
                            Continue While
                        End If
                    End If
                End If
                ' Only exception types that ProcessException does not recognise are rethrown;
                ' every known failure becomes a False return with the status left in
                ' DbLastExecuteStatus.
                If DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException Then Throw

                Return False
            End Try
        End While
        Return True
    End Function

    Private Shared Function CorrectConnectionEncrypt(connection As Global.System.Data.Common.DbConnection) As Boolean
        Dim encryptOptions As String() = New String() {";Encrypt=True", ";Encrypt=Yes", ";SSCE:Encrypt Database=True", ";Encrypt Database=True"}
        For Each [option] As String In encryptOptions
            ' Matching is ordinal, so case must match exactly. Each option begins with ";", so it
            ' must follow another keyword; an option at position 0 is not matched. Replace removes
            ' every occurrence of the first option found.
            If connection.ConnectionString.IndexOf([option], StringComparison.Ordinal) > 0 Then
                connection.ConnectionString = connection.ConnectionString.Replace([option], "")
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function CorrectConnectionCertificate(connection As Global.System.Data.Common.DbConnection) As Boolean
        ' An untrusted certificate never drops encryption: only TrustServerCertificate is removed.
        Dim trustServerCertificateOptions As String() = New String() {";TrustServerCertificate=True"}
        For Each [option] As String In trustServerCertificateOptions
            ' Same rule as CorrectConnectionEncrypt: only the first listed option present is
            ' removed, and the connection string must be assignable, which means the connection is
            ' still closed.
            If connection.ConnectionString.IndexOf([option], StringComparison.Ordinal) > 0 Then
                connection.ConnectionString = connection.ConnectionString.Replace([option], "")
                Return True
            End If
        Next
        Return False
    End Function

#End Region ' Create connection and Factory

#Region " Main functions for execution of SQL commands"


    Private Shared _LastConnectionString As String
    Private Shared CurrentConnection As Global.System.Data.Common.DbConnection = Nothing

    '''<exclude/>
    Friend Shared Function TestConnection(
       provider As DbProvider, dbConnectionString As String,
       ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean,
       force As Boolean, testConnectionTimeout As Integer, query As String
    ) As DbExecuteStatus
        ' With the same connection string and no force, the previous status is returned without
        ' contacting the server.
        If dbConnectionString = _LastConnectionString And Not force Then Return DbLastExecuteStatus.LastStatus

        Dim myConnectionTimeout As Integer
        myConnectionTimeout = ConnectionTimeout
        ' The test timeout replaces the shared ConnectionTimeout only for this call; the Finally
        ' restores it even if DbExecute throws.
        If testConnectionTimeout <> -1 Then ConnectionTimeout = testConnectionTimeout

        Dim context As Object
        context = Nothing
        Try
            DbExecute(provider, dbConnectionString, query,
                      Nothing, context,
                      Nothing, Nothing,
                      encrypt, trustServerCertificate)
        Finally
            ConnectionTimeout = myConnectionTimeout
        End Try

        Return DbLastExecuteStatus.LastStatus
    End Function

    Friend Shared Sub DbExecute(Of T)(
        provider As DbProvider, dbConnectionString As String,
        query As String, processor As DbDataReaderProcessor(Of T), ByRef context As T,
        batchCommands As Global.System.Collections.Generic.IList(Of DbBatchCommand),
        infoMessageHandler As Global.System.EventHandler(Of DbInfoMessageEventArgs),
        ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean
    )
        If String.IsNullOrEmpty(dbConnectionString) Then
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.EmptyConnectionString
            DbLastExecuteStatus.LastMessage = "Empty Connection String"
            Return
        End If

        ' An empty query with no batch commands does nothing and counts as success, so no
        ' connection is opened.
        If String.IsNullOrEmpty(query) Then
            If batchCommands Is Nothing OrElse batchCommands.Count = 0 Then
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
                DbLastExecuteStatus.LastMessage = "Empty Query"
                Return
            End If
        End If


        ' The status is reset to Ok before any work; each later failure overwrites it, and callers
        ' read it back after the call instead of from a return value.
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
        DbLastExecuteStatus.LastMessage = "OK"

        ' The string is stored before the timeout keyword is appended, so TestConnection compares
        ' the caller's raw string, not the modified one.
        _LastConnectionString = dbConnectionString

        ' The timeout is appended only when ConnectionTimeout is set and the string has no
        ' "Connection Timeout=" yet. The keyword depends on the provider; DB2OleDb and unlisted
        ' providers get nothing appended.
        If ConnectionTimeout > -1 AndAlso
           dbConnectionString.IndexOf("Connection Timeout=", StringComparison.OrdinalIgnoreCase) < 0 Then
            Select Case provider.ProviderType
                Case DbProviderType.SqlServerNet
                    dbConnectionString = String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "{0};Connection Timeout={1}", dbConnectionString, ConnectionTimeout)
                Case DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11, DbProviderType.DB2OleDbMS
                    dbConnectionString = String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "{0};Connect Timeout={1}", dbConnectionString, ConnectionTimeout)
                Case DbProviderType.DB2OleDb
                Case DbProviderType.OracleOleDb, DbProviderType.OracleOleDbMS
                    dbConnectionString = String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "{0};Connection Timeout={1}", dbConnectionString, ConnectionTimeout)
                Case Else
            End Select
        End If

        Dim command As Global.System.Data.Common.DbCommand
        Dim infoMessageHandlerInstance As DbInfoMessageHandler
        Dim execCommands As Global.System.Collections.Generic.IList(Of DbExecuteCommand)
        Dim transaction As Global.System.Data.Common.DbTransaction
        Try
            Try
                CurrentConnection = CreateDbConnection(provider, dbConnectionString)
                If CurrentConnection Is Nothing Then Return
                ' ODBC connections take the timeout as a property, not as a keyword; it is set
                ' only before the connection is opened.
                If CurrentConnection.State <> Global.System.Data.ConnectionState.Open AndAlso
                    ConnectionTimeout > -1 AndAlso
                   TypeOf CurrentConnection Is Global.System.Data.Odbc.OdbcConnection Then
                    CType(CurrentConnection, Global.System.Data.Odbc.OdbcConnection).ConnectionTimeout = ConnectionTimeout
                End If
                infoMessageHandlerInstance = Nothing
                If infoMessageHandler IsNot Nothing Then
                    infoMessageHandlerInstance = DbInfoMessageHandler.AddInfoMessageHandler(CurrentConnection, infoMessageHandler)
                End If
                command = CurrentConnection.CreateCommand()
                Try
                    command.Connection = CurrentConnection
                    command.CommandType = Global.System.Data.CommandType.Text
                    If CommandTimeout <> -1 Then
                        If provider.Server.IsCommandTimeoutSupported Then command.CommandTimeout = CommandTimeout
                    End If

                    execCommands = Nothing
                    If Not String.IsNullOrEmpty(query) Then
                        With provider.Server
                            Select Case .ServerType
                                Case DbServerType.Oracle
                                    execCommands = DbSqlScriptParser.ParseOracleScriptToCommands(query)
                                Case Else
                                    execCommands = DbSqlScriptParser.ParseStandardScriptToCommands(query, .ScriptBatchTerminator, .ScriptPrintCommand)
                            End Select
                        End With ' provider.Server
                        ' A script that parses to no commands returns before the connection is
                        ' opened, leaving the status Ok.
                        If execCommands Is Nothing OrElse execCommands.Count = 0 Then Return
                    ElseIf batchCommands IsNot Nothing AndAlso batchCommands.Count > 0 Then
                        ' DbBatchCommand has query preamble; use its analysis instead of entire batch
                        ' when executing it
                        With provider.Server
                            Select Case .ServerType
                                Case DbServerType.Oracle
                                    execCommands = DbSqlScriptParser.ParseOracleScriptToCommands(batchCommands(0).Server.QueryPreamble)
                                Case Else
                                    execCommands = DbSqlScriptParser.ParseStandardScriptToCommands(batchCommands(0).Server.QueryPreamble, .ScriptBatchTerminator, .ScriptPrintCommand)
                            End Select
                        End With ' provider.Server
                    End If
                    ' Scripts are parsed before opening, so a parse failure never costs a
                    ' connection. A failed open returns here and the outer Finally still closes
                    ' the connection.
                    If Not OpenConnection(provider, CurrentConnection, encrypt, trustServerCertificate) Then Return
                    transaction = Nothing
                    Try
                        If UseTransaction Then
                            transaction = CurrentConnection.BeginTransaction(Global.System.Data.IsolationLevel.[ReadCommitted])
                            command.Transaction = transaction
                        End If 'UseTransaction
                        ' Order is script (or batch preamble) first, then batch rows, then commit;
                        ' any exception rolls back all of them together and is rethrown.
                        If execCommands IsNot Nothing Then ExecuteCommands(provider, command, execCommands, processor, context, infoMessageHandlerInstance)
                        If batchCommands IsNot Nothing Then ExecuteBatchCommands(provider, command, batchCommands)
                        If transaction IsNot Nothing Then transaction.Commit()

                    Catch ex As Exception
                        If transaction IsNot Nothing Then transaction.Rollback()
                        Throw

                    Finally
                        If transaction IsNot Nothing Then transaction.Dispose()
                    End Try
                Catch ex As Exception
                    If TraceSQL.Enabled Then
                    End If
                    Throw
                Finally
                    If command IsNot Nothing Then command.Dispose()
                End Try
            Finally
                ' With KeepConnectionOpened set, the connection stays open for reuse by the next
                ' call with the same provider and connection string.
                If CurrentConnection IsNot Nothing AndAlso Not KeepConnectionOpened AndAlso CurrentConnection.State <> Global.System.Data.ConnectionState.Closed Then
                    CurrentConnection.Close()
                End If
            End Try
        Catch ex As Exception
            ' A status already set to UnhandledException is not overwritten. Only unknown
            ' exception types are rethrown; all others end as a status.
            If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.UnhandledException Then ProcessException(ex, provider, False)
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException Then Throw
        End Try
    End Sub

    Private Shared Sub ExecuteBatchCommands(
      provider As DbProvider,
      command As Global.System.Data.Common.DbCommand,
      batchCommands As Global.System.Collections.Generic.IList(Of DbBatchCommand)
    )
        If batchCommands Is Nothing Then Return
        If batchCommands.Count = 0 Then Return


        Dim i As Integer

        For Each dbCommand As DbBatchCommand In batchCommands
            ' One DbCommand object is reused: PrepareCommand sets it up for each batch command,
            ' and SetValues loads row i before each execution.
            dbCommand.PrepareCommand(command)

            If TraceSQL.Enabled Then
                TraceStopWatch.Restart()
                Trace.WriteLine(dbCommand.CommandTextFormat)
                Trace.WriteLine(String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "Records: {0}", dbCommand.RowCount))
            End If

            Try
                For i = 0 To dbCommand.RowCount - 1
                    dbCommand.SetValues(command, i)
                    command.ExecuteNonQuery()
                    ' Progress is traced every 1000 rows, e.g. at rows 1000 and 2000, not at row
                    ' 0.
                    If TraceSQL.Enabled AndAlso i > 0 AndAlso (i Mod 1000) = 0 Then
                        Trace.WriteLine(String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "Records: {0,-5} Elapsed time: {1} ms", i, TraceStopWatch.ElapsedMilliseconds))
                    End If
                Next
            Finally
                If TraceSQL.Enabled Then
                    TraceStopWatch.Stop()
                    Trace.WriteLine(String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "Total execution time: {0} ms", TraceStopWatch.ElapsedMilliseconds))
                End If
            End Try

        Next dbCommand
    End Sub

    Private Shared Sub ExecuteCommands(Of T)(
      provider As DbProvider,
      command As Global.System.Data.Common.DbCommand,
      commands As Global.System.Collections.Generic.IList(Of DbExecuteCommand),
      processor As DbDataReaderProcessor(Of T), ByRef context As T,
      myInfoMessageHandler As DbInfoMessageHandler
    )
        If commands Is Nothing Then Return
        If commands.Count = 0 Then Return
        Dim prevTime As Long
        prevTime = 0

        If TraceSQL.Enabled Then
            TraceStopWatch.Restart()
        End If

        Dim i As Integer
        Dim ret As Object
        Try
            For i = 0 To commands.Count - 1
                ' Internal commands are never sent to the server; their text goes only to the info
                ' message handler, and they are dropped when there is none.
                If commands(i).IsInternal Then
                    If myInfoMessageHandler IsNot Nothing Then
                        myInfoMessageHandler.InternalInfoMessageHandler(commands(i).CommandText)
                    End If
                Else
                    command.CommandText = commands(i).CommandText
                    Select Case provider.Server.ServerType
                        Case DbServerType.Oracle
                            ' Oracle commands can't be analyzed to identify command which doesn't return any data
                            PrepareOracleCommand(command)
                    End Select
                    If TraceSQL.Enabled Then
                        Trace.WriteLine(commands(i).CommandText)
                    End If
                    ' -1 stays for reader commands, so the trace line shows no row count for them.
                    ret = -1
                    Try
                        If commands(i).IsNonQuery Then
                            ret = command.ExecuteNonQuery()
                        Else
                            ' Without a processor the reader is opened and closed unread, so a
                            ' statement that returns rows is still executed.
                            If processor Is Nothing Then
                                ' command doesn't return any data, but doesn't identified in its analysis
                                Using dr As Global.System.Data.Common.DbDataReader = command.ExecuteReader()
                                End Using
                            Else
                                ' command returns data; let process that data
                                Using dr As Global.System.Data.Common.DbDataReader = command.ExecuteReader()
                                    processor(dr, context)
                                End Using
                            End If
                        End If
                    Catch ex As Exception
                        ' Without a transaction a failing command is reported as an info message
                        ' and the script continues. Inside a transaction it aborts the script,
                        ' unless the command holds only comments.
                        If Not UseTransaction Then
                            If myInfoMessageHandler IsNot Nothing Then
                                myInfoMessageHandler.InternalInfoMessageHandler(ex.Message)
                            End If
                        Else
                            If Not IsCommentOnlyCommand(commands(i).CommandText) Then
                                Throw
                            End If
                        End If
                    End Try
                    ' measure performance
                    If TraceSQL.Enabled Then
                        Trace.WriteLine(String.Format(
                           Global.System.Globalization.CultureInfo.InvariantCulture,
                           "{0} ms{1}",
                           TraceStopWatch.ElapsedMilliseconds - prevTime,
                           If(ret IsNot Nothing AndAlso Not TypeOf ret Is String AndAlso ret.ToString() <> "-1", " - " & ret.ToString() & " rows affected", "")
                        ))
                        prevTime = TraceStopWatch.ElapsedMilliseconds
                    End If
                End If
            Next

        Finally
            If TraceSQL.Enabled Then
                TraceStopWatch.Stop()
                Trace.WriteLine(String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, "Total execution time: {0} ms", TraceStopWatch.ElapsedMilliseconds))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Parameters are cleared for every Oracle command, so none carry over from the previous
    ''' command in the script.
    ''' </summary>
    Friend Shared Sub PrepareOracleCommand(command As Global.System.Data.Common.DbCommand)
        If command Is Nothing Then Return

        command.Parameters.Clear()

        ' Only anonymous blocks starting with BEGIN get an output parameter; all other statements
        ' run with no parameters.
        If Not command.CommandText.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) Then Return

        'BEGIN
        '  :ret := some_function(2, 3);
        'END;
        ' name a parameter Out parameter
        Dim outParameterName As String = GetOracleOutParameter(command.CommandText)
        If String.IsNullOrEmpty(outParameterName) Then Return

        Dim parameter As Global.System.Data.Common.DbParameter
        parameter = command.CreateParameter()
        parameter.ParameterName = outParameterName
        parameter.Direction = Global.System.Data.ParameterDirection.Output
        parameter.DbType = Global.System.Data.DbType.[Object]
        Try
            ' OracleDbType.RefCursor = 121
            CallByName(parameter, "OracleDbType", CallType.Set, 121)
        Catch ex As Exception
            ' possible problem with OracleDbType.RefCursor for older Oracle version (before 9i ?)
        End Try
        command.Parameters.Add(parameter)
    End Sub

    Private Shared Function GetOracleOutParameter(commandText As String) As String
        'BEGIN
        '  :ret := some_function(2, 3);
        'END;
        If String.IsNullOrEmpty(commandText) Then Return Nothing
        Dim i As Integer

        ' The first ":" starts the name, which ends at the first ")", space or ";". For example
        ' "BEGIN :ret := f(2, 3); END;" gives ":ret". With no terminator, the rest of the text is
        ' returned.
        i = commandText.IndexOf(":"c)
        If i < 0 Then Return Nothing
        Dim result As String
        result = commandText.Substring(i)
        '  :ret := 
        i = result.IndexOfAny(New Char() {")"c, " "c, ";"c})
        If i > 0 Then
            result = result.Substring(0, i)
            '  :ret
        End If
        Return result
    End Function

    Private Shared Function IsCommentOnlyCommand(commandText As String) As Boolean
        ' Every non-empty line must start with "--" at its first character; a line with leading
        ' spaces counts as code. Text with no lines counts as comment-only.
        For Each comment As String In commandText.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            If Not comment.StartsWith("--", StringComparison.[Ordinal]) Then Return False
        Next

        Return True
    End Function
#End Region ' Main functions for execution of SQL commands


#Region " Process various exceptions "

    ''' <summary>
    ''' Raw process of exceptions
    ''' </summary>
    ''' <param name="ex">Exception after execution of SQL statement</param>
    ''' <remarks>LastExecuteStatus is checked after return from this function to execute appropriate action
    ''' -- such as SqlError - new SQL error, ConnectionString - new changes in FactoryOptions, etc.
    ''' </remarks>
    Private Shared Sub ProcessException(ex As Exception, provider As DbProvider, IsConnectionOpening As Boolean)
        ' The default status is GeneralError; the recognised but unclassified exception types
        ' below keep it, and only unrecognised types become UnhandledException.
        DbLastExecuteStatus.LastMessage = ex.Message
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
        If TypeOf ex Is Global.System.Data.SqlClient.SqlException Then
            With DirectCast(ex, Global.System.Data.SqlClient.SqlException)
                DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, .Number, .Message, IsConnectionOpening)
            End With
        ElseIf TypeOf ex Is Global.System.Data.OleDb.OleDbException Then
            With DirectCast(ex, Global.System.Data.OleDb.OleDbException)
                If .Errors.Count = 0 Then
                    DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, .ErrorCode, .Message, IsConnectionOpening)
                Else
                    ' For OLE DB the first error's NativeError is used, falling back to the
                    ' exception's ErrorCode when that is 0.
                    DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, If(.Errors(0).NativeError = 0, .ErrorCode, .Errors(0).NativeError), .Errors(0).Message, IsConnectionOpening)
                End If
            End With
        ElseIf TypeOf ex Is Global.System.Data.Odbc.OdbcException Then
            With DirectCast(ex, Global.System.Data.Odbc.OdbcException)
                If .Errors.Count > 0 Then
                    ' For ODBC the last error in the collection decides both the status and the
                    ' message.
                    DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, .Errors(.Errors.Count - 1).NativeError, .Message, IsConnectionOpening)
                    DbLastExecuteStatus.LastMessage = .Errors(.Errors.Count - 1).Message
                Else
                    DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, .ErrorCode, .Message, IsConnectionOpening)
                End If
            End With
        ElseIf TypeOf ex Is Global.System.Data.Common.DbException Then
            ' Provider exception types are matched by name and read through late binding, so the
            ' MySQL, NuoDB and DB2 assemblies are not referenced at compile time.
            Select Case ex.[GetType]().ToString()
                Case "MySql.Data.MySqlClient.MySqlException"
                    Dim ex2Number As Integer = CInt(CallByName(ex, "Number", CallType.Get))
                    Dim ex2Message As String = ex.Message
                    DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, ex2Number, ex2Message, IsConnectionOpening)
                Case "NuoDb.Data.Client.NuoDbSqlException"
                    Dim ex2Code As Object = CallByName(ex, "Code", CallType.Get)
                    Dim ex2Number As Integer = 0
                    If Not ex2Code Is Nothing Then ex2Number = CInt(CallByName(ex2Code, "Code", CallType.Get))
                    DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, ex2Number, ex.Message, IsConnectionOpening)
                Case "IBM.Data.DB2.DB2Exception"
                    With DirectCast(ex, Global.System.Data.Common.DbException)
                        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, .ErrorCode, .Message, IsConnectionOpening)
                    End With
                Case Else
                    With DirectCast(ex, Global.System.Data.Common.DbException)
                        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, .ErrorCode, .Message, IsConnectionOpening)
                    End With
            End Select
        ElseIf ex.[GetType]().ToString().StartsWith("System.Data.SqlServerCe.SqlCeException", StringComparison.OrdinalIgnoreCase) Then
            ' System.Data.SqlServerCe.SqlCeException (0x80004005): 
            '    Cannot open database "TestSqlCeNet.sdf" requested by the login. The login failed.
            ' System.Data.SqlServerCe.SqlCeException (0x80040E37): The database name 'TestSqlCeNet.sdf' is not valid.
            Dim number As Integer = CInt(CallByName(ex, "NativeError", CallType.Get))
            Dim message As String = ex.Message
            DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, number, message, IsConnectionOpening)
        ElseIf TypeOf ex Is Global.System.Net.Sockets.SocketException Then
            ' A socket failure means the host could not be reached, whatever the provider.
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.ServerNotFound

        ElseIf TypeOf ex Is Global.System.ArgumentException Then
            ' An ArgumentException while opening points to a malformed connection string; at other
            ' times it stays GeneralError.
            If IsConnectionOpening Then
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
            End If
        ElseIf TypeOf ex Is Global.System.InvalidCastException Then
        ElseIf TypeOf ex Is Global.System.InvalidOperationException Then
        ElseIf TypeOf ex Is UnsupportedDbFeaturesException Then
        ElseIf TypeOf ex Is Global.System.SystemException Then
        ElseIf TypeOf ex Is Global.System.AccessViolationException Then
        ElseIf TypeOf ex Is Global.System.IO.FileNotFoundException Then
        Else
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException
        End If
    End Sub

    Private Shared Function GetExecuteStatus(providerType As DbProviderType, errorCode As Integer, message As String, IsConnectionOpening As Boolean) As DbExecuteStatus
        Dim oraCode As String
        Select Case providerType
            Case DbProviderType.SqlServerNet, DbProviderType.SqlServerOleDb,
              DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11,
              DbProviderType.SqlServerOdbc, DbProviderType.SqlServerOdbc10,
              DbProviderType.SqlServerOdbc11
                Select Case errorCode
                    Case 53, 2, 17
                        ' SqlException.Number	53 - 2 - 17	int
                        ' A network-related or instance-specific error occurred while establishing a connection to SQL Server. 
                        ' The server was not found or was not accessible. 
                        Return DbExecuteStatus.ServerNotFound
                    Case 4060
                        ' Cannot open database requested by the login. Login fails
                        Return DbExecuteStatus.DatabaseNotFound
                    Case 18456, 184569
                        ' Login failed for user.
                        Return DbExecuteStatus.LoginNotFound
                    Case -2146232009
                        ' Login failed for user. Reason: Failed to open the database
                        ' configured in the login object while revalidating the login.
                        Return DbExecuteStatus.LoginNotFound
                    Case -2146893019
                        ' Encryption is requested (Encrypted=True/Yes), but the server is not configured to support encryption.
                        Return DbExecuteStatus.EncryptionNotSupported
                    Case -2146762481	'-2146762481 (0x800B010F): 
                        ' Cannot validate certificate presented by the server; a connection with integrated security was refused.
                        ' Connection to the server should be open with TrustServerCertificate=True
                        ' or Integrated Security=False (Please check that Kerberos initiator is configured on the local machine).
                        Return DbExecuteStatus.CertificateNotTrusted
                    Case 229
                        ' The SELECT permission was denied on the object.
                        Return DbExecuteStatus.NoPermission
                End Select '(errorCode)
            Case DbProviderType.SqlServerCeNet, DbProviderType.SqlServerCeOleDb
                '   https://msdn.microsoft.com/en-us/library/ms171879(v=sql.110).aspx
                Select Case errorCode
                    Case 25046, -2147467259
                        ' The database does not exist. Verify the name of the database and the path.
                        Return DbExecuteStatus.DatabaseNotFound
                    Case 25028, -2147217843
                        ' An error occurred while making the database available. [Internal Provider Message: The database was opened in shared read mode, 
                        '   but no mode was specified in the connection string.]
                        Return DbExecuteStatus.LoginNotFound
                    Case 28609
                        ' The login failed due to an incorrect password. The Password attribute of the connection string is invalid.
                        ' OR
                        ' The password parameter value is too long.   The maximum length is 40 characters.
                        Return DbExecuteStatus.BadConnectionString
                End Select '(errorCode)
            Case DbProviderType.OracleNet, DbProviderType.OracleOleDb,
              DbProviderType.OracleOleDbMS, DbProviderType.OracleOdbc,
              DbProviderType.OracleOdbcMS
                ' The code is the 9 characters starting at "ORA-", e.g. "ORA-12154". Messages
                ' shorter than 10 characters count as SQL errors.
                If message.Length < 10 Then Return DbExecuteStatus.SqlError
                '  "ORA-12154: TNS: could not resolve the connect identifier specified"
                oraCode = String.Empty
                If message.IndexOf("ORA-", StringComparison.[Ordinal]) >= 0 Then
                    oraCode = message.Substring(message.IndexOf("ORA-", StringComparison.[Ordinal]), 9)
                End If
                Select Case oraCode
                    Case "ORA-12154"
                        '(TNS:could not resolve the connect identifier specified)
                        ' Solution: The connection identifier must match a connect- 
                        ' identifier alias in the TNSNAMES.ORA file or a Net- 
                        ' service name in a name service.
                        If providerType = DbProviderType.OracleOleDb Then
                            ' The path of the running program containing "(" is reported
                            ' separately, because the same Oracle error code otherwise means
                            ' server not found.
                            If (Not (ExecutablePath Is Nothing)) AndAlso ExecutablePath.Contains("(") Then
                                Return DbExecuteStatus.BracketsNotSupported
                            End If
                        End If
                        Return DbExecuteStatus.ServerNotFound
                    Case "ORA-06413"
                        '(Connection not open)
                        ' Solution: Check for application errors.
                        If providerType = DbProviderType.OracleOleDbMS Then
                            If (Not (ExecutablePath Is Nothing)) AndAlso ExecutablePath.Contains("(") Then
                                Return DbExecuteStatus.BracketsNotSupported
                            End If
                        End If
                        Return DbExecuteStatus.ServerNotFound
                    Case "ORA-12504", "ORA-12514"
                        '(TNS:listener was not given the SERVICE_NAME in CONNECT_DATA)
                        ' AND
                        '(TNS:listener does not currently know of service)
                        Return DbExecuteStatus.DatabaseNotFound
                    Case "ORA-01017"
                        ' invalid username/password; logon denied
                        Return DbExecuteStatus.LoginNotFound
                    Case "ORA-01005"
                        ' null password given; logon denied
                        Return DbExecuteStatus.LoginNotFound
                    Case "ORA-28009"
                        ' connection as SYS should be as SYSDBA or SYSOPER
                        Return DbExecuteStatus.SysNotSupported
                End Select '(oraCode)
            Case DbProviderType.DB2OleDb
                Select Case errorCode
                    Case -1336
                        ' Specified driver could not be loaded due to system error 126.
                        Return DbExecuteStatus.ServerNotFound
                    Case -30061
                        ' SQL30061N  The database cannot be found.
                        Return DbExecuteStatus.DatabaseNotFound
                    Case -30082
                        ' A connection to or activation of database cannot be made because of 
                        ' AUTHENTICATION TYPE DATA.
                        Return DbExecuteStatus.LoginNotFound
                    Case -119
                        ' SQL0119N  An expression was specified when a predicate expression was expected.
                        Return DbExecuteStatus.SqlError
                End Select '(errorCode)
            Case DbProviderType.DB2Net, DbProviderType.DB2Odbc
                If message.Contains("SQL1336N") Then Return DbExecuteStatus.ServerNotFound
                If message.Contains("SQL30061N") Then Return DbExecuteStatus.DatabaseNotFound
                If message.Contains("SQL30082N") Then Return DbExecuteStatus.LoginNotFound
                If message.Contains("SQL0119N") Then Return DbExecuteStatus.SqlError
            Case DbProviderType.DB2OleDbMS
                Select Case errorCode
                    Case 10057     ' "The necessary DB2 server not running"
                        Return DbExecuteStatus.ServerNotFound
                    Case -360      ' User id/password invalid
                        Return DbExecuteStatus.DatabaseNotFound
                    Case -1000      ' Userid / password combination unknown
                        Return DbExecuteStatus.LoginNotFound
                End Select '(errorCode)
            Case DbProviderType.MySqlNet, DbProviderType.MySqlOleDb,
              DbProviderType.MySqlOdbc
                Select Case errorCode
                    Case 2005, 2017
                        ' ERROR 2005 (HY000): Unknown MySQL server host
                        ' ERROR 2017 (HY000): Can't connect to MySQL server
                        Return DbExecuteStatus.ServerNotFound
                    Case 1049
                        ' ERROR 1049 (42000): Unknown database
                        Return DbExecuteStatus.DatabaseNotFound
                    Case 1045
                        ' ERROR 1045 (28000): Access denied for user (Using password: YES)
                        Return DbExecuteStatus.LoginNotFound
                End Select

            Case DbProviderType.NuoDbOdbc, DbProviderType.NuoDbNet
                Select Case errorCode
                    Case -13
                        ' [NuoDB][Driver] Connection Rejected.
                        '  - requested access to '...' is denied
                        If message.StartsWith("requested access to", StringComparison.Ordinal) AndAlso message.EndsWith("is denied", StringComparison.Ordinal) Then
                            Return DbExecuteStatus.NoPermission
                        Else
                            Return DbExecuteStatus.LoginNotFound
                        End If
                    Case -50, -49, -41, -4, -2, -1
                        Return DbExecuteStatus.SqlError
                    Case 0
                        If message.StartsWith("Authentication failed for database", StringComparison.Ordinal) Then
                            Return DbExecuteStatus.LoginNotFound
                        ElseIf message.StartsWith("No such database:", StringComparison.Ordinal) Then
                            Return DbExecuteStatus.DatabaseNotFound
                        End If
                End Select
            Case Else
                ' Unlisted provider types throw, and the callers' Catch blocks then classify this
                ' exception.
                Throw New UnsupportedDbFeaturesException(providerType)
        End Select

        ' Codes not matched above mean a bad connection string while opening and an SQL error
        ' during execution.
        If IsConnectionOpening Then
            Return DbExecuteStatus.BadConnectionString
        Else
            Return DbExecuteStatus.SqlError
        End If
    End Function

#End Region


#Region " Process Data functions"

    Public Shared Sub DbDataReaderToDataTable(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        If reader Is Nothing Then Throw New ArgumentNullException("reader")
        ' The context must be a DataTable; its columns are replaced by the reader's names and
        ' types before the rows are loaded.
        If context Is Nothing Then Throw New ArgumentNullException("context")

        Dim resultTable As Global.System.Data.DataTable
        resultTable = DirectCast(CType(context, Object), Global.System.Data.DataTable)

        ' clear previous schema
        resultTable.Columns.Clear()

        ' reader.FillSchema and dataAdapter.FillSchema produce incompatible primary key information,
        ' at least for MySQL, SQLite; so columns are created from the reader's field names and types

        For i As Integer = 0 To reader.FieldCount - 1
            Dim thisColumn As Global.System.Data.DataColumn = New Global.System.Data.DataColumn(reader.GetName(i), reader.GetFieldType(i))
            resultTable.Columns.Add(thisColumn)
        Next ' i


        ' OverwriteChanges sets both the current and the original row values to the loaded data.
        resultTable.Load(reader, Global.System.Data.LoadOption.OverwriteChanges)
    End Sub

    Private Shared Sub DbDataReaderLoadHandler(sender As Object, e As Global.System.Data.FillErrorEventArgs)
        e.[Continue] = True
    End Sub

    Public Shared Sub DbDataReaderByAction(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        Dim handler As Global.System.Action(Of Global.System.Data.IDataReader)
        ' The context must be an Action(Of IDataReader); the action does all reading itself.
        handler = DirectCast(CType(context, Object), Global.System.Action(Of Global.System.Data.IDataReader))
        handler.Invoke(reader)
    End Sub

    Public Shared Sub DbDataReaderToStringBuilder(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        If reader Is Nothing Then Return

        Dim sb As Global.System.Text.StringBuilder
        sb = DirectCast(CType(context, Object), Global.System.Text.StringBuilder)

        Dim sbHeader As Global.System.Text.StringBuilder
        sbHeader = New Global.System.Text.StringBuilder()
        Dim format As Global.System.Collections.Generic.List(Of String)
        format = New Global.System.Collections.Generic.List(Of String)()
        Dim MaxFieldLength As Integer = 10

        Dim SchemaTable As Global.System.Data.DataTable = reader.GetSchemaTable()
        If (SchemaTable IsNot Nothing) Then
            For Each Row As Global.System.Data.DataRow In SchemaTable.Rows
                ' name the columns
                Dim size As Integer = CInt(Row("ColumnSize"))
                Dim ColumnName As String = CStr(Row("ColumnName"))
                Dim dataType As String = If(TypeOf Row("DataType") Is Global.System.Type,
                                            DirectCast(Row("DataType"), Global.System.Type).FullName,
                                            CStr(Row("DataType"))
                )

                ' Width is the larger of ColumnSize and the name length, capped at 10; for example
                ' ColumnSize 50 gives 10 and a 4-character name with ColumnSize 2 gives 4.
                If (ColumnName.Length > size) Then size = ColumnName.Length
                If (size > MaxFieldLength) Then size = MaxFieldLength

                Dim fmt As String
                ' Strings and byte arrays are left-aligned and all other types right-aligned; each
                ' field is followed by one space.
                Select Case (dataType)
                    Case "System.String", "System.Byte[]"
                        fmt = "{0,-" & size.ToString(Global.System.Globalization.CultureInfo.InvariantCulture) & "} "
                    Case Else
                        fmt = "{0," & size.ToString(Global.System.Globalization.CultureInfo.InvariantCulture) & "} "
                End Select
                format.Add(fmt)
                sb.Append(String.Format(Global.System.Globalization.CultureInfo.InvariantCulture, fmt, ColumnName))
                sbHeader.Append("-"c, size)
                sbHeader.Append(" ")
            Next Row

            sb.AppendLine()
            sb.AppendLine(sbHeader.ToString())
        End If

        While reader.Read()

            For i As Integer = 0 To reader.FieldCount - 1
                If (reader.IsDBNull(i)) Then
                    sb.AppendFormat(format(i), "")
                Else
                    Dim obj As Object = reader.GetValue(i)
                    Select Case (obj.[GetType]().ToString())
                        Case "System.Byte[]"
                            ' Byte arrays are shown as hex, e.g. {10, 27} becomes "0x0A1B", before
                            ' truncation to 10 characters.
                            obj = "0x" & Global.System.BitConverter.ToString(DirectCast(obj, Byte())).Replace("-", "")
                    End Select
                    sb.AppendFormat(format(i), Mid(obj.ToString(), 1, MaxFieldLength))
                End If
            Next
            sb.AppendLine()
        End While
    End Sub

    ''' <summary>
    ''' return first column as list of object
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="reader"></param>
    ''' <param name="context"></param>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Friend Shared Sub DbDataReaderToObjectList(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        Dim list As Global.System.Collections.Generic.IList(Of Object)
        list = DirectCast(CType(context, Object), Global.System.Collections.Generic.IList(Of Object))
        While reader.Read()
            ' Null values are skipped, so the list may have fewer items than the reader has rows;
            ' only the first column is read.
            If Not reader.IsDBNull(0) Then
                list.Add(reader.GetValue(0))
            End If
        End While
    End Sub

    ''' <summary>
    ''' return first column as list of string
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="reader"></param>
    ''' <param name="context"></param>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Friend Shared Sub DbDataReaderToStringList(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        Dim list As Global.System.Collections.Generic.IList(Of String)
        list = DirectCast(CType(context, Object), Global.System.Collections.Generic.IList(Of String))
        While reader.Read()
            If Not reader.IsDBNull(0) Then
                list.Add(reader.GetValue(0).ToString())
            End If
        End While
    End Sub

    ''' <summary>
    ''' Convert scalar data to object
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <param name="context">Expected type of the object</param>
    Public Shared Sub DbDataReaderToObject(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        If reader Is Nothing Then
            context = Nothing
        Else
            ' Only the first column of the first row is read; with no rows the context keeps its
            ' prior value. The value must be convertible to T.
            If reader.Read() Then
                context = CType(reader.GetValue(0), T)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Convert data to array of Type(,)
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="reader"></param>
    ''' <param name="context">Array of data; the first row contains names of the columns</param>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Public Shared Sub DbDataReaderToArray(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        If reader Is Nothing Then Return

        Dim result(,) As Object
        Dim colOffset As Integer
        Dim rowOffset As Integer = -1
        Dim MaxRowOffset As Integer

        colOffset = reader.FieldCount
        MaxRowOffset = 1000

        ' The row index is the last dimension because ReDim Preserve can only resize the last
        ' dimension. Row 0 holds the column names; rows grow in steps of 1000.
        ReDim result(colOffset - 1, MaxRowOffset - 1)

        rowOffset += 1

        Dim TimeSpanValue As Global.System.TimeSpan
        Dim min As Global.System.DateTime
        Dim dtValue As Global.System.DateTime
        Dim obj As Object
        ' Add column names
        For i As Integer = 0 To colOffset - 1
            result(i, rowOffset) = reader.GetName(i)
        Next
        ' A DateTime whose date part is 1899-12-30 (the OLE Automation day zero) holds only a time
        ' of day, so it is stored as an OADate fraction of a day, e.g. 06:00 becomes 0.25.
        min = New Global.System.DateTime(1899, 12, 30)

        While reader.Read()

            rowOffset += 1
            If (rowOffset = MaxRowOffset) Then
                MaxRowOffset = MaxRowOffset + 1000
                ReDim Preserve result(colOffset - 1, MaxRowOffset - 1)
            End If

            For i As Integer = 0 To colOffset - 1
                If reader.IsDBNull(i) Then Continue For
                obj = reader.Item(i)
                Select Case (obj.[GetType]().ToString())
                    Case "System.DateTime"
                        dtValue = CDate(obj)
                        If dtValue.Date = min Then
                            result(i, rowOffset) = dtValue.ToOADate()
                        Else
                            result(i, rowOffset) = dtValue
                        End If
                    Case "System.String"
                        result(i, rowOffset) = obj
                    Case "System.TimeSpan"
                        TimeSpanValue = DirectCast(obj, Global.System.TimeSpan)
                        ' Only hours, minutes and seconds are written, so the day part is not
                        ' kept: 1.02:03:04 becomes "02:03:04".
                        result(i, rowOffset) = TimeSpanValue.ToString("hh\:mm\:ss", Global.System.Globalization.CultureInfo.InvariantCulture)
                    Case "System.Guid"
                        result(i, rowOffset) = DirectCast(obj, Global.System.Guid).ToString()
                    Case Else
                        result(i, rowOffset) = obj
                End Select

            Next 'i
        End While

        ' Trim to the rows actually filled: with 3 data rows rowOffset is 3, giving rows 0..3
        ' (header plus data). With no rows only the header row remains.
        ReDim Preserve result(colOffset - 1, rowOffset)

        ' return result array
        context = CType(CType(result, Object), T)
    End Sub

    ''' <summary>
    ''' Convert data to array of Type(,) with a RowNumber as the first column
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="reader"></param>
    ''' <param name="context">Array of data; the first column contains row numbers and the first row contains names of the columns</param>
    ''' <remarks>Database connection is established and closed in this subroutine. It is implicitly opened and closed.</remarks>
    Public Shared Sub DbDataReaderToArrayWithRowNumbers(Of T)(reader As Global.System.Data.IDataReader, ByRef context As T)
        If reader Is Nothing Then Return

        Dim result(,) As Object
        Dim colOffset As Integer
        Dim rowOffset As Integer = -1
        Dim MaxRowOffset As Integer

        colOffset = reader.FieldCount
        MaxRowOffset = 1000

        ReDim result(colOffset, MaxRowOffset - 1)

        rowOffset += 1

        Dim TimeSpanValue As Global.System.TimeSpan
        Dim min As Global.System.DateTime
        Dim dtValue As Global.System.DateTime
        Dim obj As Object
        ' Add column names
        result(0, rowOffset) = "_RowNum"
        For i As Integer = 0 To colOffset - 1
            result(i + 1, rowOffset) = reader.GetName(i)
        Next
        min = New Global.System.DateTime(1899, 12, 30)

        While reader.Read()

            rowOffset += 1
            If (rowOffset = MaxRowOffset) Then
                MaxRowOffset = MaxRowOffset + 1000
                ReDim Preserve result(colOffset, MaxRowOffset - 1)
            End If

            ' Row numbers start at 0 for the first data row, because row 0 of the array is the
            ' header.
            result(0, rowOffset) = rowOffset - 1
            For i As Integer = 0 To colOffset - 1
                Try
                    obj = reader.GetValue(i)
                    If Global.System.DBNull.Value.Equals(obj) Then Continue For
                Catch ex As Exception
                    ' A MySQL conversion failure on one cell leaves that cell Nothing and goes on
                    ' to the next column; any other exception is rethrown.
                    Select Case ex.GetType().ToString()
                        Case "MySql.Data.Types.MySqlConversionException"
                            ' Ad hoc for wrong MySqlDateTime value - use '.GetDateTime'
                            '    1970-01-00 00:00:00
                            Continue For
                    End Select
                    Throw
                End Try
                Select Case (obj.[GetType]().ToString())
                    Case "System.DateTime"
                        dtValue = CDate(obj)
                        If dtValue.Date = min Then
                            result(i + 1, rowOffset) = dtValue.ToOADate()
                        Else
                            result(i + 1, rowOffset) = dtValue
                        End If
                    Case "System.String"
                        result(i + 1, rowOffset) = obj
                    Case "System.TimeSpan"
                        TimeSpanValue = DirectCast(obj, Global.System.TimeSpan)
                        result(i + 1, rowOffset) = TimeSpanValue.ToString("hh\:mm\:ss", Global.System.Globalization.CultureInfo.InvariantCulture)
                    Case "System.Guid"
                        result(i + 1, rowOffset) = DirectCast(obj, Global.System.Guid).ToString()
                    ' Late-bound IsNull and GetDateTime avoid a compile-time reference to the
                    ' MySQL assembly; an invalid zero date is left as Nothing.
                    Case "MySql.Data.Types.MySqlDateTime"
                        ' Ad hoc for wrong MySqlDateTime value - use '.GetDateTime'
                        '    1970-01-00 00:00:00
                        If Not obj.IsNull Then
                            result(i + 1, rowOffset) = obj.GetDateTime()
                        End If
                    Case Else
                        result(i + 1, rowOffset) = obj
                End Select

            Next 'i
        End While

        ReDim Preserve result(colOffset, rowOffset)

        ' return result array
        context = CType(CType(result, Object), T)
    End Sub

#End Region ' Process Data functions

End Class
