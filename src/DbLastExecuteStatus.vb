' Keeps the outcome of the most recent execution in shared state for the whole application domain.
' Any code can read it, but only code in the same assembly can set it. The status starts as
' NotInitialized and the message as Nothing.
Option Strict On
Option Explicit On
Option Infer Off

Public NotInheritable Class DbLastExecuteStatus
    Private Shared _LastMessage As String
    Private Shared _LastStatus As DbExecuteStatus = DbExecuteStatus.NotInitialized
    Private Sub New()
    End Sub

    Public Shared Property LastStatus() As DbExecuteStatus
        Get
            Return _LastStatus
        End Get
        Friend Set(ByVal value As DbExecuteStatus)
            _LastStatus = value
        End Set
    End Property

    Public Shared Property LastMessage() As String
        Get
            Return _LastMessage
        End Get
        Friend Set(ByVal value As String)
            _LastMessage = value
        End Set
    End Property

End Class
