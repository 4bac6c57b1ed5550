' Stand-in for SQL Server Compact 4.0 (see README): the connection and its commands hand the
' work to a SQLite connection on the same file.
Imports System.Data.Common
Imports System.Security.Cryptography
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe
    Public Class SqlCeConnection
        Inherits DbConnection

        ' A database created with a password keeps the password's hash in this table.
        Friend Const PasswordTable As String = "SqlCeStandInPassword"
        Friend Inner As New SqliteConnection()
        Private _ConnectionString As String

        Public Overrides Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        Friend ReadOnly Property Setting(ByVal key As String) As String
            Get
                Dim builder As New DbConnectionStringBuilder() With {.ConnectionString = _ConnectionString}
                Dim value As Object = Nothing
                If builder.TryGetValue(key, value) Then Return CStr(value)
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return IO.Path.GetFullPath(Setting("Data Source"))
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Friend Shared Function Hash(ByVal password As String) As String
            Using sha As SHA256 = SHA256.Create()
                Return Convert.ToBase64String(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(password)))
            End Using
        End Function

        ''' <summary>
        ''' Opens the file; a missing file or a wrong password is refused as the engine does.
        ''' </summary>
        Public Overrides Sub Open()
            If String.IsNullOrEmpty(Setting("Data Source")) OrElse Not IO.File.Exists(DataSource) Then
                Throw New SqlCeException(String.Format("The database file cannot be found. Check the path to the database. [ Data Source = {0} ]", Setting("Data Source")), -2147467259, 25046)
            End If
            OpenFile()
            Dim stored As Object
            Using command As New SqliteCommand("SELECT Hash FROM " & PasswordTable, Inner)
                Try
                    stored = command.ExecuteScalar()
                Catch ex As SqliteException
                    stored = Nothing
                End Try
            End Using
            Dim password As String = Setting("Password")
            ' Only the hash row in PasswordTable is compared, and a file without that table, or
            ' any SqliteException while reading it, lets any password through. SQL Server Compact
            ' instead encrypts the file with the password.
            If stored IsNot Nothing AndAlso Not String.Equals(CStr(stored), Hash(If(password, "")), StringComparison.Ordinal) Then
                Inner.Close()
                Throw New SqlCeException("The specified password does not match the database password. [ Data Source = " & Setting("Data Source") & " ]", -2147217843, 25028)
            End If
        End Sub

        ''' <summary>
        ''' Opens the SQLite file that stands for the database, with no password check.
        ''' </summary>
        Friend Sub OpenFile()
            Inner.ConnectionString = New DbConnectionStringBuilder() From {{"Data Source", DataSource}, {"Version", "3"}}.ConnectionString
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' This hands back a SqliteTransaction, where SQL Server Compact gives a SqlCeTransaction.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Return Inner.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCeCommand() With {.Connection = Me}
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeCommand
        Inherits DbCommand

        Private ReadOnly Inner As New SqliteCommand()
        Private Owner As SqlCeConnection

        Public Overrides Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return Inner.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                Inner.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return Inner.CommandType
            End Get
            Set(ByVal value As CommandType)
                Inner.CommandType = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Owner
            End Get
            Set(ByVal value As DbConnection)
                Owner = CType(value, SqlCeConnection)
                Inner.Connection = If(Owner Is Nothing, Nothing, Owner.Inner)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                ' The collection and its parameters are SQLite types here, not
                ' SqlCeParameterCollection and SqlCeParameter as in SQL Server Compact.
                Return Inner.Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Inner.Transaction
            End Get
            Set(ByVal value As DbTransaction)
                Inner.Transaction = CType(value, SqliteTransaction)
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return Inner.UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                Inner.UpdatedRowSource = value
            End Set
        End Property

        Public Overrides Sub Cancel()
            Inner.Cancel()
        End Sub

        Public Overrides Sub Prepare()
            Inner.Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return Inner.CreateParameter()
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            ' The reader returned is a SqliteDataReader, not a SqlCeDataReader.
            Return Inner.ExecuteReader(behavior)
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return Inner.ExecuteScalar()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
