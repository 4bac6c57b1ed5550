' Contract for connection-wizard helpers that list servers, databases and URLs. It also does
' lookups on a DbObjectConnection and collects the objects that could change connection.
Imports System.Collections.Generic

Public Interface IConnectionWizardHelper
	Function GetServerList(server As DbServer) As ICollection(Of String)
	Function GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String)
	Sub FindServerConnectionString(connection As DbObjectConnection)
	Sub FindUserPassword(connection As DbObjectConnection)
	Function GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo)
	Function GetUrlList() As String()
End Interface
