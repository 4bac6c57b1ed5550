''' <summary>
''' Tests the library layer against real behaviour: picking a provider from a provider name or a
''' connection string, running SQL through DbSqlConnect, splitting scripts, reading SQL text back,
''' converting values and object names, and sizing and saving form state. The SQL test needs a live
''' MySQL server reached through MySqlTestConnection, and its steps depend on each other. The script
''' creates cm_items, the batch fills it with two rows, and each reader processor then reads those
''' rows back. The form test shows a real window, so it needs a desktop session.
''' </summary>
Public Class LibraryTests
    <Fact>
    Public Sub ProvidersAreIdentifiedFromNamesAndConnectionStrings()
        ' With a provider name and a Nothing connection string, the name alone decides both the
        ' provider type and the server type.
        Dim mysql As DbProvider = DbProviders.GetProvider("MySql.Data.MySqlClient", Nothing)
        Assert.Equal(DbProviderType.MySqlNet, mysql.ProviderType)
        Assert.Equal(DbServerType.MySql, mysql.Server.ServerType)

        ' The one-argument overload reads the connection string itself. The Provider= key selects
        ' the OleDb provider name, while ProviderID keeps the key and value exactly as written.
        Dim oleDb As DbProvider = DbProviders.GetProvider("Provider=SQLNCLI11;Data Source=srv;Integrated Security=SSPI")
        Assert.Equal({"System.Data.OleDb", "Provider=SQLNCLI11"}, {oleDb.ProviderName, oleDb.ProviderID})
        Assert.Equal(DbProviderType.SqlServerOleDb11, oleDb.ProviderType)

        ' The braces around the Driver value are not kept in ProviderID: "{SQL Server Native
        ' Client 10.0}" becomes "Driver=SQL Server Native Client 10.0".
        Dim odbc As DbProvider = DbProviders.GetProvider("Driver={SQL Server Native Client 10.0};Server=srv;Trusted_Connection=Yes")
        Assert.Equal({"System.Data.Odbc", "Driver=SQL Server Native Client 10.0"}, {odbc.ProviderName, odbc.ProviderID})
        Assert.Equal(DbProviderType.SqlServerOdbc10, odbc.ProviderType)

        ' No DSN is configured here: the DSN is kept, its server is unknown.
        Dim dsn As DbProvider = DbProviders.GetProvider("DSN=Sales;Uid=u;Pwd=p")
        ' The DSN keeps the Dsn class type even though its server cannot be resolved.
        Assert.Equal({"DSN=Sales", "System.Data.Odbc"}, {dsn.ProviderID, dsn.ProviderName})
        Assert.Equal(DbProviderClassType.Dsn, dsn.ProviderClassType)
        Assert.Equal(DbServerType.Unknown, dsn.Server.ServerType)

        Dim sorted As New List(Of DbProvider) From {mysql, oleDb, DbProviders.SqlServerNetProvider}
        ' The comparer, not insertion order, decides the result: mysql, oleDb and
        ' SqlServerNetProvider go in, and SqlServerNetProvider, oleDb and mysql come out.
        sorted.Sort(New DbProviderComparer())
        Assert.Equal({DbProviders.SqlServerNetProvider, oleDb, mysql}, sorted)
    End Sub

    <Fact>
    Public Sub SqlRunsAndRowsGoToTheProcessors()
        Dim provider As DbProvider = DbProviders.GetProvider("MySql.Data.MySqlClient", Nothing)
        ' Nothing here mocks the database, so every assertion below depends on a reachable server.
        Dim cs As String = MySqlTestConnection
        Dim messages As New List(Of String)
        ' cm_missing is dropped and never created again, so the insert into it at the end is
        ' certain to fail. The handler collects both server notes and script print lines.
        Assert.True(DbSqlConnect.DbExecuteNonQuery(provider, cs,
            "DROP TABLE IF EXISTS cm_missing;" & vbCrLf &
            "DROP TABLE IF EXISTS cm_items;" & vbCrLf &
            "CREATE TABLE cm_items (id INT PRIMARY KEY, name VARCHAR(20));" & vbCrLf &
            "-- print Table created" & vbCrLf,
            Sub(sender, e) messages.Add(e.Message)))
        ' The server's own note and the script's print.
        Assert.Contains(messages, Function(m) m.Contains("Unknown table"))
        Assert.Contains("Table created", messages)

        Dim batch As New DbBatchCommand(provider.Server, 10)
        ' {0} and {1} are filled by the parameter whose last AddParameter argument is that index.
        batch.SqlCommandFormat = "INSERT INTO cm_items (id, name) VALUES ({0}, {1})"
        batch.AddParameter("id", provider.Server.DataTypes.GetDataTypeProperties("int"), 0)
        batch.AddParameter("name", provider.Server.DataTypes.GetDataTypeProperties("varchar"), 1)
        Dim data(,) As Object = {{1, "one"}, {2, "two's"}}
        ' Each AddData call takes one row of the two-dimensional array by its row index, so these
        ' two calls give commands 0 and 1.
        batch.AddData(data, 0)
        batch.AddData(data, 1)
        ' Command 1 is the second data row. The int goes in bare, and the varchar is quoted with
        ' its inner quote doubled, so two's becomes 'two''s'.
        Assert.Equal("INSERT INTO cm_items (id, name) VALUES (2, 'two''s')", batch.GetSqlCommand(1))
        Assert.True(DbSqlConnect.DbExecuteBatchCommands(provider, cs, {batch}))

        Dim table As New DataTable()
        ' DbExecuteReader passes the open reader to the processor delegate, which fills the object
        ' given as the last argument, here the table.
        Assert.True(DbSqlConnect.DbExecuteReader(provider, cs, "SELECT id, name FROM cm_items ORDER BY id", AddressOf DbSqlConnect.DbDataReaderToDataTable, table))
        Assert.Equal("two's", table.Rows(1)("name"))
        Dim count As Object = Nothing
        Assert.True(DbSqlConnect.DbExecuteReader(provider, cs, "SELECT COUNT(*) FROM cm_items", AddressOf DbSqlConnect.DbDataReaderToObject, count))
        ' CLng keeps the check independent of the exact numeric type the driver returns for
        ' COUNT(*).
        Assert.Equal(2L, CLng(count))
        Dim values As Object = Nothing
        Assert.True(DbSqlConnect.DbExecuteReader(provider, cs, "SELECT id, name FROM cm_items ORDER BY id", AddressOf DbSqlConnect.DbDataReaderToArray, values))
        Dim array(,) As Object = CType(values, Object(,))
        ' The array is indexed (column, row), with row 0 holding the column names. So (1,0) is
        ' "name" and (1,1) is the first data row's name, "one".
        Assert.Equal({"id", "name", "one"}, {array(0, 0), array(1, 0), array(1, 1)})
        ' The list is created beforehand and declared As Object, and the processor appends each
        ' value of the first column to it.
        Dim names As Object = New List(Of String)
        Assert.True(DbSqlConnect.DbExecuteReader(provider, cs, "SELECT name FROM cm_items ORDER BY id", AddressOf DbSqlConnect.DbDataReaderToStringList, names))
        Assert.Equal({"one", "two's"}, CType(names, List(Of String)))

        ' A failing statement makes the call return False instead of throwing. The outcome is kept
        ' in the shared DbLastExecuteStatus.
        Assert.False(DbSqlConnect.DbExecuteNonQuery(provider, cs, "INSERT INTO cm_missing VALUES (1)"))
        Assert.Equal(DbExecuteStatus.SqlError, DbLastExecuteStatus.LastStatus)
        Assert.Contains("cm_missing", DbLastExecuteStatus.LastMessage)
    End Sub

    <Fact>
    Public Sub ScriptsAreSplitIntoCommands()
        ' Each GO line ends a command, and a print line becomes an internal command holding the
        ' rest of the line. The trailing GO adds no empty command.
        Dim commands As IList(Of DbExecuteCommand) = DbSqlScriptParser.ParseStandardScriptToCommands(
            "CREATE TABLE t (a int)" & vbCrLf & "GO" & vbCrLf & "-- print hello" & vbCrLf & "INSERT INTO t VALUES (1)" & vbCrLf & "GO" & vbCrLf, "GO", "-- print")
        Assert.Equal({"CREATE TABLE t (a int)", "hello", "INSERT INTO t VALUES (1)"}, commands.Select(Function(c) c.CommandText))
        Assert.Equal({False, True, False}, commands.Select(Function(c) c.IsInternal))

        commands = DbSqlScriptParser.ParseOracleScriptToCommands(
            "prompt Creating" & vbCrLf & "CREATE TABLE t (a NUMBER);" & vbCrLf & "BEGIN" & vbCrLf & "  INSERT INTO t VALUES (1);" & vbCrLf & "END;" & vbCrLf & "/" & vbCrLf & "SELECT a FROM t;")
        Assert.Equal(4, commands.Count)
        Assert.Equal({True, False, False, False}, commands.Select(Function(c) c.IsInternal))
        Assert.Equal("Creating", commands(0).CommandText)
        Assert.StartsWith("BEGIN", commands(2).CommandText)
        Assert.Contains("END", commands(2).CommandText)
        Assert.Equal("SELECT a FROM t", commands(3).CommandText)

        ' A print line with no text, before more SQL or at the end; a delimiter line with no argument.
        commands = DbSqlScriptParser.ParseStandardScriptToCommands("-- print" & vbCrLf & "SELECT 1" & vbCrLf & "GO" & vbCrLf & "-- print", "GO", Nothing)
        Assert.Equal({"", "SELECT 1"}, commands.Select(Function(c) c.CommandText))
        ' The DELIMITER line without an argument is dropped, and ';' still ends the statement.
        commands = DbSqlScriptParser.ParseStandardScriptToCommands("DELIMITER" & vbCrLf & "SELECT 1 FROM t;" & vbCrLf, ";", Nothing)
        Assert.Equal({"SELECT 1 FROM t"}, commands.Select(Function(c) c.CommandText))

        ' True only when every line is a comment; one SQL line makes it False.
        Assert.True(DbExecuteCommand.IsCommentOnly("-- one" & vbCrLf & "-- two"))
        Assert.False(DbExecuteCommand.IsCommentOnly("-- one" & vbCrLf & "SELECT 1"))
    End Sub

    <Fact>
    Public Sub SqlCommandsAreReadBack()
        ' Brackets are removed, and the alias and the WHERE clause are ignored.
        Assert.Equal("Order Details", DbSqlParser.GetQueryObjectFromCommandText("SELECT * FROM [Order Details] od WHERE od.ID = 1"))
        Assert.Equal("dbo.Orders", DbSqlParser.GetQueryObjectFromCommandText("SELECT * FROM dbo.Orders AS o"))
        ' A query over two joined tables has no single object, so the result is Nothing.
        Assert.Null(DbSqlParser.GetQueryObjectFromCommandText("SELECT a FROM t1 JOIN t2 ON t1.id = t2.id"))
        Assert.Equal("Order Details", DbSqlParser.GetQueryObjectFromCommandText("SELECT * FROM ""Order Details"""))
        ' For a statement that is not a query, the word after the verb is returned.
        Assert.Equal("TRANSACTION", DbSqlParser.GetQueryObjectFromCommandText("BEGIN TRANSACTION"))

        Dim fields As New List(Of String)
        ' Fields are split at the top-level commas, with alias text and brackets kept as written.
        DbSqlParser.ParseSelectFields("SELECT id, name AS n, [Order Date] FROM dbo.Orders", fields)
        Assert.Equal({"id", "name AS n", "[Order Date]"}, fields)

        Dim values As New Dictionary(Of String, String)
        ' The template is matched against the actual text with the server's parameter pattern: @id
        ' pairs with 5 and @name with 'abc'. Keys are stored without the @, and quotes on values
        ' are kept.
        DbSqlParser.ExtractParameterValues("EXEC dbo.usp_Orders @id, @name", DbServerFactory.GetServer(DbServerType.SqlServer).SqlParameterPattern, "EXEC dbo.usp_Orders 5, 'abc'", values)
        Assert.Equal({"5", "'abc'"}, {values("id"), values("name")})
        values.Clear()
        ' A line break and indentation in the template still match the single space in the
        ' executed text.
        DbSqlParser.ExtractParameterValues("EXEC dbo.usp_Orders" & vbCrLf & "    @id, @name", DbServerFactory.GetServer(DbServerType.SqlServer).SqlParameterPattern, "EXEC dbo.usp_Orders 5, 'abc'", values)
        Assert.Equal({"5", "'abc'"}, {values("id"), values("name")})
    End Sub

    <Fact>
    Public Sub ValuesAndObjectNamesAreConverted()
        Dim schema As String = Nothing, name As String = Nothing
        ' Both parts come back without their brackets.
        DbSqlHelper.ParseQueryObject("[dbo].[Order Details]", schema, name)
        Assert.Equal({"dbo", "Order Details"}, {schema, name})
        Dim server As DbServer = DbServerFactory.GetServer(DbServerType.SqlServer)
        Assert.Equal("dbo.Orders", server.GetQueryObject("dbo", "Orders"))
        Assert.Equal("dbo.Orders", server.GetCanonicObject("[dbo].[Orders]"))
        ' The N prefix and the quotes are removed.
        Assert.Equal("abc", DbSqlHelper.CmdValueToObject("N'abc'"))
        ' A quoted date string is turned into a Date value.
        Assert.Equal(New Date(2024, 5, 6), DbSqlHelper.SqlValueToExcelValue("'2024-05-06'"))
        Assert.Equal(DbExcelType.DoubleType, DbSqlHelper.GetValueExcelType(1.5))
        Dim number As Integer
        Assert.True(DbSqlHelper.TryParseInteger("42", number))
        Assert.Equal(42, number)
        Assert.False(DbSqlHelper.TryParseInteger("4x", number))
        Dim value As Object = Nothing
        ' With VariantType, the text "1.5" is expected to come back as the number 1.5, not as a
        ' string.
        Assert.True(DbSqlHelper.TryRibbonValueToExcelValue("1.5", DbExcelType.VariantType, value, Nothing))
        Assert.Equal(1.5, value)
        Assert.Equal("SELECT * FROM Bingo", DbSqlHelper.FormatExcelSqlCommandEnd("SELECT * FROM Bingo"))
    End Sub

    <Fact>
    Public Sub FormHelpersSizeGridsAndKeepSettings()
        ' A real Form is shown here, so the test needs a desktop session.
        Using form As New Form() With {.Size = New Size(200, 150)}
            Dim grid As New DataGridView() With {.Dock = DockStyle.Fill}
            grid.Columns.Add("Text", "Text")
            For i As Integer = 1 To 20
                ' Twenty rows of 40 characters overflow a 200 by 150 form, so the resize has to
                ' grow it.
                grid.Rows.Add(New String("x"c, 40))
            Next
            form.Controls.Add(grid)
            form.Show()
            FormService.ResizeFormByDataGridView(form, grid)
            ' The call with an empty grid that is not on the form is expected to leave the earlier
            ' growth in place.
            FormService.ResizeFormAndDataGridViewColumns(form, New DataGridView())
            Assert.True(form.Height > 150)
            Assert.True(grid.Columns(0).Width > TextRenderer.MeasureText(New String("x"c, 40), grid.Font).Width)

            ' The unique name keeps the test from reading a value left by an earlier run.
            Dim name As String = "Answer" & Guid.NewGuid().ToString("N")
            FormSettings.SaveFormProperty(form, name, GetType(Integer), 42)
            FormSettings.SaveFormState(form)
            ' The load follows SaveFormState, so the property must survive that save.
            Assert.Equal(42, CInt(FormSettings.LoadFormProperty(form, name, GetType(Integer), "0")))
        End Using
    End Sub
End Class
