Public Class ServerTests
    <Fact>
    Public Sub MySqlConnectionTestsOkAndListsDatabases()
        Dim connection As New DbObjectConnection()
        connection.SetConnectionString("MySql.Data.MySqlClient", MySqlTestConnection)
        Assert.Equal(DbExecuteStatus.Ok, DbLoader.TestConnection(connection, True, 10))
        Dim databases As New List(Of String)
        Assert.True(DbLoader.LoadDatabases(connection, databases))
        Assert.Contains("cmtest", databases)
    End Sub
End Class
