Public Class WizardTests
    <Fact>
    Public Sub MySqlConnectionGoesThroughThePagesAndComesBack()
        Using wizard As New FormConnect()
            wizard.ConnectionData.Connection.SetConnectionString("MySql.Data.MySqlClient", MySqlTestConnection)
            wizard.Show()
            Pump()
            Dim buttons = wizard.PanelButtons.Controls
            Console.WriteLine("next {0} ok {1}", wizard.ButtonNext.Enabled, wizard.ButtonOK.Enabled)
            wizard.ButtonNext.PerformClick()
            Pump()
            Console.WriteLine("next {0} ok {1} {2}", wizard.ButtonNext.Enabled, wizard.ButtonOK.Enabled, DbLastExecuteStatus.LastMessage)
            wizard.ButtonOK.PerformClick()
            Pump()
            Assert.Equal(DialogResult.OK, wizard.DialogResult)
            Console.WriteLine(wizard.ConnectionData.Connection.DatabaseConnectionString)
            Assert.Equal("MySql.Data.MySqlClient", wizard.ConnectionData.Connection.DatabaseProvider.ProviderName)
        End Using
    End Sub
End Class
