''' <summary>
''' Assembly-internal contract whose two functions return strings for the database name and for
''' listing databases.
''' </summary>
Friend Interface IDbServerQueries
    Function GetDatabaseName() As String
    Function GetDatabases() As String
End Interface
