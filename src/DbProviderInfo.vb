' Wraps a DbProvider to give display text for it: a server-type name, a provider-class name, the
' provider's own description and an explanatory message. Each text is looked up in
' LocalizationManager under a key made by appending an enum member name to a fixed prefix. The
' first instance constructed registers the default text for all those keys, guarded by a shared
' flag so later instances skip it. Nothing is cached per instance; every property read rebuilds
' its key from the wrapped provider.
Imports System
Imports System.Globalization

Friend Class DbProviderInfo
    ''' <summary>
    ''' Assigned only in the constructor, and every property dereferences it, so a null provider
    ''' fails on the first property read rather than at construction.
    ''' </summary>
    Private _Provider As DbProvider
    ''' <summary>
    ''' Shared across all instances so that LoadNames registers the default strings only once.
    ''' </summary>
    Private Shared StringsLoaded As Boolean = False

    Friend Sub New(sourceProvider As DbProvider)
        Me._Provider = sourceProvider
        ' Registration runs before any property can be read, so the keys the getters build already
        ' have text registered.
        LoadNames()
    End Sub

    Friend ReadOnly Property Provider() As DbProvider
        Get
            Return Me._Provider
        End Get
    End Property

    Public ReadOnly Property ServerTypeName() As String
        Get
            ' The key is ServerName_ followed by the enum member name; a ServerType of MySql, for
            ' example, gives ServerName_MySql.
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ServerName_{0}", Provider.Server.ServerType.ToString()))
        End Get
    End Property

    Public ReadOnly Property ProviderClassTypeName() As String
        Get
            ' Several class types share one text: Web, Text and Net all register .NET, so this
            ' name alone cannot tell those three apart.
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderClassName_{0}", Provider.ProviderClassType.ToString()))
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return Provider.Description
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            ' Checked before the type-specific key, so any provider with IsDsn set gets the single
            ' DSN message whatever its ProviderType.
            If Provider.IsDsn Then Return LocalizationManager.GetString("ProviderMessage_DSN")
            ' The key is ProviderMessage_ plus the ProviderType member name; a ProviderType of
            ' OracleOleDb, for example, reads ProviderMessage_OracleOleDb.
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderMessage_{0}", Provider.ProviderType.ToString()))
        End Get
    End Property

    ''' <summary>
    ''' Returns at once after the first run; because the flag is set before the AddString calls, an
    ''' exception partway through would leave the remaining keys unregistered for every later
    ''' instance too.
    ''' </summary>
    Private Shared Sub LoadNames()
        If StringsLoaded Then Return

        StringsLoaded = True
        ' Keyed by DbServerType member names so that they match the key built in ServerTypeName.
        LocalizationManager.AddString("ServerName_SqlServer", "SQL Server/SQL Azure")
        LocalizationManager.AddString("ServerName_Oracle", "Oracle Database")
        LocalizationManager.AddString("ServerName_DB2", "IBM DB2")
        LocalizationManager.AddString("ServerName_OData", "Web Data")
        LocalizationManager.AddString("ServerName_SqlServerCE", "SQL Server Compact")
        LocalizationManager.AddString("ServerName_MySql", "MySQL")
        LocalizationManager.AddString("ServerName_Text", "Text Data")
        LocalizationManager.AddString("ServerName_NuoDB", "NuoDB")

        ' Keyed by provider class type names to match ProviderClassTypeName; the Dsn entry is
        ' separate from the DSN message used by Message.
        LocalizationManager.AddString("ProviderClassName_OleDb", "OLEDB")
        LocalizationManager.AddString("ProviderClassName_Odbc", "ODBC")
        LocalizationManager.AddString("ProviderClassName_Dsn", "ODBC DSN")
        LocalizationManager.AddString("ProviderClassName_Web", ".NET")
        LocalizationManager.AddString("ProviderClassName_Text", ".NET")
        LocalizationManager.AddString("ProviderClassName_Net", ".NET")

        ' Message keys are grouped by server and named after ProviderType members, as built in the
        ' Message property.
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb", "This provider is preferable to connect to Microsoft SQL Server and Windows Azure SQL Database.")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerNet", "")

        LocalizationManager.AddString("ProviderMessage_OracleNet", "To use the provider, accept the license terms at" + vbCrLf +
            "http://www.oracle.com/technetwork/licenses/distribution-license-152002.html")
        LocalizationManager.AddString("ProviderMessage_OracleOleDb", "This provider is preferable to connect to Oracle Database.")
        LocalizationManager.AddString("ProviderMessage_OracleOleDbMS", "This provider is obsolete and does not support some new Oracle Database features.")
        LocalizationManager.AddString("ProviderMessage_OracleOdbc", "")
        LocalizationManager.AddString("ProviderMessage_OracleOdbcMS", "This provider is obsolete and does not support some new Oracle Database features.")

        LocalizationManager.AddString("ProviderMessage_DB2Net", "")
        LocalizationManager.AddString("ProviderMessage_DB2OleDb", "This provider is preferable to connect to IBM DB2.")
        LocalizationManager.AddString("ProviderMessage_DB2OleDbMS", "")
        LocalizationManager.AddString("ProviderMessage_DB2Odbc", "")

        LocalizationManager.AddString("ProviderMessage_MySqlNet", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOleDb", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOdbc", "This provider is preferable to connect to MySQL and MariaDB.")

        LocalizationManager.AddString("ProviderMessage_NuoDbNet", "This provider is used to connect to NuoDB.")
        LocalizationManager.AddString("ProviderMessage_NuoDbOdbc", "")

        LocalizationManager.AddString("ProviderMessage_GaltarioWeb", "This provider is used to connect to web pages and web services including OData web services. Supported types: html, xml, json and csv.")
        LocalizationManager.AddString("ProviderMessage_GaltarioText", "This provider is used to connect to text files. Supported types: csv, xml, html and json.")

        LocalizationManager.AddString("ProviderMessage_SqlServerCeNet", "This provider is used to connect to SQL Server Compact.")
        LocalizationManager.AddString("ProviderMessage_SqlServerCeOleDb", "This provider is used to connect to SQL Server Compact.")

        ' Read by Message for every provider whose IsDsn is set, in place of the per-type messages
        ' above.
        LocalizationManager.AddString("ProviderMessage_DSN", "This provider may limit connection distribution as it could be not installed on other computers.")
    End Sub
End Class
