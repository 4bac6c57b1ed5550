''' <summary>
''' Compares two items by the text of one of their public properties, named in the constructor.
''' </summary>
Public Class NamePropertyComparer(Of T)
    Implements IComparer(Of T)

    Private ReadOnly PropertyInfo As Reflection.PropertyInfo

    Public Sub New(ByVal propertyName As String)
        PropertyInfo = GetType(T).GetProperty(propertyName)
    End Sub

    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
        Return String.Compare(CStr(PropertyInfo.GetValue(x, Nothing)), CStr(PropertyInfo.GetValue(y, Nothing)), StringComparison.CurrentCulture)
    End Function
End Class
