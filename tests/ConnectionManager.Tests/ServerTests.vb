''' <summary>
''' Checks the per-server parts of the program without a form. DbServerFactory must return a server
''' object for each DbServerType value. DbObjectConnection must split a provider name and connection
''' string into fields and rebuild a normalized string. Each server's DbDataTypes must write Excel
''' values as SQL literals. Parse is the shared entry: it builds a fresh connection and calls
''' SetConnectionString, so every parsing case goes through one path. The MySQL test needs the
''' MySqlTestConnection setting and a reachable server that holds a database named cmtest.
''' </summary>
Public Class ServerTests
    <Fact>
    Public Sub EveryServerTypeGetsItsServer()
        ' Every member of DbServerType, Unknown included, must give a server that reports that
        ' same type back.
        For Each serverType As DbServerType In [Enum].GetValues(GetType(DbServerType))
            Assert.Equal(serverType, DbServerFactory.GetServer(serverType).ServerType)
        Next
        Assert.IsType(Of DbServerQueriesMySql)(DbServerFactory.GetServer(DbServerType.MySql).Queries)
        ' Unknown still gets a server object but no query set, so a caller of Queries has to
        ' handle Nothing.
        Assert.Null(DbServerFactory.GetServer(DbServerType.Unknown).Queries)
    End Sub

    ''' <summary>
    ''' A Nothing provider name leaves the provider to be found from the Provider key inside the
    ''' string, as the Oracle and CE OLE DB cases below rely on.
    ''' </summary>
    Private Shared Function Parse(ByVal providerName As String, ByVal connectionString As String) As DbObjectConnection
        Dim connection As New DbObjectConnection()
        connection.SetConnectionString(providerName, connectionString)
        Return connection
    End Function

    <Fact>
    Public Sub ConnectionStringsAreSplitAndBuiltBackPerServer()
        ' Worked case: Port=1433 is folded into Server as "srv,1433" and is not written back as
        ' its own key, so the rebuilt string starts Data Source=srv,1433, then AttachDbFileName,
        ' then Integrated Security.
        Dim sql As DbObjectConnection = Parse("System.Data.SqlClient", "Data Source=srv;Port=1433;AttachDbFileName=C:\data\shop.mdf;Integrated Security=SSPI")
        Assert.Equal({"srv,1433", "C:\data\shop.mdf"}, {sql.Server, sql.FileName})
        Assert.True(sql.IntegratedSecurity)
        Assert.Equal("Data Source=srv,1433;AttachDbFileName=C:\data\shop.mdf;Integrated Security=SSPI", sql.DatabaseConnectionString)

        ' With no provider name, Provider=OraOLEDB.Oracle picks the Oracle parse; the host, port
        ' and service name all stay in Server, Database stays Nothing, and the rebuilt string
        ' orders Password, User ID, Data Source and appends PLSQLRSet=True.
        Dim oracle As DbObjectConnection = Parse(Nothing, "Provider=OraOLEDB.Oracle;Data Source=dbhost:1522/orcl;User ID=scott;Password=tiger")
        Assert.Equal({"dbhost:1522/orcl", Nothing, "scott", "tiger"}, {oracle.Server, oracle.Database, oracle.UserName, oracle.Password})
        Assert.Equal("Provider=OraOLEDB.Oracle;Password=tiger;User ID=scott;Data Source=dbhost:1522/orcl;PLSQLRSet=True", oracle.DatabaseConnectionString)

        ' Uid and Pwd are read as user name and password but written back under the keys User ID
        ' and Password, after Server.
        Dim mysql As DbObjectConnection = Parse("MySql.Data.MySqlClient", "Server=db;Database=shop;Uid=u;Pwd=p")
        Assert.Equal({"db", "shop", "u", "p"}, {mysql.Server, mysql.Database, mysql.UserName, mysql.Password})
        Assert.Equal("Server=db;Password=p;User ID=u;Database=shop", mysql.DatabaseConnectionString)

        ' For a CE file, Data Source is the file name, so Server is Nothing.
        Dim ce As DbObjectConnection = Parse("System.Data.SqlServerCe.4.0", "Data Source=C:\data\a.sdf;Password=pw")
        Assert.Equal({Nothing, "C:\data\a.sdf", "pw"}, {ce.Server, ce.FileName, ce.Password})
        Assert.Equal("Data Source=C:\data\a.sdf;Password=pw", ce.DatabaseConnectionString)
        ' The OLE DB form writes the password under SSCE:Database Password instead of Password.
        Dim ceOleDb As DbObjectConnection = Parse(Nothing, "Provider=Microsoft.SQLSERVER.CE.OLEDB.4.0;Data Source=C:\data\a.sdf;SSCE:Database Password=pw")
        Assert.Contains(";SSCE:Database Password=pw", ceOleDb.DatabaseConnectionString)

        ' Keys of an OData string that are not parsed are kept.
        Dim odata As String = "Service Document Url=http://host/svc;TargetVersion=2"
        ' For the web provider the whole OData string comes back unchanged through
        ' ExcelConnectionString.
        Assert.Equal(odata, Parse(DbProviders.WebProvider.ProviderName, odata).ExcelConnectionString)
    End Sub

    <Fact>
    Public Sub MySqlConnectionTestsOkAndListsDatabases()
        Dim connection As DbObjectConnection = Parse("MySql.Data.MySqlClient", MySqlTestConnection)
        ' Only after an Ok test does the check go on to LoadDatabases, which fills the given list
        ' and returns True.
        Assert.Equal(DbExecuteStatus.Ok, DbLoader.TestConnection(connection, True, 10))
        Dim databases As New List(Of String)
        Assert.True(DbLoader.LoadDatabases(connection, databases))
        Assert.Contains("cmtest", databases)

        ' Only the password changes, so the failed status and the "Access denied" text read from
        ' DbLoader.LastMessage come from the login itself.
        connection.Password = "wrong"
        Assert.NotEqual(DbExecuteStatus.Ok, DbLoader.TestConnection(connection, True, 10))
        Assert.Contains("Access denied", DbLoader.LastMessage())
    End Sub

    <Fact>
    Public Sub LiteralsFollowTheServerTypes()
        Dim mysql As DbDataTypes = DbServerFactory.GetServer(DbServerType.MySql).DataTypes
        ' A single quote is doubled inside the literal: O'Brien becomes 'O''Brien'.
        Assert.Equal("'O''Brien'", mysql.ExcelValueToSqlValue("O'Brien", mysql.GetDataTypeProperties("varchar(20)")))
        Assert.Equal("42", mysql.ExcelValueToSqlValue("42", mysql.GetDataTypeProperties("int")))
        ' A date column gives a date-only literal, while ExcelValueToSqlValueByType on a Date,
        ' with no column type, adds the time part.
        Assert.Equal("'2024-05-06'", mysql.ExcelValueToSqlValue(New Date(2024, 5, 6), mysql.GetDataTypeProperties("date")))
        Assert.Equal("'2024-05-06 07:08:09'", mysql.ExcelValueToSqlValueByType(New Date(2024, 5, 6, 7, 8, 9)))
        ' The OLE Automation zero date is MySQL's zero date.
        Assert.Equal("'0000-00-00'", mysql.ExcelValueToSqlValue(New Date(1899, 12, 30), mysql.GetDataTypeProperties("date")))
        ' A value that does not fit the column is written by its own type.
        Assert.Equal("'abc'", mysql.ExcelValueToSqlValue("abc", mysql.GetDataTypeProperties("int")))
        ' A type with no Excel counterpart, such as geometry, still returns properties, with
        ' ExcelType Unknown.
        Assert.Equal(DbExcelType.Unknown, mysql.GetDataTypeProperties("geometry").ExcelType)

        Dim sql As DbDataTypes = DbServerFactory.GetServer(DbServerType.SqlServer).DataTypes
        ' SQL Server text gets the N prefix, a Date is written in ISO form with T and
        ' milliseconds, and True is written as 1.
        Assert.Equal("N'x'", sql.ExcelValueToSqlValueByType("x"))
        Assert.Equal("'2024-05-06T07:08:09.000'", sql.ExcelValueToSqlValueByType(New Date(2024, 5, 6, 7, 8, 9)))
        Assert.Equal("1", sql.ExcelValueToSqlValueByType(True))
        ' The four-argument overload joins the type name and the length, so nvarchar with "max"
        ' gives nvarchar(max).
        Assert.Equal("nvarchar(max)", sql.GetDataTypeProperties("nvarchar", "max", Nothing, Nothing).DataTypeNameFormat)

        Dim oracle As DbDataTypes = DbServerFactory.GetServer(DbServerType.Oracle).DataTypes
        Dim guid As New Guid("0f8fad5b-d9cb-469f-a165-70867728950e")
        ' Oracle writes a Guid as HEXTORAW of its 32 hex digits without hyphens.
        Assert.Equal("HEXTORAW('0f8fad5bd9cb469fa16570867728950e')", oracle.ExcelValueToSqlValueByType(guid))
        ' An Oracle DATE column gives a DATE literal.
        Assert.Equal("DATE '2024-05-06'", oracle.ExcelValueToSqlValue(New Date(2024, 5, 6), oracle.GetDataTypeProperties("DATE")))
    End Sub

    <Fact>
    Public Sub OracleLongTextIsSplitWithoutBreakingALineEnd()
        Dim oracle As DbDataTypes = DbServerFactory.GetServer(DbServerType.Oracle).DataTypes
        ' The first piece ends after the 3999 a's, so CR and LF stay together at the start of the
        ' second literal, joined with ||.
        Dim text As String = New String("a"c, 3999) & vbCrLf & "b"
        Assert.Equal("'" & New String("a"c, 3999) & "' || '" & vbCrLf & "b'", oracle.ExcelValueToSqlValue(text, oracle.GetDataTypeProperties("VARCHAR2")))
        ' A doubled quote is not split between two pieces.
        text = New String("a"c, 3999) & "'b"
        ' Worked case: the quote doubles to '', and the second literal is quote, doubled quote, b,
        ' quote, written '''b'.
        Assert.Equal("'" & New String("a"c, 3999) & "' || '''b'", oracle.ExcelValueToSqlValue(text, oracle.GetDataTypeProperties("VARCHAR2")))
    End Sub
End Class
