' Carries an informational database message as text. The text is either given directly or read
' late-bound from a provider's event arguments.
Imports System.Text

Public Class DbInfoMessageEventArgs
    Inherits EventArgs

    Private _Message As String

    Public ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property

    Public Sub New(message As String)
        _Message = message
    End Sub

    Public Sub New(eventArgs As EventArgs)
        If eventArgs Is Nothing Then
            Exit Sub
        End If

        ' If the expected members are missing, these exceptions are swallowed and Message stays
        ' Nothing, as it also does for a null argument.
        Try
            Dim str As String = eventArgs.GetType().ToString()
            ' MySQL info events hold an errors collection rather than a single message, so each
            ' entry's Message is added on its own line. Other providers are read through a Message
            ' property.
            If str = "MySql.Data.MySqlClient.MySqlInfoMessageEventArgs" Then
                Dim errors() As Object = CType(CallByName(eventArgs, "errors", CallType.Get), Object())
                Dim messages = New StringBuilder()
                Dim i As Integer
                For i = 0 To errors.Length - 1
                    messages.AppendLine(CType(CallByName(errors(i), "Message", CallType.Get), String))
                Next i
                _Message = messages.ToString()
            Else
                _Message = CType(CallByName(eventArgs, "Message", CallType.Get), String)
            End If

        Catch ex As ArgumentException
        Catch ex As MissingMemberException
        End Try
    End Sub
End Class
