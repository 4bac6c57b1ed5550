''' <summary>
''' Holds connection data and two step flags, StepComplete and HasNextStep, whose setters call the
''' UpdateButtons delegate only when a value actually changes. Derived classes may override
''' AutoResize, Confirm and Reload; by default Confirm returns True and the other two do nothing.
''' </summary>
Public Class PageBase

    Private _ConnectionData As DbConnectionData

    Friend UpdateButtons As Action
    Friend ExecuteScript As Action
    Friend ShowHelp As Action

    Private _StepComplete As Boolean = False
    Private _HasNextStep As Boolean = True

    Friend Property ConnectionData() As DbConnectionData
        Get
            Return _ConnectionData
        End Get
        Set(ByVal value As DbConnectionData)
            _ConnectionData = value
        End Set
    End Property

    Friend Property StepComplete() As Boolean
        Get
            Return _StepComplete
        End Get
        Set(ByVal value As Boolean)
            ' Assigning the value the flag already holds, such as False to False, leaves it
            ' unchanged and does not call UpdateButtons.
            If _StepComplete <> value Then
                _StepComplete = value
                ' If UpdateButtons has not been assigned, the new value is still stored and
                ' nothing else happens.
                If UpdateButtons IsNot Nothing Then
                    UpdateButtons()
                End If
            End If
        End Set
    End Property

    Friend Property HasNextStep() As Boolean
        Get
            Return _HasNextStep
        End Get
        Set(ByVal value As Boolean)
            If _HasNextStep <> value Then
                _HasNextStep = value
                If UpdateButtons IsNot Nothing Then
                    UpdateButtons()
                End If
            End If
        End Set
    End Property

    Friend Overridable Sub AutoResize()

    End Sub

    Friend Overridable Function Confirm() As Boolean
        Return True
    End Function

    Friend Overridable Sub Reload()

    End Sub
End Class
