''' <summary>
''' Drives FormConnect, the connection wizard, and FormConnectionManager, the main window, through
''' their controls. The tests check page flow, button states, the provider list, and how the
''' wizard's result reaches the table and the saved file. Most of them need a live MySQL server from
''' MySqlTestConnection, whose string holds the password cmpass, with a database cmtest. Wizards
''' that the main window opens modally are answered by OnWizards: its timer thread gives each new
''' wizard the next queued action through BeginInvoke. ShowMainWindow opens the main window on a
''' temporary app.config.
''' </summary>
Public Class WizardTests
    ''' <summary>
    ''' Controls(0) of PanelPages is the provider page; Controls(1), used below, is the connection
    ''' page.
    ''' </summary>
    Private Shared Function ProviderPage(ByVal wizard As FormConnect) As PageProvider
        Return CType(wizard.PanelPages.Controls(0), PageProvider)
    End Function

    <Fact>
    Public Sub MySqlConnectionGoesThroughThePagesAndComesBack()
        Using wizard As New FormConnect()
            wizard.ConnectionData.Connection.SetConnectionString("MySql.Data.MySqlClient", MySqlTestConnection)
            wizard.Show()
            Pump()
            ' The provider page preselects the row of the connection's provider, found here
            ' through the selected row's index into ProviderList.
            Assert.Equal("MySql.Data.MySqlClient", ProviderPage(wizard).ProviderList(ProviderPage(wizard).TableProviders.SelectedRows(0).Index).Provider.ProviderName)
            Assert.False(wizard.ButtonOK.Enabled)
            wizard.ButtonNext.PerformClick()
            Pump()
            Dim combo As ComboBox = CType(wizard.PanelPages.Controls(1), PageConnectDB).ComboBoxDatabase
            ' The combo box is kept so its dropdown can still be driven after OK has closed the
            ' wizard.
            wizard.ButtonOK.PerformClick()
            Assert.Equal(DialogResult.OK, wizard.DialogResult)
            Assert.Equal("MySql.Data.MySqlClient", wizard.ConnectionData.Connection.DatabaseProvider.ProviderName)
            Assert.EndsWith(";Database=cmtest", wizard.ConnectionData.Connection.DatabaseConnectionString)

            ' The database list of a database that cannot be opened keeps that database.
            wizard.ConnectionData.Connection.Database = "cm_missing"
            ' OnDropDown is protected, so reflection calls it to fill the list as opening the
            ' dropdown would; with a database that cannot be opened, the list still lists cmtest
            ' and the chosen name stays cm_missing.
            GetType(ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
            Assert.Contains("cmtest", combo.Items.Cast(Of Object)().Select(Function(item) combo.GetItemText(item)))
            Assert.Equal("cm_missing", wizard.ConnectionData.Connection.Database)
        End Using
    End Sub

    <Fact>
    Public Sub ProviderListKeepsWizardProvidersInComparerOrder()
        Using wizard As New FormConnect()
            ' ProviderList holds entries that carry a DbProvider; only the providers are compared.
            Dim providers As List(Of DbProvider) = ProviderPage(wizard).ProviderList.Select(Function(info) info.Provider).ToList()
            Assert.Contains(providers, Function(p) p.ProviderName = "MySql.Data.MySqlClient")
            Assert.Contains(providers, Function(p) p.ProviderName = "System.Data.SqlServerCe.4.0")
            Assert.All(providers, Sub(p) Assert.True(p.ShowInConnectionWizard AndAlso p.Installed))
            Assert.DoesNotContain(providers, Function(p) p.ProviderName = "System.Data.SqlClient")
            ' Each neighbouring pair must compare strictly below zero, so the list follows
            ' DbProviderComparer and no two entries compare equal.
            For i As Integer = 1 To providers.Count - 1
                Assert.True(New DbProviderComparer().Compare(providers(i - 1), providers(i)) < 0)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub NextAndOkWaitForACompleteStep()
        Using wizard As New FormConnect()
            ' Replacing cmpass with wrong gives a connection whose test fails on the connection
            ' page.
            wizard.ConnectionData.Connection.SetConnectionString("MySql.Data.MySqlClient", MySqlTestConnection.Replace("cmpass", "wrong"))
            wizard.Show()
            Pump()
            wizard.ButtonNext.PerformClick()
            Pump()
            ' With the failing connection both Next and OK are disabled, and a click on OK leaves
            ' DialogResult at None.
            Assert.False(wizard.ButtonNext.Enabled)
            Assert.False(wizard.ButtonOK.Enabled)
            wizard.ButtonOK.PerformClick()
            Assert.Equal(DialogResult.None, wizard.DialogResult)
            ' Setting the right password on the connection object and pumping messages is enough
            ' for the page to enable OK again; Back then returns to the provider page, where Next
            ' is enabled.
            wizard.ConnectionData.Connection.Password = "cmpass"
            Pump()
            Assert.True(wizard.ButtonOK.Enabled)
            wizard.ButtonBack.PerformClick()
            Assert.True(wizard.ButtonNext.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SqlServerOleDbComesBackAsSqlClient()
        Using wizard As New FormConnect()
            ' With no provider name, Provider=SQLOLEDB is mapped to System.Data.SqlClient, and the
            ' Provider key is dropped while the other keys keep their order.
            wizard.ConnectionData.Connection.SetConnectionString(Nothing, "Provider=SQLOLEDB;Data Source=srv;Initial Catalog=Shop;Integrated Security=SSPI")
            Assert.Equal("System.Data.SqlClient", wizard.ConnectionData.Connection.DatabaseProvider.ProviderName)
            Assert.Equal("Data Source=srv;Initial Catalog=Shop;Integrated Security=SSPI", wizard.ConnectionData.Connection.DatabaseConnectionString)
        End Using
    End Sub

    ''' <summary>
    ''' Drives the modal wizards that the main window opens: each one shown takes the next
    ''' action, or Cancel when none is left.
    ''' </summary>
    Private Shared Function OnWizards(ByVal ParamArray actions() As Action(Of FormConnect)) As IDisposable
        ' pending gives out actions in the order passed; seen makes each wizard instance take one
        ' action, although the timer ticks every 200 ms while it stays open.
        Dim pending As New Queue(Of Action(Of FormConnect))(actions)
        Dim seen As New HashSet(Of FormConnect)
        Return New Threading.Timer(Sub()
                                       Dim wizard As FormConnect = Application.OpenForms.OfType(Of FormConnect)().FirstOrDefault()
                                       ' A wizard without a handle yet is skipped before it is
                                       ' added to seen, so a later tick picks it up once the
                                       ' handle exists.
                                       If wizard Is Nothing OrElse Not wizard.IsHandleCreated OrElse Not seen.Add(wizard) Then Return
                                       ' Once the queue is empty, each further wizard gets Cancel.
                                       Dim action As Action(Of FormConnect) = If(pending.Count > 0, pending.Dequeue(), Sub(w) w.ButtonCancel.PerformClick())
                                       ' The action runs on the wizard's UI thread; if it leaves
                                       ' the wizard open, Cancel closes it so the modal call in
                                       ' the main window returns.
                                       wizard.BeginInvoke(Sub()
                                                              action(wizard)
                                                              If wizard.Visible Then wizard.ButtonCancel.PerformClick()
                                                          End Sub)
                                   End Sub, Nothing, 200, 200)
    End Function

    ''' <summary>
    ''' The main window on a file with the one row "Main".
    ''' </summary>
    Private Shared Function ShowMainWindow() As FormConnectionManager
        ' The one row is a SqlClient connection named Main, so the tests can change it or add a
        ' second row after it.
        Return OpenForm(TempFile("app.config", "<configuration><connectionStrings><add name=""Main"" connectionString=""Data Source=a"" providerName=""System.Data.SqlClient"" /></connectionStrings></configuration>"))
    End Function

    <Fact>
    Public Sub ChangeButtonRunsTheWizardOnTheRow()
        Using form As FormConnectionManager = ShowMainWindow()
            Dim grid As DataGridView = form.TableConnections
            ' Cancel changes nothing.
            Using OnWizards()
                Click(grid, form.ColumnChange.Index, 0)
            End Using
            ' GetChanges returns Nothing when the table holds no changed rows, so Cancel left the
            ' row untouched.
            Assert.Null(form.ConnectionStrings.GetChanges())

            Using OnWizards(FinishWithMySql)
                ' The row keeps the name Main, while its provider and string come from the wizard.
                Click(grid, form.ColumnChange.Index, 0)
            End Using
            Dim row As DataRow = form.ConnectionStrings.Rows(0)
            Assert.Equal({"Main", "MySql.Data.MySqlClient"}, {row("Name"), row("ProviderName")})
            Assert.Contains("Database=cmtest", CStr(row("ConnectionString")))
            ' Saving writes the wizard's provider name into the file's add element.
            form.MenuItemFileSave.PerformClick()
            Assert.Contains("providerName=""MySql.Data.MySqlClient""", IO.File.ReadAllText(form.FileName))
        End Using
    End Sub

    <Fact>
    Public Sub EnteringTheNewRowRunsTheWizardOnce()
        ' Cancel: one wizard, and the table is as it was.
        Using form As FormConnectionManager = ShowMainWindow()
            Dim shown As Integer = 0
            ' Two actions are queued, but each only counts and leaves the wizard to be cancelled,
            ' so shown = 1 proves a single wizard opened for the new row.
            Using OnWizards(Sub(wizard) shown += 1, Sub(wizard) shown += 1)
                Click(form.TableConnections, form.ColumnProviderName.Index, form.TableConnections.NewRowIndex)
            End Using
            Assert.Equal(1, shown)
            ' After Cancel the new row is not kept and the table has no changes.
            Assert.Null(form.ConnectionStrings.GetChanges())
        End Using

        ' OK adds an enabled row with a generated name.
        Using form As FormConnectionManager = ShowMainWindow()
            Using OnWizards(FinishWithMySql)
                Click(form.TableConnections, form.ColumnProviderName.Index, form.TableConnections.NewRowIndex)
            End Using
            Assert.Equal(2, form.ConnectionStrings.Rows.Count)
            Dim row As DataRow = form.ConnectionStrings.Rows(1)
            ' The added row gets the generated name New1, the wizard's provider and Enabled set to
            ' True.
            Assert.Equal({"New1", "MySql.Data.MySqlClient", True}, {row("Name"), row("ProviderName"), row("Enabled")})
        End Using

        ' The new row of a file without connection strings has no row above it.
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", "<configuration />"))
            Using OnWizards(FinishWithMySql)
                Click(form.TableConnections, form.ColumnProviderName.Index, form.TableConnections.NewRowIndex)
            End Using
            ' Single also proves that only the new row exists.
            Assert.Equal("New1", form.ConnectionStrings.Rows.Cast(Of DataRow)().Single()("Name"))
        End Using

        ' A deleted row does not stop the name from being generated.
        Using form As FormConnectionManager = ShowMainWindow()
            ' Delete only marks the row, so it stays at index 0 and the added row lands at index
            ' 1; New1 is still generated with a deleted row in the table.
            form.ConnectionStrings.Rows(0).Delete()
            Using OnWizards(FinishWithMySql)
                Click(form.TableConnections, form.ColumnProviderName.Index, form.TableConnections.NewRowIndex)
            End Using
            Assert.Equal("New1", form.ConnectionStrings.Rows(1)("Name"))
        End Using
    End Sub
End Class
