' Uses the standard professional tool-strip look, but with square corners instead of rounded ones.
Imports System.Windows.Forms

Public Class CustomToolStripProfessionalRenderer
    Inherits ToolStripProfessionalRenderer

    Public Sub New()
        Me.RoundedEdges = False
    End Sub

End Class
