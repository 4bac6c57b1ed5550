' Routes info-message events from ADO.NET connections to one handler that receives
' DbInfoMessageEventArgs. AddInfoMessageHandler wraps the caller's handler in a new instance and
' subscribes that instance's InfoMessageHandler to the connection's InfoMessage event. Each
' provider-specific argument is then converted into message text. InternalInfoMessageHandler lets
' the program raise its own messages through the same handler, with the wrapper as sender.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Reflection

Public Class DbInfoMessageHandler
    Private _InfoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)

    Public Sub New(infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs))
        _InfoMessageHandler = infoMessageHandler
    End Sub

    Public Sub InfoMessageHandler(sender As Object, e As EventArgs)
        If _InfoMessageHandler Is Nothing Then
            Exit Sub
        End If

        ' Passes the sender on unchanged and converts only the provider arguments.
        _InfoMessageHandler.Invoke(sender, New DbInfoMessageEventArgs(e))
    End Sub

    Public Sub InternalInfoMessageHandler([message] As String)
        If _InfoMessageHandler Is Nothing Then
            Exit Sub
        End If

        _InfoMessageHandler.Invoke(Me, New DbInfoMessageEventArgs([message]))
    End Sub

    ''' <summary>
    ''' Returns Nothing only when no handler is given. Otherwise it returns the wrapper, even when
    ''' no event was found or subscribing failed.
    ''' </summary>
    Friend Shared Function AddInfoMessageHandler(connection As DbConnection,
                                                 infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) _
            As DbInfoMessageHandler
        If infoMessageHandler Is Nothing Then
            Return Nothing
        End If

        Dim handler = New DbInfoMessageHandler(infoMessageHandler)

        Try
            ' Types are compared by full name, so a subclass of these connection types falls
            ' through to the reflection branch.
            Dim str As String = connection.GetType().ToString()
            If str = GetType(SqlConnection).ToString() Then
                Dim connectionSql = CType(connection, SqlConnection)
                ' Removing before adding keeps this delegate from being attached twice to the same
                ' event.
                RemoveHandler connectionSql.InfoMessage, AddressOf handler.InfoMessageHandler
                AddHandler connectionSql.InfoMessage, AddressOf handler.InfoMessageHandler
            ElseIf str = GetType(OleDbConnection).ToString() Then
                Dim connectionOleDb = CType(connection, OleDbConnection)
                RemoveHandler connectionOleDb.InfoMessage, AddressOf handler.InfoMessageHandler
                AddHandler connectionOleDb.InfoMessage, AddressOf handler.InfoMessageHandler
            ElseIf str = GetType(OdbcConnection).ToString() Then
                Dim connectionOdbc = CType(connection, OdbcConnection)
                RemoveHandler connectionOdbc.InfoMessage, AddressOf handler.InfoMessageHandler
                AddHandler connectionOdbc.InfoMessage, AddressOf handler.InfoMessageHandler
            Else
                Try
                    Dim connectionEvent As EventInfo = connection.GetType().GetEvent("InfoMessage")
                    If connectionEvent Is Nothing Then
                        Exit Try
                    End If

                    Dim connectionEventHandlerType As Type = connectionEvent.EventHandlerType

                    Dim handlerMethod As MethodInfo = handler.GetType().GetMethod("InfoMessageHandler")
                    If handlerMethod Is Nothing Then
                        Exit Try
                    End If

                    ' InfoMessageHandler takes Object and EventArgs, so it can bind to event
                    ' delegates whose argument type derives from EventArgs. An incompatible
                    ' signature raises ArgumentException, which is caught below and leaves the
                    ' event unsubscribed.
                    Dim connectionHandler As [Delegate] = [Delegate].CreateDelegate(
                        connectionEventHandlerType, handler, handlerMethod)

                    connectionEvent.RemoveEventHandler(connection, connectionHandler)
                    connectionEvent.AddEventHandler(connection, connectionHandler)
                Catch ex As ArgumentException
                Catch ex As MemberAccessException
                Catch ex As AmbiguousMatchException
                Catch ex As Security.SecurityException
                End Try
            End If
        Catch ex As InvalidCastException
        End Try

        Return handler
    End Function

End Class
