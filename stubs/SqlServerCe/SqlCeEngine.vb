' Stand-in for SQL Server Compact 4.0 (see README): the engine commands create, compact and
' check the SQLite file that stands for the .sdf database.
Imports System.Data.Common

Namespace System.Data.SqlServerCe
    Public Class SqlCeEngine
        Implements IDisposable

        Private ReadOnly Connection As New SqlCeConnection()

        Public Sub New(ByVal connectionString As String)
            Connection.ConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' Creates the file; an existing file is an error. A password is kept as its hash.
        ''' </summary>
        Public Sub CreateDatabase()
            If IO.File.Exists(Connection.DataSource) Then
                Throw New SqlCeException("The database file already exists. [ Data Source = " & Connection.Setting("Data Source") & " ]", -2147467259, 25114)
            End If
            Mono.Data.Sqlite.SqliteConnection.CreateFile(Connection.DataSource)
            Dim password As String = Connection.Setting("Password")
            If String.IsNullOrEmpty(password) Then Return
            Connection.OpenFile()
            Using command As DbCommand = Connection.Inner.CreateCommand()
                command.CommandText = "CREATE TABLE " & SqlCeConnection.PasswordTable & " (Hash TEXT NOT NULL)"
                command.ExecuteNonQuery()
                command.CommandText = "INSERT INTO " & SqlCeConnection.PasswordTable & " (Hash) VALUES (@hash)"
                Dim parameter As DbParameter = command.CreateParameter()
                parameter.ParameterName = "@hash"
                parameter.Value = SqlCeConnection.Hash(password)
                command.Parameters.Add(parameter)
                command.ExecuteNonQuery()
            End Using
            Connection.Close()
        End Sub

        ''' <summary>
        ''' Rebuilds the file in place, or into destination when one is given.
        ''' </summary>
        Public Sub Compact(ByVal destination As String)
            Run(If(String.IsNullOrEmpty(destination), "VACUUM", "VACUUM INTO @destination"), destination)
        End Sub

        ''' <summary>
        ''' Checks the file and rebuilds it when the check finds a fault.
        ''' </summary>
        Public Sub Repair(ByVal destination As String, ByVal options As Integer)
            If Not String.Equals(CStr(Run("PRAGMA integrity_check", Nothing)), "ok", StringComparison.OrdinalIgnoreCase) Then Compact(destination)
        End Sub

        Private Function Run(ByVal commandText As String, ByVal destination As String) As Object
            Connection.Open()
            Try
                Using command As DbCommand = Connection.CreateCommand()
                    command.CommandText = commandText
                    Dim parameter As DbParameter = command.CreateParameter()
                    parameter.ParameterName = "@destination"
                    parameter.Value = destination
                    command.Parameters.Add(parameter)
                    Return command.ExecuteScalar()
                End Using
            Finally
                Connection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class
End Namespace
