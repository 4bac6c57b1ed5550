' Stand-in for SQL Server Compact 4.0 (see README): connections open the .sdf file named by
' Data Source as a SQLite database through Mono.Data.Sqlite.
Imports System.Data.Common

Namespace System.Data.SqlServerCe
    Public NotInheritable Class SqlCeProviderFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlCeProviderFactory()

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlCeConnection()
        End Function
    End Class

    ''' <summary>
    ''' The error of the stand-in: ErrorCode is the HRESULT and NativeError the engine's number.
    ''' </summary>
    Public Class SqlCeException
        Inherits DbException

        Public Sub New(ByVal message As String, ByVal errorCode As Integer, ByVal nativeError As Integer)
            MyBase.New(message, errorCode)
            Me.NativeError = nativeError
        End Sub

        Public ReadOnly Property NativeError As Integer
    End Class
End Namespace
