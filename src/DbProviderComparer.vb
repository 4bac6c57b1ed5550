''' <summary>
''' Orders providers by ProviderType, then ProviderClassType, then ProviderID using ordinal
''' case-sensitive comparison; a Nothing argument throws ArgumentNullException. Unlike
''' DbProvider.Equals, which ignores case and also uses the name, IDs differing only in case sort as
''' distinct.
''' </summary>
Public Class DbProviderComparer
    Implements IComparer(Of DbProvider)

    Public Function Compare(ByVal x As DbProvider, ByVal y As DbProvider) As Integer Implements System.Collections.Generic.IComparer(Of DbProvider).Compare
        If (x Is Nothing) Then
            Throw New ArgumentNullException("x")
        End If
        If (y Is Nothing) Then
            Throw New ArgumentNullException("y")
        End If
        ' Compare different providers, of the ProviderType...
        If (x.ProviderType < y.ProviderType) Then
            Return -1
        ElseIf (x.ProviderType > y.ProviderType) Then
            Return 1
        End If
        If (x.ProviderClassType < y.ProviderClassType) Then
            Return -1
        ElseIf (x.ProviderClassType > y.ProviderClassType) Then
            Return 1
        End If
        Return String.Compare(x.ProviderID, y.ProviderID, StringComparison.Ordinal)
    End Function

End Class
