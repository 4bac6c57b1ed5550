''' <summary>
''' Enumerations that classify database servers, provider drivers, provider connection classes,
''' execution outcomes and cell value types. Each enum's first member is its zero value,
''' NotInitialized or Unknown.
''' </summary>
Public Enum DbServerType
    NotInitialized
    Unknown
    SqlServer
    Oracle
    DB2
    MySql
    SqlServerCE
    OData
    Text
    NuoDB
End Enum

''' <summary>
''' Provider members are grouped by server, with .NET, OLE DB and ODBC variants listed next to each
''' other.
''' </summary>
Public Enum DbProviderType
    NotInitialized
    Unknown
    SqlServerNet
	SqlServerOleDb
	SqlServerOleDb10
	SqlServerOleDb11
	SqlServerOdbc
    SqlServerOdbc10
	SqlServerOdbc11
    OracleNet
	OracleOleDb
	OracleOleDbMS
	OracleOdbc
    OracleOdbcMS
    DB2Net
	DB2OleDb
	DB2OleDbMS
	DB2Odbc
    MySqlNet
	MySqlOleDb
    MySqlOdbc
    NuoDbNet
    NuoDbOdbc
    SqlServerCeNet
    SqlServerCeOleDb
    GaltarioText
    GaltarioWeb
End Enum

''' <summary>
''' Text is also a member name in DbServerType, but the values differ: Text is 7 here and 8 there,
''' so the two enums must not be converted by number.
''' </summary>
Public Enum DbProviderClassType
    NotInitialized
    Unknown
	Net
	OleDb
	Odbc
	Dsn
	Web
	Text
End Enum

Public Enum DbExecuteStatus
    NotInitialized
    Ok
    BadConnectionString
    ServerNotFound
    DatabaseNotFound
    LoginNotFound
    SqlError
    GeneralError
    CertificateNotTrusted
    EncryptionNotSupported
    SysNotSupported
    BracketsNotSupported
    ProviderNotInstalled
    NoPermission
    UnknownProviderName
    EmptyConnectionString
    UnhandledException
End Enum

''' <summary>
''' Unknown comes first, so a new or zeroed DbExcelType variable reads as Unknown, not as a real
''' type.
''' </summary>
Public Enum DbExcelType
    Unknown
    NotSupported
    NullType
    StringType
    IntegerType
    DoubleType
    BooleanType
    DateTimeType
    DateType
    TimeType
    DateTimeOffsetType
    GuidType
    VariantType
    RefCursor
    ImageType
End Enum
