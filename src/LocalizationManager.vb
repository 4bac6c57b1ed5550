Imports System.Globalization

''' <summary>
''' Translates the English texts of the program. The English text is the key; a translation
''' comes from the language file of the culture, one entry a line: the English text, a tab and
''' the translation, both keeping \r\n as the two-character escape of a line break.
''' </summary>
Friend NotInheritable Class LocalizationManager
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The folder of the language files.
    ''' </summary>
    Friend Shared Property Path As String

    Private Shared Translations As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private Shared Defaults As New Dictionary(Of String, String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Reads prefix + culture name + ".txt" from Path, else prefix + two-letter language +
    ''' ".txt". No folder or no file leaves the English texts.
    ''' </summary>
    Friend Shared Sub Load(ByVal prefix As String, ByVal culture As CultureInfo)
        Translations.Clear()
        If String.IsNullOrEmpty(Path) OrElse culture Is Nothing OrElse Not IO.Directory.Exists(Path) Then Return

        For Each name As String In New String() {culture.Name, culture.TwoLetterISOLanguageName}
            Dim fileName As String = IO.Path.Combine(Path, prefix & name & ".txt")
            If IO.File.Exists(fileName) Then
                For Each line As String In IO.File.ReadAllLines(fileName, Text.Encoding.UTF8)
                    Dim at As Integer = line.IndexOf(ControlChars.Tab)
                    If at > 0 Then Translations(line.Substring(0, at)) = line.Substring(at + 1)
                Next
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registers a default text for a key; a loaded translation still wins.
    ''' </summary>
    Friend Shared Sub AddString(ByVal key As String, ByVal value As String)
        Defaults(key) = value
    End Sub

    Friend Shared Function GetString(ByVal text As String) As String
        If text Is Nothing Then Return Nothing
        Dim result As String = Nothing
        If Not Translations.TryGetValue(text, result) AndAlso Not Defaults.TryGetValue(text, result) Then result = text
        Return result.Replace("\r\n", vbCrLf)
    End Function

    Friend Shared Function GetString(ByVal format As String, ByVal ParamArray args() As Object) As String
        Return String.Format(CultureInfo.CurrentCulture, GetString(format), args)
    End Function

    ''' <summary>
    ''' Translates the captions of the form and of its controls at any depth. Text boxes and
    ''' combo boxes keep their text and items.
    ''' </summary>
    Friend Shared Sub Load(ByVal form As Form)
        form.Text = GetString(form.Text)
        LoadControls(form.Controls)
    End Sub

    Private Shared Sub LoadControls(ByVal controls As Control.ControlCollection)
        For Each c As Control In controls
            If TypeOf c Is Label OrElse TypeOf c Is ButtonBase OrElse TypeOf c Is GroupBox Then
                c.Text = GetString(c.Text)
            ElseIf TypeOf c Is ToolStrip Then
                LoadItems(CType(c, ToolStrip).Items)
            ElseIf TypeOf c Is DataGridView Then
                For Each column As DataGridViewColumn In CType(c, DataGridView).Columns
                    column.HeaderText = GetString(column.HeaderText)
                    column.ToolTipText = GetString(column.ToolTipText)
                Next
            End If
            LoadControls(c.Controls)
        Next
    End Sub

    Private Shared Sub LoadItems(ByVal items As ToolStripItemCollection)
        For Each item As ToolStripItem In items
            If TypeOf item Is ToolStripControlHost Then Continue For
            item.Text = GetString(item.Text)
            item.ToolTipText = GetString(item.ToolTipText)
            If TypeOf item Is ToolStripDropDownItem Then LoadItems(CType(item, ToolStripDropDownItem).DropDownItems)
        Next
    End Sub
End Class
