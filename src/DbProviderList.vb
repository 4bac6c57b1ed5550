Imports Microsoft.Win32

Friend NotInheritable Class DbProviderList
    ' Prevents instantiation; all members are shared.
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns pairs of (connection-string prefix or invariant name, display name), in this order:
    ''' .NET providers, OLE DB providers, ODBC drivers, System DSNs, User DSNs. Duplicates are not
    ''' removed.
    ''' </summary>
    Friend Shared Function GetProviders() As IList(Of KeyValuePair(Of String, String))
        ' providers that are well known to work with this library. (Invariant Name, Name)
        Dim results As New List(Of KeyValuePair(Of String, String))

        ' enumerate .NET DbProviderFactoryClasses
        For Each providerClass As KeyValuePair(Of String, String) In NetProviderFactoryClasses()
            ' NOTE: Enumerating over FactoryClasses does not ensure that the provider has been
            ' installed on the machine. The provider may not exist in the GAC.
            If providerClass.Key.StartsWith("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) OrElse
               providerClass.Key.StartsWith("System.Data.SqlServerCe.", StringComparison.OrdinalIgnoreCase) OrElse
                providerClass.Key.StartsWith("MySql.Data.MySqlClient", StringComparison.OrdinalIgnoreCase) OrElse
               providerClass.Key.StartsWith("Oracle.DataAccess.Client", StringComparison.OrdinalIgnoreCase) OrElse
               providerClass.Key.StartsWith("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) OrElse
               providerClass.Key.StartsWith("NuoDb.Data.Client", StringComparison.OrdinalIgnoreCase) Then
                ' .NET entries keep the bare invariant name as the key, with no connection-string
                ' prefix.
                results.Add(New KeyValuePair(Of String, String)(providerClass.Key, providerClass.Value))
            End If
        Next

        ' There is no Factory Class for *any* Ole Db provider, but we can add certain
        ' well known ones we expect users to want.
        For Each kvp As KeyValuePair(Of String, String) In OleDbProviderDictionary()
            ' StartsWith also matches versioned names such as SQLNCLI11.
            If kvp.Key.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) OrElse
                kvp.Key.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) OrElse
                kvp.Key.StartsWith("MICROSOFT.SQLSERVER.CE.OLEDB", StringComparison.OrdinalIgnoreCase) OrElse
                kvp.Key.StartsWith("ORAOLEDB", StringComparison.OrdinalIgnoreCase) OrElse
                kvp.Key.StartsWith("MSDAORA", StringComparison.OrdinalIgnoreCase) OrElse
                 kvp.Key.StartsWith("IBMDADB2", StringComparison.OrdinalIgnoreCase) OrElse
                kvp.Key.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) OrElse
                kvp.Key.StartsWith("DB2OLEDB", StringComparison.OrdinalIgnoreCase) Then
                ' The prefix turns the name into a connection-string fragment, e.g.
                ' "Provider=SQLOLEDB".
                results.Add(New KeyValuePair(Of String, String)("Provider=" & kvp.Key, kvp.Value))
            End If
        Next

        ' Add well known ODBC connectors so the user does not have to type them. These are useful:
        ' * Drivers do not need a DSN configured
        ' * Drivers may offer the ability to connect to files that are not part of an ODBC Data Source,
        '   something not normally possible by other providers.
        For Each driver As String In OdbcDriverList()
            ' This provider is well known to work with the ODBC tools used by the library.
            If driver.StartsWith("SQL SERVER", StringComparison.OrdinalIgnoreCase) OrElse
                 driver.StartsWith("MICROSOFT ODBC FOR ORACLE", StringComparison.OrdinalIgnoreCase) OrElse
                 driver.StartsWith("IBM DB2 ODBC DRIVER", StringComparison.OrdinalIgnoreCase) OrElse
                driver.StartsWith("NouDB ODBC", StringComparison.OrdinalIgnoreCase) OrElse
                driver.StartsWith("MariaDB ODBC", StringComparison.OrdinalIgnoreCase) OrElse
                driver.StartsWith("MySQL ODBC", StringComparison.OrdinalIgnoreCase) Then
                ' The key is a connection-string fragment, e.g. "Driver=SQL Server", and the raw
                ' driver name is the display text.
                results.Add(New KeyValuePair(Of String, String)("Driver=" & driver, driver))
            ElseIf driver.IndexOf("Microsoft", StringComparison.OrdinalIgnoreCase) < 0 Then
                ' Include third-party drivers as well. Note exclusion of most MS drivers we don't expect 
                ' to work with the library.
                results.Add(New KeyValuePair(Of String, String)("Driver=" & driver, driver))
            End If
        Next

        ' Finally the user can connect to configured ODBC System and User DSNs
        For Each dsn As String In OdbcSystemDsnList()
            results.Add(New KeyValuePair(Of String, String)("DSN=" & dsn, dsn))
        Next
        ' A DSN defined both per-machine and per-user appears twice with the same key.
        For Each dsn As String In OdbcUserDsnList()
            results.Add(New KeyValuePair(Of String, String)("DSN=" & dsn, dsn))
        Next

        ' Return the list of providers/drivers/DSN's
        Return results
    End Function


    ''' <summary>
    ''' Get list of well-known Provider Types.
    ''' </summary>
    Private Shared Function NetProviderFactoryClasses() As IDictionary(Of String, String)
        ' enumerate .NET DbProviderFactoryClasses
        Dim table As DataTable = System.Data.Common.DbProviderFactories.GetFactoryClasses()
        Dim providers = New Dictionary(Of String, String)()

        For Each providerRow As DataRow In table.Rows
            ' Dictionary.Add throws ArgumentException on a repeated key, so this relies on each
            ' InvariantName appearing only once in the factory table.
            providers.Add(CStr(providerRow("InvariantName")), CStr(providerRow("Name")))
        Next providerRow

        Return providers
    End Function


    ''' <summary>
    ''' Returns a map of OLE DB provider names to descriptions.
    ''' </summary>
    Friend Shared Function OleDbProviderDictionary() As IDictionary(Of String, String)
        'MSDASQL	Microsoft OLE DB Provider for ODBC Drivers
        'Both SQLNCLI and SQLOLEDB are legacy names for the Microsoft OLE DB Provider for SQL Server
        'SQLNCLI	SQL Native Client OLE DB Provider	
        'SQLNCLI10	SQL Server Native Client 10.0 OLE DB Provider
        'SQLNCLI11	SQL Server Native Client 11.0 OLE DB Provider
        'SQLOLEDB	Microsoft OLE DB Provider for SQL Server
        Dim oledbDic As New Dictionary(Of String, String)

        Dim enumerator As New OleDb.OleDbEnumerator()
        Dim tbl As DataTable
        Try
            tbl = enumerator.GetElements()
        Catch ex As NotImplementedException
            ' A platform without OLE DB, such as Mono, has no OLE DB providers to list.
            Return oledbDic
        End Try
        For Each row As DataRow In tbl.Rows
            Const SourcesType As Integer = 1
            If CInt(row("SOURCES_TYPE")) = SourcesType Then
                ' Indexer assignment lets a repeated SOURCES_NAME overwrite the earlier
                ' description instead of throwing. Rows whose type is not 1 are skipped.
                oledbDic(CStr(row("SOURCES_NAME"))) = CStr(row("SOURCES_DESCRIPTION"))
            End If
        Next row

        Return oledbDic
    End Function

    ''' <summary>
    ''' Return list of ODBC Drivers from registry. 
    ''' </summary>
    Friend Shared Function OdbcDriverList() As IList(Of String)
        ' Under WOW64, a 32-bit process reads the 32-bit registry view of HKLM\SOFTWARE, so only
        ' drivers of that bitness are listed.
        Return RegistryValueList("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers")
    End Function

    ''' <summary>
    ''' Return list of ODBC System Dsns from registry. 
    ''' </summary>
    Friend Shared Function OdbcSystemDsnList() As IList(Of String)
        Return RegistryValueList("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources")
    End Function

    ''' <summary>
    ''' Return list of ODBC User Dsns from registry. 
    ''' </summary>
    Friend Shared Function OdbcUserDsnList() As IList(Of String)
        Return RegistryValueList("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources")
    End Function

    ''' <param name="key">Key formated like "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\Current Version"</param>
    Private Shared Function RegistryValueList(key As String) As IList(Of String)
        Dim results As New List(Of String)
        ' Index 0 is the hive name and the rest are subkey segments, e.g.
        ' "HKEY_CURRENT_USER\Software\ODBC" splits into three parts.
        Dim parts() As String = key.Split(New Char() {"\"c})
        Dim regKey As RegistryKey

        ' UCase makes the hive name case-insensitive. An unrecognised hive returns an empty list.
        Select Case UCase(parts(0))
            Case "HKEY_LOCAL_MACHINE"
                regKey = Registry.LocalMachine
            Case "HKEY_CURRENT_USER"
                regKey = Registry.CurrentUser
            Case "HKEY_CLASSES_ROOT"
                regKey = Registry.ClassesRoot
            Case "HKEY_CURRENT_CONFIG"
                regKey = Registry.CurrentConfig
            Case Else
                Return results
        End Select

        For i As Integer = 1 To parts.Length - 1
            ' Each step replaces regKey with the child key. A missing segment yields Nothing, and
            ' the caller gets an empty list rather than an exception.
            regKey = regKey.OpenSubKey(parts(i))
            If regKey Is Nothing Then
                ' Path to key not found.
                Return results
            End If
        Next i

        Try
            ' Only value names are collected. The data stored under each name is never read.
            For Each name As String In regKey.GetValueNames
                results.Add(name)
            Next name
        Finally
            ' Finally closes the key even if GetValueNames throws.
            regKey.Close()
        End Try
        Return results
    End Function

End Class
