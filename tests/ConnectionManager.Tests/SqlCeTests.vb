''' <summary>
''' Exercises SQL Server Compact files end to end. DbSqlCeHelper creates, compacts and repairs an
''' encrypted, password-protected file, and DbLoader tests connections to it. Two forms that create
''' a file are driven too: the create dialog on its own and the same dialog opened from the wizard's
''' connection page. Each test works in its own TempFile folder. The form tests show each form and
''' call Pump so handles exist before buttons are clicked. The nested dialog in the last test is
''' modal, so a timer thread fills it through BeginInvoke while the create button's click is still
''' running.
''' </summary>
Public Class SqlCeTests
    Private Const CeProvider As String = "System.Data.SqlServerCe.4.0"

    <Fact>
    Public Sub CreateTestCompactAndRepairADatabase()
        Dim fileName As String = TempFile("shop.sdf", Nothing)
        ' The create string carries locale, case sensitivity, encryption and password; Compact and
        ' Repair below use the same string, so they open the file with that password.
        Dim connectionString As String = "Data Source='" & fileName & "';LCID=1033;Case Sensitive=False;Encrypt=True;Encryption mode=Platform Default;Password=secret"
        Dim message As String = Nothing
        Assert.True(DbSqlCeHelper.CreateDatabase(CeProvider, connectionString, message))
        Assert.True(IO.File.Exists(fileName))
        ' A second create on the same path returns False and reports through the ByRef message
        ' instead of replacing the file.
        Assert.False(DbSqlCeHelper.CreateDatabase(CeProvider, connectionString, message))
        Assert.Contains("already exists", message)

        Dim connection As New DbObjectConnection()
        connection.SetConnectionString(CeProvider, "Data Source=" & fileName & ";Password=secret")
        Assert.Equal(DbExecuteStatus.Ok, DbLoader.TestConnection(connection, True, -1))
        connection.Password = "wrong"
        ' A wrong password gives the specific LoginNotFound status, not just any status other than
        ' Ok.
        Assert.Equal(DbExecuteStatus.LoginNotFound, DbLoader.TestConnection(connection, True, -1))

        Assert.True(DbSqlCeHelper.ExecuteEngineCommand(CeProvider, connectionString, "Compact", message))
        Assert.True(DbSqlCeHelper.ExecuteEngineCommand(CeProvider, connectionString, "Repair", message))
        ' With "secret" replaced by "wrong" the engine cannot open the file, so the command
        ' returns False.
        Assert.False(DbSqlCeHelper.ExecuteEngineCommand(CeProvider, connectionString.Replace("secret", "wrong"), "Compact", message))
    End Sub

    <Fact>
    Public Sub CreateDatabaseFormCreatesTheFileWithThePassword()
        ' No text is given, so only the folder exists; the form adds .sdf to the name without
        ' extension.
        Dim fileName As String = TempFile("new", Nothing)
        Using form As New FormCreateSqlServerCeDatabase()
            form.Provider = DbProviders.SqlServerCeNetProvider
            form.FileName = fileName
            form.Show()
            Pump()
            form.TextBoxPassword.Text = "pw"
            form.TextBoxConfirmPassword.Text = "pw"
            ' ValidateChildren runs the Validating handlers of the password boxes, as leaving them
            ' would, before OK is pressed.
            form.ValidateChildren()
            form.ButtonOK.PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
            Assert.True(IO.File.Exists(fileName & ".sdf"))
            ' The form's ConnectionString puts the encryption keys before the password, in the
            ' order asserted.
            Assert.Contains(";Encrypt=True;Encryption mode=Platform Default;Password=pw", form.ConnectionString)
        End Using
        ' The wizard's connection page takes the new file and hands it back.
        Using wizard As New FormConnect()
            wizard.ConnectionData.Connection.SetConnectionString(CeProvider, "Data Source=" & fileName & ".sdf;Password=pw")
            wizard.Show()
            Pump()
            ' The provider page already holds the CE provider from SetConnectionString, so Next
            ' goes straight to the connection page.
            wizard.ButtonNext.PerformClick()
            Pump()
            wizard.ButtonOK.PerformClick()
            Assert.Equal(DialogResult.OK, wizard.DialogResult)
            Assert.Equal(CeProvider, wizard.ConnectionData.Connection.DatabaseProvider.ProviderName)
            ' The string comes back as it was set, with no keys added or reordered.
            Assert.Equal("Data Source=" & fileName & ".sdf;Password=pw", wizard.ConnectionData.Connection.DatabaseConnectionString)
        End Using
    End Sub

    <Fact>
    Public Sub CreateDatabaseOnTheWizardPageConnectsWithItsPassword()
        ' A name without extension: the dialog adds ".sdf", and the page takes that name.
        Dim fileName As String = TempFile("created", Nothing)
        Using wizard As New FormConnect()
            wizard.ConnectionData.Connection.SetConnectionString(CeProvider, "Data Source=" & fileName)
            wizard.Show()
            Pump()
            wizard.ButtonNext.PerformClick()
            Pump()
            ' The create dialog opened by ButtonCreateDatabase is modal, so this action cannot
            ' follow the click and is run on the dialog from the timer instead.
            Dim create As Action(Of FormCreateSqlServerCeDatabase) = Sub(form)
                                                                          form.TextBoxPassword.Text = "Pw;123"
                                                                          form.TextBoxConfirmPassword.Text = "Pw;123"
                                                                          form.ValidateChildren()
                                                                          form.ButtonOK.PerformClick()
                                                                      End Sub
            ' Every 200 ms the timer thread looks for a visible create dialog and marshals the
            ' action onto the dialog's UI thread; disposing the timer when the click returns stops
            ' further ticks.
            Using New Threading.Timer(Sub()
                                          Dim form As FormCreateSqlServerCeDatabase = Application.OpenForms.OfType(Of FormCreateSqlServerCeDatabase)().FirstOrDefault()
                                          If form IsNot Nothing AndAlso form.IsHandleCreated AndAlso form.Visible Then form.BeginInvoke(create, form)
                                      End Sub, Nothing, 200, 200)
                ' Controls(1) of PanelPages is the connection page that Next has just shown.
                CType(wizard.PanelPages.Controls(1), PageConnectDB).ButtonCreateDatabase.PerformClick()
            End Using
            Assert.True(IO.File.Exists(fileName & ".sdf"))
            Assert.True(wizard.ButtonOK.Enabled)
            wizard.ButtonOK.PerformClick()
            ' The password contains a semicolon, so the page writes it quoted, as
            ' Password="Pw;123"; unquoted, the semicolon would end the value at Pw.
            Assert.Equal("Data Source=" & fileName & ".sdf;Password=""Pw;123""", wizard.ConnectionData.Connection.DatabaseConnectionString)
        End Using
    End Sub
End Class
