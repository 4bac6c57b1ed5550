''' <summary>
''' About box: the logo and the program title.
''' </summary>
Public Class FormAbout
    Private Sub FormAbout_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.LabelTitle.Text = ConnectionConfiguration.AppTitle
        LocalizationManager.Load(Me)
    End Sub
End Class
