' Maps a provider name and/or connection string to a shared DbProvider that records the access
' technology (OLE DB, ODBC, DSN, .NET, web or text), the specific provider and the server kind.
' GetProvider first checks a memo of its last arguments, then a case-insensitive dictionary keyed
' by provider ID. Otherwise it runs ParseConnectionString, which hands the input to one of four
' parsers that fill ByRef outputs, and it stores the new provider under the resulting ID.
' ProviderList rebuilds that same dictionary from the installed-provider list. The built-in
' properties resolve fixed names through GetProvider on first use.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Runtime.CompilerServices

Public NotInheritable Class DbProviders

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Providers Supported "

    Private Const WebDataProviderName As String = "Galtario.Data.Web"
    Private Const TextDataProviderName As String = "Galtario.Data.Text"

    Private Const OracleNetProviderName As String = "Oracle.DataAccess.Client"
    Private Const MySqlProviderName As String = "MySql.Data.MySqlClient"
    Private Const SqlServerCeProviderName As String = "System.Data.SqlServerCe.4.0"
    Private Const NuoDBProviderName As String = "NuoDb.Data.Client"

#End Region

#Region " ConvertAccessInfo "

    ''' <summary>
    ''' A one-entry memo of the last GetProvider arguments and result, compared ordinally and
    ''' case-sensitively before the dictionary is consulted.
    ''' </summary>
    Private Shared LastProviderName As String = Nothing
    Private Shared LastConnectionString As String = Nothing
    Private Shared LastProvider As DbProvider = Nothing
    ''' <summary>
    ''' Cache of every provider created so far, keyed by provider ID with a case-insensitive
    ''' comparer, so "provider=sqloledb" and "Provider=SQLOLEDB" share one entry. ProviderList
    ''' clears and refills it.
    ''' </summary>
    Private Shared _ProviderInfoList As New Dictionary(Of String, DbProvider)(StringComparer.OrdinalIgnoreCase)

    <DebuggerStepThrough()>
    Private Shared Function GetTerm(ByVal s As String, ByVal name As String) As String
        Dim at As Integer = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
        If at < 0 Then Return String.Empty
        ' The remainder is trimmed, so spaces after the "=" are skipped before the first character
        ' is tested for a quote or brace.
        s = s.Substring(at + name.Length).Trim
        If String.IsNullOrEmpty(s) Then Return String.Empty
        If s.Substring(0, 1) = """" Then
            If (s.Length = 1) OrElse (s.IndexOf(""""c, 1) < 0) Then Return String.Empty
            ' A quoted value ends at the next quote, so any semicolons inside it are kept;
            ' "Driver=\"SQL Server\";..." yields SQL Server.
            s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
        ElseIf s.Substring(0, 1) = "{" Then
            If (s.Length = 1) OrElse (s.IndexOf("}"c, 1) < 0) Then Return String.Empty
            s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
        ElseIf (s.IndexOf(";"c) >= 0) Then
            s = s.Substring(0, s.IndexOf(";"c)).Trim
        End If
        ' Drops a stray closing quote left on an unquoted value, e.g. SQLOLEDB" becomes SQLOLEDB.
        If s.EndsWith("""", StringComparison.Ordinal) Then
            s = s.Substring(0, s.Length - 1).Trim()
        End If
        Return s
    End Function

    ''' <summary>
    ''' Classifies an OLE DB string by the prefix of its Provider= value. On success providerID
    ''' becomes "Provider=" plus the full value with any version suffix, e.g. "Provider=SQLOLEDB.1".
    ''' </summary>
    Private Shared Sub ParseOleDbString(ByRef providerName As String, ByVal connectionString As String,
                                        ByRef providerID As String, ByRef providerClassType As DbProviderClassType,
                                        ByRef providerType As DbProviderType, ByRef serverType As DbServerType)
        providerName = "System.Data.OleDb"
        providerID = GetTerm(connectionString, "Provider=")
        providerClassType = DbProviderClassType.OleDb

        ' An absent or empty Provider= value still falls through to the prefix step below, giving
        ' providerID "Provider=" with Unknown types.
        If String.IsNullOrEmpty(providerID) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown

        ElseIf providerID.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) Then       ' Microsoft OLE DB Provider for SQL Server.
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb
        ElseIf providerID.StartsWith("SQLNCLI10", StringComparison.OrdinalIgnoreCase) Then     ' Microsoft OLE DB Provider for SQL Server 2008
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb10
        ElseIf providerID.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) Then       ' Microsoft OLE DB Provider for SQL Server 2012 or 2014
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb11
        ElseIf providerID.StartsWith("ORAOLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOleDb
        ElseIf providerID.StartsWith("MSDAORA", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOleDbMS
        ElseIf providerID.StartsWith("IBMDADB2", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2OleDb
        ElseIf providerID.StartsWith("DB2OLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2OleDbMS
        ElseIf providerID.StartsWith("MICROSOFT.SQLSERVER.CE.OLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServerCE
            providerType = DbProviderType.SqlServerCeOleDb
        Else
            ' An unrecognised OLE DB provider yields providerID "" and skips the prefix step.
            providerID = ""
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
            Exit Sub
        End If

        providerID = "Provider=" & providerID
    End Sub

    ''' <summary>
    ''' Classifies an ODBC string by the prefix of its Driver= value, falling back to the driver's
    ''' DLL file name. On success providerID becomes "Driver=" plus the value.
    ''' </summary>
    Private Shared Sub ParseOdbcString(ByRef providerName As String,
                                       ByVal connectionString As String,
                                       ByRef providerID As String,
                                       ByRef providerClassType As DbProviderClassType,
                                       ByRef providerType As DbProviderType, ByRef serverType As DbServerType)
        providerName = "System.Data.Odbc"
        providerID = GetTerm(connectionString, "Driver=")
        providerClassType = DbProviderClassType.Odbc

        If String.IsNullOrEmpty(providerID) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown

        ElseIf providerID.StartsWith("SQL SERVER NATIVE CLIENT 10", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc10
        ElseIf providerID.StartsWith("SQL SERVER NATIVE CLIENT", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc11
        ElseIf providerID.StartsWith("SQL SERVER", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc
        ElseIf providerID.StartsWith("MICROSOFT ODBC FOR ORACLE", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOdbcMS
        ElseIf providerID.StartsWith("IBM DB2 ODBC DRIVER", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2Odbc
        ElseIf providerID.StartsWith("MySQL ODBC", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.MySql
            providerType = DbProviderType.MySqlOdbc
        ElseIf providerID.StartsWith("MariaDB ODBC", StringComparison.OrdinalIgnoreCase) Then
            ' MariaDB and NuoDB drivers keep their "Driver=" ID but get Unknown types, so
            ' ProviderList skips them.
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        ElseIf providerID.StartsWith("NuoDB ODBC", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        Else
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
            ' For driver names not matched above, OdbcTools resolves the installed DLL. Only a
            ' file name containing SQORA32.DLL is accepted, as Oracle ODBC. Any other driver, or
            ' one with no file, gives providerID "".
            Dim driverFile As String = OdbcTools.OdbcDriverFile(providerID)
            If String.IsNullOrEmpty(driverFile) Then
                providerID = ""
                Exit Sub
            End If
            If driverFile.ToUpper(CultureInfo.InvariantCulture).Contains("SQORA32.DLL") Then
                serverType = DbServerType.Oracle
                providerType = DbProviderType.OracleOdbc
            Else
                providerID = ""
                Exit Sub
            End If
        End If

        providerID = "Driver=" & providerID
    End Sub

    ''' <summary>
    ''' Resolves the DSN to its driver name and classifies it by passing "Driver=&lt;name&gt;" to
    ''' ParseOdbcString. It then replaces the ID with "DSN=&lt;dsn&gt;" and the class type with Dsn,
    ''' whether or not the driver was found.
    ''' </summary>
    Private Shared Sub ParseDsnString(ByRef providerName As String, ByVal connectionString As String,
                                      ByRef providerID As String, ByRef providerClassType As DbProviderClassType,
                                      ByRef providerType As DbProviderType, ByRef serverType As DbServerType)
        Dim driverName As String
        Dim dsn As String = GetTerm(connectionString, "DSN=")
        driverName = OdbcTools.DsnDriver(dsn)
        If String.IsNullOrEmpty(driverName) Then
            ' With no driver for the DSN, providerClassType and providerID are left for the two
            ' lines after the If to set.
            providerName = "System.Data.Odbc"
            providerType = DbProviderType.Unknown
            serverType = DbServerType.Unknown
        Else
            ParseOdbcString(providerName, "Driver=" & driverName, providerID, providerClassType, providerType, serverType)
        End If
        providerID = "DSN=" & dsn
        providerClassType = DbProviderClassType.Dsn
    End Sub

    ''' <summary>
    ''' Matches either an explicit providerName or the provider name appearing anywhere in the
    ''' connection string. The first matching branch, in the order written, wins. providerID ends up
    ''' equal to the resulting providerName.
    ''' </summary>
    Private Shared Sub ParseNetString(ByRef providerName As String, ByVal connectionString As String,
                                      ByRef providerID As String, ByRef providerClassType As DbProviderClassType,
                                      ByRef providerType As DbProviderType, ByRef serverType As DbServerType)
        ' Null inputs become "" so the StartsWith and IndexOf calls below cannot be made on
        ' Nothing.
        If String.IsNullOrEmpty(providerName) Then providerName = ""
        If String.IsNullOrEmpty(connectionString) Then connectionString = ""

        If String.Equals(providerName, "System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = "System.Data.SqlClient"
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerNet
            serverType = DbServerType.SqlServer

        ElseIf String.Equals(providerName, MySqlProviderName, StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf(MySqlProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = MySqlProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.MySqlNet
            serverType = DbServerType.MySql

        ElseIf String.Equals(providerName, OracleNetProviderName, StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf(OracleNetProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = OracleNetProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.OracleNet
            serverType = DbServerType.Oracle

        ElseIf providerName.StartsWith("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) Then   ' IBM Data Client
            providerName = providerName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.DB2Net
            serverType = DbServerType.DB2

        ElseIf connectionString.IndexOf("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) >= 0 Then
            ' Takes the text from the match to the end of the string. The semicolon cut below then
            ' trims it, e.g. "IBM.Data.DB2.9.7;Database=x" becomes "IBM.Data.DB2.9.7".
            providerName = connectionString.Substring(connectionString.IndexOf("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.DB2Net
            serverType = DbServerType.DB2

        ElseIf providerName.StartsWith("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase) Then
            providerName = providerName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerCeNet
            serverType = DbServerType.SqlServerCE

        ElseIf connectionString.IndexOf("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = connectionString.Substring(connectionString.IndexOf("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerCeNet
            serverType = DbServerType.SqlServerCE

        ElseIf String.Equals(providerName, WebDataProviderName, StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf(WebDataProviderName, StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse String.Equals(providerName, "Galtario.Data.OData", StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf("Galtario.Data.OData", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = WebDataProviderName
            providerClassType = DbProviderClassType.Web
            providerType = DbProviderType.GaltarioWeb
            serverType = DbServerType.OData

        ElseIf String.Equals(providerName, TextDataProviderName, StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf(TextDataProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = TextDataProviderName
            providerClassType = DbProviderClassType.Text
            providerType = DbProviderType.GaltarioText
            serverType = DbServerType.Text

        ElseIf String.Equals(providerName, NuoDBProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(NuoDBProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = NuoDBProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.NuoDbNet
            serverType = DbServerType.NuoDB

        Else
            ' No match gives providerName and providerID "" with the Net class, so all
            ' unrecognised .NET input shares the cache key "".
            providerName = ""
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.Unknown
            serverType = DbServerType.Unknown
        End If

        If providerName.IndexOf(";"c) > 0 Then
            providerName = providerName.Substring(0, providerName.IndexOf(";"c))
        End If

        providerID = providerName
    End Sub

    ''' <summary>
    ''' Chooses a parser by the connection string's shape. OLE DB markers are tested first, then
    ''' DSN=, then ODBC markers, and anything else is treated as a .NET provider name.
    ''' </summary>
    Private Shared Sub ParseConnectionString(ByRef providerName As String, ByVal connectionString As String, ByRef providerID As String, ByRef providerClassType As DbProviderClassType, ByRef providerType As DbProviderType, ByRef serverType As DbServerType)

        If String.IsNullOrEmpty(connectionString) Then
            ' An empty connection string can only be resolved from providerName, which is the .NET
            ' parser's job.
            ParseNetString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
            Exit Sub
        End If

        ' Examples: Provider=SQLOLEDB.4;
        '           Microsoft OLE DB Provider for SQL Server = "SQLOLEDB"
        '           Oracle Provider for OLE DB = "ORAOLEDB.Oracle"
        '           Microsoft OLE DB Provider for Oracle = "MSDAORA"
        If String.Equals(providerName, "System.Data.OleDb", StringComparison.OrdinalIgnoreCase) OrElse connectionString.IndexOf(";Provider=", StringComparison.OrdinalIgnoreCase) >= 0 _
        OrElse connectionString.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) OrElse connectionString.StartsWith("OLEDB;", StringComparison.OrdinalIgnoreCase) Then
            ParseOleDbString(providerName, connectionString, providerID, providerClassType, providerType, serverType)

        ElseIf connectionString.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0 Then
            ParseDsnString(providerName, connectionString, providerID, providerClassType, providerType, serverType)

        ElseIf String.Equals(providerName, "System.Data.Odbc", StringComparison.OrdinalIgnoreCase) OrElse connectionString.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0 OrElse connectionString.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then
            ParseOdbcString(providerName, connectionString, providerID, providerClassType, providerType, serverType)

        Else
            ' SqlClient SqlServerCeClient OracleClient MySqlClient 
            ParseNetString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload for callers that pass only a connection string or a provider name in
    ''' its place, as the built-in properties do.
    ''' </summary>
    Public Shared Function GetProvider(ByVal connectionString As String) As DbProvider
        Return GetProvider(Nothing, connectionString)
    End Function

    ''' <summary>
    ''' With both inputs empty it returns the shared NotInitializedProvider without touching the
    ''' cache.
    ''' </summary>
    Public Shared Function GetProvider(ByVal providerName As String, ByVal connectionString As String) As DbProvider
        If String.IsNullOrEmpty(connectionString) AndAlso String.IsNullOrEmpty(providerName) Then
            If DbServerFactory.TraceProvider.Enabled Then Trace.WriteLine("DbProviderFactory.GetProvider called with Nothing")
            Return NotInitializedProvider
        End If

        ' Repeated calls with identical arguments return the memo directly. The comparison is
        ' case-sensitive, so a change of case falls through to the case-insensitive dictionary.
        If (Not LastProvider Is Nothing) AndAlso String.Equals(LastConnectionString, connectionString, StringComparison.Ordinal) AndAlso String.Equals(LastProviderName, providerName, StringComparison.Ordinal) Then Return LastProvider
        LastProviderName = providerName
        LastConnectionString = connectionString

        ' A connection string equal to a cached ID, such as "System.Data.SqlClient" or
        ' "Provider=SQLOLEDB", is found here without parsing. A provider name alone goes to the
        ' parser.
        If Not String.IsNullOrEmpty(connectionString) AndAlso _ProviderInfoList.TryGetValue(connectionString, LastProvider) Then
            Return LastProvider
        End If

        Dim providerClassType As DbProviderClassType
        Dim providerID As String = Nothing
        Dim providerType As DbProviderType
        Dim serverType As DbServerType

        ' The parsers may rewrite providerName. The normalised name, not the caller's, is what the
        ' new DbProvider receives.
        ParseConnectionString(providerName, connectionString, providerID, providerClassType, providerType, serverType)

        ' Different inputs that normalise to one ID share an instance. For example,
        ' "Provider=SQLOLEDB" and "Data Source=x;Provider=SQLOLEDB" both map to
        ' "Provider=SQLOLEDB".
        If _ProviderInfoList.TryGetValue(providerID, LastProvider) Then
            Return LastProvider
        End If

        LastProvider = New DbProvider(providerName, providerID, providerClassType, providerType, serverType)
        _ProviderInfoList.Add(providerID, LastProvider)

        Return LastProvider
    End Function

#End Region


#Region " ProviderList "

    ''' <summary>
    ''' Set on the first call, so later calls return the cached values without reloading.
    ''' </summary>
    Private Shared _ProvidersLoaded As Boolean = False

    Public Shared Function ProviderList() As IList(Of DbProvider)
        If _ProvidersLoaded Then Return _ProviderInfoList.Values.ToList

        _ProvidersLoaded = True
        ' Clearing drops providers that GetProvider added earlier. Later calls rebuild them as new
        ' instances, while the built-in properties keep any instances they already hold.
        _ProviderInfoList.Clear()

        ' Each pair holds a provider name or connection string as Key and a description as Value.
        ' The list is appended to below, so it must accept Add.
        Dim providers As IList(Of KeyValuePair(Of String, String)) = DbProviderList.GetProviders
        Dim webDataNotFound As Boolean = True
        Dim textDataNotFound As Boolean = True
        For Each kvp As KeyValuePair(Of String, String) In providers
            ' ElseIf stops one entry from counting for both checks. Each flag is only cleared by
            ' an entry whose key starts with its own provider name.
            If webDataNotFound AndAlso kvp.Key.StartsWith(WebDataProviderName, StringComparison.OrdinalIgnoreCase) Then
                webDataNotFound = False
            ElseIf textDataNotFound AndAlso kvp.Key.StartsWith(TextDataProviderName, StringComparison.OrdinalIgnoreCase) Then
                textDataNotFound = False
            End If
        Next kvp
        ' The web and text providers are always listed, even when the installed list lacks them.
        If webDataNotFound Then providers.Add(New KeyValuePair(Of String, String)(WebDataProviderName, "Galtario Web Data Provider"))
        If textDataNotFound Then providers.Add(New KeyValuePair(Of String, String)(TextDataProviderName, "Galtario Text Data Provider"))

        Dim providerName As String = Nothing
        Dim providerClassType As DbProviderClassType
        Dim providerID As String = Nothing
        Dim providerType As DbProviderType
        Dim serverType As DbServerType
        Dim provider As DbProvider = Nothing

        Dim dic As New Dictionary(Of DbProviderType, DbProvider)
        ' Each key is parsed as if it were a connection string. Entries with an Unknown server
        ' type are skipped, so MariaDB, NuoDB ODBC and unmatched entries never enter the list.
        For Each kvp As KeyValuePair(Of String, String) In providers
            If Not _ProviderInfoList.TryGetValue(kvp.Key, provider) Then
                providerName = Nothing
                ParseConnectionString(providerName, kvp.Key, providerID, providerClassType, providerType, serverType)

                If serverType = DbServerType.Unknown Then
                    Continue For
                End If

                provider = New DbProvider(providerName, providerID, providerClassType, providerType, serverType)
                ' The indexer is used instead of Add, so two keys that normalise to the same ID
                ' overwrite, not throw.
                _ProviderInfoList(providerID) = provider
            End If
            ' dic keeps one provider per provider type, the last listed, for the Oracle checks
            ' that follow.
            dic(providerType) = provider
            provider.Description = kvp.Value
            provider.Installed = True
        Next kvp

        ' The Microsoft Oracle OLE DB provider counts as installed only if the Oracle OLE DB
        ' provider is also present. The same rule holds for ODBC below.
        If Not dic.ContainsKey(DbProviderType.OracleOleDb) AndAlso dic.TryGetValue(DbProviderType.OracleOleDbMS, provider) Then
            provider.Installed = False
        End If
        If Not dic.ContainsKey(DbProviderType.OracleOdbc) AndAlso dic.TryGetValue(DbProviderType.OracleOdbcMS, provider) Then
            provider.Installed = False
        End If

        For Each provider In _ProviderInfoList.Values
            If provider.ProviderClassType = DbProviderClassType.OleDb Then
                ' Versioned OLE DB IDs are linked to their versionless form when that form is also
                ' listed. For example, "Provider=SQLOLEDB.1" gets ProviderGenericID
                ' "Provider=SQLOLEDB" and is hidden from the connection wizard. Only ".1" and ".2"
                ' suffixes are checked.
                If provider.ProviderID.EndsWith(".1", StringComparison.Ordinal) OrElse provider.ProviderID.EndsWith(".2", StringComparison.Ordinal) Then
                    Dim s As String = provider.ProviderID.Substring(0, provider.ProviderID.Length - 2)
                    If _ProviderInfoList.ContainsKey(s) Then
                        provider.ProviderGenericID = s
                        provider.ShowInConnectionWizard = False
                    End If
                End If
            End If
        Next provider

        Return _ProviderInfoList.Values.ToList
    End Function

#End Region

#Region " Built-In Providers "

    ''' <summary>
    ''' Backing fields for the properties below. Each stays Nothing until its property is first
    ''' read.
    ''' </summary>
    Private Shared _SqlServerOleDbProvider As DbProvider
    Private Shared _SqlServerNetProvider As DbProvider
    Private Shared _SqlServerCeNetProvider As DbProvider
    Private Shared _WebProvider As DbProvider
    Private Shared _TextProvider As DbProvider
    Private Shared _NotInitializedProvider As DbProvider

    Public Shared ReadOnly Property SqlServerOleDbProvider As DbProvider
        Get
            ' "Provider=SQLOLEDB" starts with "Provider=", so it goes through the OLE DB parser
            ' and resolves to the ID "Provider=SQLOLEDB".
            If _SqlServerOleDbProvider Is Nothing Then _SqlServerOleDbProvider = GetProvider("Provider=SQLOLEDB")
            Return _SqlServerOleDbProvider
        End Get
    End Property


    Public Shared ReadOnly Property SqlServerNetProvider As DbProvider
        Get
            ' The name is passed as the connection string. The parser finds
            ' "System.Data.SqlClient" by substring and returns the SqlServerNet provider.
            If _SqlServerNetProvider Is Nothing Then _SqlServerNetProvider = GetProvider("System.Data.SqlClient")
            Return _SqlServerNetProvider
        End Get
    End Property

    Public Shared ReadOnly Property SqlServerCeNetProvider As DbProvider
        Get
            ' The full "System.Data.SqlServerCe.4.0" name is kept as both provider name and ID,
            ' because the CE branch preserves version suffixes.
            If _SqlServerCeNetProvider Is Nothing Then _SqlServerCeNetProvider = GetProvider(SqlServerCeProviderName)
            Return _SqlServerCeNetProvider
        End Get
    End Property

    Public Shared ReadOnly Property WebProvider As DbProvider
        Get
            ' Goes through GetProvider, so the instance is the one held in the dictionary at first
            ' access.
            If _WebProvider Is Nothing Then _WebProvider = GetProvider(WebDataProviderName)
            Return _WebProvider
        End Get
    End Property

    Public Shared ReadOnly Property TextProvider As DbProvider
        Get
            ' Resolved like the web provider, through the text branch of the .NET parser.
            If _TextProvider Is Nothing Then _TextProvider = GetProvider(TextDataProviderName)
            Return _TextProvider
        End Get
    End Property

    Public Shared ReadOnly Property NotInitializedProvider As DbProvider
        Get
            ' Built directly, not through GetProvider, so it never enters the dictionary, and
            ' ProviderList neither lists nor clears it.
            If _NotInitializedProvider Is Nothing Then _NotInitializedProvider = New DbProvider(String.Empty, String.Empty, DbProviderClassType.NotInitialized, DbProviderType.NotInitialized, DbServerType.NotInitialized)
            Return _NotInitializedProvider
        End Get
    End Property

#End Region

End Class
