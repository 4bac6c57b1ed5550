''' <summary>
''' Describes one sheet's list object and its server, database, user and query, with a settable
''' Apply flag and a ChangeConnection method that takes a DbObjectConnection.
''' </summary>
Public Interface IChangeConnectionInfo
	Property Apply() As Boolean
	ReadOnly Property SheetName() As String
	ReadOnly Property ListObjectName() As String
	ReadOnly Property Server() As String
	ReadOnly Property Database() As String
	ReadOnly Property UserName() As String
	ReadOnly Property QueryObject() As String

	Sub ChangeConnection(connection As DbObjectConnection)
End Interface
