''' <summary>
''' Holds the state of one connection setup: the DbObjectConnection being built, a wizard helper,
''' the initial directory, a timeout, SQL text and script execution flags. The connection object is
''' created once in the constructor and cannot be replaced, while the other values are settable
''' properties.
''' </summary>
Public Class DbConnectionData
    Public Sub New()
        _Connection = New DbObjectConnection()
        ' Starts at -1 rather than zero until a caller sets a timeout.
        ConnectionTimeout = -1
        ' A default helper is set so Helper is not Nothing before a caller replaces it.
        Helper = New ConnectionWizardHelper()
    End Sub

    Public ReadOnly Property Connection() As DbObjectConnection
        Get
            Return _Connection
        End Get
    End Property

    Private _Connection As DbObjectConnection

    Public Property InitialDirectory() As String
        Get
            Return _InitialDirectory
        End Get
        Set
            _InitialDirectory = Value
            ' Keeps the connection's directory equal to this one; setting
            ' Connection.CurrentDirectory directly does not update this property.
            Connection.CurrentDirectory = Value
        End Set
    End Property

    Private _InitialDirectory As String

    Public Property KeepDatabasePath() As Boolean
        Get
            Return _KeepDatabasePath
        End Get
        Set
            _KeepDatabasePath = Value
        End Set
    End Property

    Private _KeepDatabasePath As Boolean

    Public Property ConnectionTimeout() As Integer
        Get
            Return _ConnectionTimeout
        End Get
        Set
            _ConnectionTimeout = Value
        End Set
    End Property

    Private _ConnectionTimeout As Integer

    Public Property Helper() As IConnectionWizardHelper
        Get
            Return _Helper
        End Get
        Set
            _Helper = Value
        End Set
    End Property

    Private _Helper As IConnectionWizardHelper

    Public Property SQL() As String
        Get
            Return _SQL
        End Get
        Set
            _SQL = Value
        End Set
    End Property

    Private _SQL As String
    Friend Property ScriptExecuteConfirmMessage() As String
        Get
            Return _ScriptExecuteConfirmMessage
        End Get
        Set
            _ScriptExecuteConfirmMessage = Value
        End Set
    End Property

    Private _ScriptExecuteConfirmMessage As String
    Friend Property ScriptExecuted() As Boolean
        Get
            Return _ScriptExecuted
        End Get
        Set
            _ScriptExecuted = Value
        End Set
    End Property

    Private _ScriptExecuted As Boolean
End Class
