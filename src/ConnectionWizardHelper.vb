' Supplies a connection wizard with candidate server names for a chosen server, along with further
' connection queries it exposes through IConnectionWizardHelper. Every interface member except
' GetUrlList is implemented by a private forwarder that calls the Friend method of the same name.
' Internal callers and callers holding the interface therefore reach one shared body, and no
' instance state is kept between calls.
Imports System
Imports System.Collections.Generic
Imports Microsoft
Imports Galtario.Utilities

Friend Class ConnectionWizardHelper
    Implements IConnectionWizardHelper


    ''' <summary>
    ''' Builds a new list on every call, so a caller may add to or remove from the result without
    ''' affecting later calls; the names offered depend only on the server's ServerType.
    ''' </summary>
    Friend Function GetServerList(server As DbServer) As ICollection(Of String)

        Dim res As List(Of String) = New List(Of String)()

        ' A null server gives an empty list rather than an exception.
        If server Is Nothing Then Return res

        ' Server types without a Case here fall through and also give an empty list, while a MySql
        ' server, for example, gives the single entry localhost and a SqlServer server gives three
        ' local instance names.
        Select Case server.ServerType
            Case DbServerType.SqlServer
                res.AddRange(New String(2) {".", ".\SQLEXPRESS", "(localdb)\v11.0"})
            Case DbServerType.MySql
                res.AddRange(New String(0) {"localhost"})
        End Select

        Return res
    End Function

    ''' <summary>
    ''' Explicit interface forwarder, a pattern repeated below for the other members, so the Friend
    ''' method stays callable inside the assembly without a cast to the interface.
    ''' </summary>
    Private Function IConnectionWizardHelper_GetServerList(server As DbServer) As ICollection(Of String) Implements IConnectionWizardHelper.GetServerList
        Return GetServerList(server)
    End Function


    Friend Function GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String)
        Dim res As List(Of String) = New List(Of String)()
        Return res
    End Function

    Private Function IConnectionWizardHelper_GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String) Implements IConnectionWizardHelper.GetDatabaseList
        Return GetDatabaseList(connection)
    End Function


    Friend Sub FindServerConnectionString(connection As DbObjectConnection)
    End Sub

    Private Sub IConnectionWizardHelper_FindServerConnectionString(connection As DbObjectConnection) Implements IConnectionWizardHelper.FindServerConnectionString
        FindServerConnectionString(connection)
    End Sub


    Friend Sub FindUserPassword(connection As DbObjectConnection)
    End Sub

    Private Sub IConnectionWizardHelper_FindUserPassword(connection As DbObjectConnection) Implements IConnectionWizardHelper.FindUserPassword
        FindUserPassword(connection)
    End Sub


    Friend Function GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo)
        Dim res As List(Of IChangeConnectionInfo) = New List(Of IChangeConnectionInfo)()
        Return res
    End Function

    Private Function IConnectionWizardHelper_GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo) Implements IConnectionWizardHelper.GetObjectsToChangeConnection
        Return GetObjectsToChangeConnection(connection)
    End Function

    Public Function GetUrlList() As String() Implements IConnectionWizardHelper.GetUrlList
        Return Nothing
    End Function

End Class
