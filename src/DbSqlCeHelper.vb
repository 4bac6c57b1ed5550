' Runs a SQL Server Compact engine command through reflection, reaching the engine type through
' the assembly of an ADO.NET provider factory, so no compile-time reference to it is needed.
' CreateDatabase is one such command. ExecuteEngineCommand resolves the factory by provider name,
' loads its assembly, creates the engine with the connection string and calls the named method
' late-bound. Any caught failure is reported through message with a False result.
Imports System.Data.Common
Imports System.Configuration

Public NotInheritable Class DbSqlCeHelper
    Private Sub New()
    End Sub
    Public Shared Function CreateDatabase(providerName As String, connectionString As String, ByRef message As String) As Boolean
        Return ExecuteEngineCommand(providerName, connectionString, "CreateDatabase", message)
    End Function

    Public Shared Function ExecuteEngineCommand(providerName As String, connectionString As String, command As String, ByRef message As String) As Boolean
        Dim t As Type = Nothing
        Dim instance As Object = Nothing
        Dim factory As DbProviderFactory = Nothing
        Try
            factory = DbProviderFactories.GetFactory(providerName)
            Dim assembly As Reflection.Assembly = Reflection.Assembly.Load(factory.[GetType]().Assembly.FullName)
            ' This yields Nothing if the assembly lacks the engine type; CreateInstance then
            ' throws an ArgumentNullException, which the SystemException handler below catches.
            t = assembly.GetType("System.Data.SqlServerCe.SqlCeEngine")
        Catch ex As DbException
            message = ex.Message
            Return False
        Catch ex As ArgumentException
            message = ex.Message
            Return False
        Catch ex As System.IO.IOException
            message = ex.Message
            Return False
        Catch ex As ConfigurationException
            message = ex.Message
            Return False
        Finally
            If factory IsNot Nothing Then
                factory = Nothing
            End If
        End Try
        Try
            instance = Activator.CreateInstance(t, New Object() {connectionString})
            ' Compact gets an empty string argument and Repair gets an empty string and 2; every
            ' other command name is called with no arguments.
            Select Case command
                Case "Compact"
                    CallByName(instance, command, CallType.Method, String.Empty)
                    Exit Select
                Case "Repair"
                    CallByName(instance, command, CallType.Method, String.Empty, 2)
                    Exit Select
                Case Else
                    CallByName(instance, command, CallType.Method)
                    Exit Select
            End Select
            Return True
        Catch ex As System.SystemException
            message = ex.Message
            Return False
        Finally
            ' The engine is disposed whether or not the command succeeded.
            If instance IsNot Nothing Then
                CallByName(instance, "Dispose", CallType.Method)
            End If
        End Try
    End Function

End Class
