''' <summary>
''' Gives the server object of each server type. Every type has one shared instance.
''' </summary>
Friend NotInheritable Class DbServerFactory
    ''' <summary>
    ''' The constructor is private because the class has only shared members, so no instance can be
    ''' made outside it.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The switch is read from the "TraceProvider" entry of the application configuration.
    ''' </summary>
    Friend Shared Property TraceProvider As BooleanSwitch = New BooleanSwitch("TraceProvider", "Trace DbProvider creation")

    ''' <summary>
    ''' Filled lazily by GetServer and only ever written there, so entries are never removed and
    ''' every later request for a type gets the object built on its first request.
    ''' </summary>
    Private Shared Servers As New Dictionary(Of DbServerType, DbServer)

    ''' <summary>
    ''' Never returns Nothing: OData, Unknown and NotInitialized get a server with the defaults.
    ''' </summary>
    Friend Shared Function GetServer(ByVal serverType As DbServerType) As DbServer
        Dim server As DbServer = Nothing
        ' A cached server is returned at once, so the Select below runs at most once per server
        ' type.
        If Servers.TryGetValue(serverType, server) Then Return server
        Select Case serverType
            Case DbServerType.SqlServer : server = New DbServerSqlServer()
            Case DbServerType.Oracle : server = New DbServerOracle()
            Case DbServerType.DB2 : server = New DbServerDB2()
            Case DbServerType.MySql : server = New DbServerMySql()
            Case DbServerType.NuoDB : server = New DbServerNuoDB()
            Case DbServerType.SqlServerCE : server = New DbServerSqlServerCE()
            Case DbServerType.Text : server = New DbServerText()
            ' Any type without a subclass here gets a base DbServer built with only the type
            ' passed, so none of the queries, data types or support flags set by the subclasses
            ' below apply to it.
            Case Else : server = New DbServer(serverType)
        End Select
        ' Stored before it is returned, so a second call for MySql, for example, gives back the
        ' same DbServerMySql object and not a new one.
        Servers(serverType) = server
        Return server
    End Function
End Class

''' <summary>
''' Sets up SQL Server: the queries object, a comma as the port delimiter, file names allowed, and
''' the SQL Server data types in order.
''' </summary>
Friend Class DbServerSqlServer
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.SqlServer)
        _Queries = New DbServerQueriesSqlServer()
        ' SQL Server writes a port after the host with a comma, as host,port.
        PortDelimiter = ","
        IsFileNameSupported = True
        ' The first type of each value kind writes the values of that kind.
        DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String, "{0}({1})", "[{0}]", True, "N'{0}'", Nothing)
        ' Unlike nvarchar, varchar maps to DbType.AnsiString and its literal has no N prefix,
        ' which in T-SQL marks a Unicode string.
        DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.AnsiString, "{0}({1})", "[{0}]", True, "'{0}'", Nothing)
        ' The max variants pass fixed type text with no placeholder, so no length can appear in
        ' it. They also pass False where the sized types pass True.
        DataTypes.AddDataType("nvarchar(max)", DbExcelType.StringType, DbType.String, "nvarchar(max)", "[{0}]", False, "N'{0}'", Nothing)
        DataTypes.AddDataType("varchar(max)", DbExcelType.StringType, DbType.AnsiString, "varchar(max)", "[{0}]", False, "'{0}'", Nothing)
        ' The xml type gets the same N'' literal as nvarchar but DbType.Xml.
        DataTypes.AddDataType("xml", DbExcelType.StringType, DbType.Xml, "{0}", "[{0}]", False, "N'{0}'", Nothing)
        DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", "[{0}]", True, "{0}", Nothing)
        DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}", "[{0}]", True, "{0}", Nothing)
        DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", "[{0}]", True, "{0}", Nothing)
        ' The T in this format is not a .NET date specifier, so it is copied as is between the
        ' date and the time, and fff adds three digits of milliseconds.
        DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "[{0}]", True, "'{0}'", "yyyy-MM-ddTHH:mm:ss.fff")
        DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", "[{0}]", True, "'{0}'", "yyyy-MM-dd")
        DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}", "[{0}]", True, "'{0}'", "HH:mm:ss.fff")
        DataTypes.AddDataType("uniqueidentifier", DbExcelType.GuidType, DbType.Guid, "{0}", "[{0}]", True, "'{0}'", Nothing)
        ' Every server constructor in this file calls this last, after its own data types are
        ' added.
        RegisterVariantDataType()
    End Sub
End Class

''' <summary>
''' SQL Server Compact is file-based: server, database, user name and integrated security are all
''' switched off here, leaving the file name.
''' </summary>
Friend Class DbServerSqlServerCE
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.SqlServerCE)
        _Queries = New DbServerQueriesSqlServerCE()
        IsServerSupported = False
        IsFileNameSupported = True
        IsDatabaseSupported = False
        IsUserNameSupported = False
        IsIntegratedSecuritySupported = False
        ' Follows the description|pattern pairs of a Windows Forms file dialog filter: .sdf files
        ' first, then all files.
        FileNameFilter = "Microsoft SQL Server Compact Databases (*.sdf)|*.sdf|All files (*.*)|*.*"
        DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String, "{0}({1})", "[{0}]", True, "N'{0}'", Nothing)
        DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", "[{0}]", True, "{0}", Nothing)
        DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}", "[{0}]", True, "{0}", Nothing)
        DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", "[{0}]", True, "{0}", Nothing)
        ' Compact has fewer types than SQL Server (no varchar, date or time), and its datetime
        ' text puts a space, not a T, between date and time.
        DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "[{0}]", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("uniqueidentifier", DbExcelType.GuidType, DbType.Guid, "{0}", "[{0}]", True, "'{0}'", Nothing)
        RegisterVariantDataType()
    End Sub
End Class

''' <summary>
''' Oracle turns off the database setting and quotes identifiers in double quotes, written """{0}"""
''' in Visual Basic.
''' </summary>
Friend Class DbServerOracle
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.Oracle)
        _Queries = New DbServerQueriesOracle()
        IsDatabaseSupported = False
        DataTypes.AddDataType("VARCHAR2", DbExcelType.StringType, DbType.AnsiString, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("CHAR", DbExcelType.StringType, DbType.AnsiStringFixedLength, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("INTEGER", DbExcelType.IntegerType, DbType.Int32, "{0}", """{0}""", True, "{0}", Nothing)
        ' NUMBER uses the third and fourth format arguments where the sized string types use the
        ' second.
        DataTypes.AddDataType("NUMBER", DbExcelType.DoubleType, DbType.Double, "{0}({2},{3})", """{0}""", True, "{0}", Nothing)
        ' The type text already holds its precision, so the format is only {0}.
        DataTypes.AddDataType("NUMBER(1)", DbExcelType.BooleanType, DbType.Boolean, "{0}", """{0}""", True, "{0}", Nothing)
        ' The literal carries the Oracle TIMESTAMP keyword ahead of the quoted text, and the date
        ' type below uses DATE the same way.
        DataTypes.AddDataType("TIMESTAMP", DbExcelType.DateTimeType, DbType.DateTime, "{0}", """{0}""", True, "TIMESTAMP '{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("DATE", DbExcelType.DateType, DbType.Date, "{0}", """{0}""", True, "DATE '{0}'", "yyyy-MM-dd")
        ' Guids are kept as RAW with DbType.Binary, and their literal text is passed through
        ' Oracle's HEXTORAW.
        DataTypes.AddDataType("RAW", DbExcelType.GuidType, DbType.Binary, "{0}({1})", """{0}""", True, "HEXTORAW('{0}')", Nothing)
        RegisterVariantDataType()
    End Sub
End Class

''' <summary>
''' DB2 registers the most string types in this file. The CLOB and LONG types pass False, and the
''' LONG types have no length placeholder.
''' </summary>
Friend Class DbServerDB2
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.DB2)
        _Queries = New DbServerQueriesDB2()
        DataTypes.AddDataType("VARCHAR", DbExcelType.StringType, DbType.AnsiString, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("CHARACTER", DbExcelType.StringType, DbType.AnsiStringFixedLength, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("GRAPHIC", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("VARGRAPHIC", DbExcelType.StringType, DbType.String, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("CLOB", DbExcelType.StringType, DbType.AnsiString, "{0}({1})", """{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("DBCLOB", DbExcelType.StringType, DbType.String, "{0}({1})", """{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("LONG VARCHAR", DbExcelType.StringType, DbType.AnsiString, "{0}", """{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("LONG VARGRAPHIC", DbExcelType.StringType, DbType.String, "{0}", """{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("INTEGER", DbExcelType.IntegerType, DbType.Int32, "{0}", """{0}""", True, "{0}", Nothing)
        DataTypes.AddDataType("DOUBLE", DbExcelType.DoubleType, DbType.Double, "{0}", """{0}""", True, "{0}", Nothing)
        ' DECIMAL and DECFLOAT are Double to the spreadsheet side but DbType.Decimal to the
        ' provider.
        DataTypes.AddDataType("DECIMAL", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", """{0}""", True, "{0}", Nothing)
        DataTypes.AddDataType("DECFLOAT", DbExcelType.DoubleType, DbType.Decimal, "{0}", """{0}""", True, "{0}", Nothing)
        DataTypes.AddDataType("BOOLEAN", DbExcelType.BooleanType, DbType.Boolean, "{0}", """{0}""", True, "{0}", Nothing)
        ' DB2 literals use function syntax such as TIMESTAMP('...'), and its timestamp text keeps
        ' six fractional digits (ffffff).
        DataTypes.AddDataType("TIMESTAMP", DbExcelType.DateTimeType, DbType.DateTime, "{0}", """{0}""", True, "TIMESTAMP('{0}')", "yyyy-MM-dd HH:mm:ss.ffffff")
        DataTypes.AddDataType("DATE", DbExcelType.DateType, DbType.Date, "{0}", """{0}""", True, "DATE('{0}')", "yyyy-MM-dd")
        DataTypes.AddDataType("TIME", DbExcelType.TimeType, DbType.Time, "{0}", """{0}""", True, "TIME('{0}')", "HH:mm:ss")
        RegisterVariantDataType()
    End Sub
End Class

''' <summary>
''' MySQL quotes identifiers in backticks and allows an empty server.
''' </summary>
Friend Class DbServerMySql
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.MySql)
        _Queries = New DbServerQueriesMySql()
        ' Of the servers in this file, only MySQL sets a parameter list parser.
        _ParamListParser = AddressOf DbMySQL.ParamListParser
        IsServerEmptySupported = True
        ' Here varchar maps to DbType.String, unlike SQL Server's varchar, which is AnsiString.
        DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String, "{0}({1})", "`{0}`", True, "'{0}'", Nothing)
        DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", "`{0}`", True, "'{0}'", Nothing)
        DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", "`{0}`", True, "{0}", Nothing)
        DataTypes.AddDataType("double", DbExcelType.DoubleType, DbType.Double, "{0}", "`{0}`", True, "{0}", Nothing)
        DataTypes.AddDataType("boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", "`{0}`", True, "{0}", Nothing)
        ' The datetime text stops at whole seconds, with no fraction.
        DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "`{0}`", True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", "`{0}`", True, "'{0}'", "yyyy-MM-dd")
        DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}", "`{0}`", True, "'{0}'", "HH:mm:ss")
        RegisterVariantDataType()
    End Sub
End Class

''' <summary>
''' NuoDB matches MySQL's empty-server flag but quotes identifiers in double quotes.
''' </summary>
Friend Class DbServerNuoDB
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.NuoDB)
        _Queries = New DbServerQueriesNuoDB()
        IsServerEmptySupported = True
        DataTypes.AddDataType("VARCHAR", DbExcelType.StringType, DbType.String, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("CHAR", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", """{0}""", True, "'{0}'", Nothing)
        DataTypes.AddDataType("INTEGER", DbExcelType.IntegerType, DbType.Int32, "{0}", """{0}""", True, "{0}", Nothing)
        DataTypes.AddDataType("DOUBLE", DbExcelType.DoubleType, DbType.Double, "{0}", """{0}""", True, "{0}", Nothing)
        DataTypes.AddDataType("BOOLEAN", DbExcelType.BooleanType, DbType.Boolean, "{0}", """{0}""", True, "{0}", Nothing)
        ' Unlike Oracle and DB2, the TIMESTAMP literal here is plain quoted text with no keyword.
        DataTypes.AddDataType("TIMESTAMP", DbExcelType.DateTimeType, DbType.DateTime, "{0}", """{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("DATE", DbExcelType.DateType, DbType.Date, "{0}", """{0}""", True, "'{0}'", "yyyy-MM-dd")
        DataTypes.AddDataType("TIME", DbExcelType.TimeType, DbType.Time, "{0}", """{0}""", True, "'{0}'", "HH:mm:ss")
        RegisterVariantDataType()
    End Sub
End Class

''' <summary>
''' The Text server assigns no queries object and adds no data types of its own. Every connection
''' field set here except the file name is switched off.
''' </summary>
Friend Class DbServerText
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.Text)
        IsServerSupported = False
        IsFileNameSupported = True
        IsDatabaseSupported = False
        IsIntegratedSecuritySupported = False
        IsUserNameSupported = False
        IsPasswordSupported = False
        RegisterVariantDataType()
    End Sub
End Class
