Imports System.Globalization

Public Class LocalizationTests
    ''' <summary>
    ''' In VB the \r\n here is literal backslash text, not a line break. The translated value below
    ''' turns it into CR LF.
    ''' </summary>
    Private Const AdminPrompt As String = "Administrator privileges are required to edit this configuration file.\r\nWould you like to restart the app with the admin privileges?"

    <Fact>
    Public Sub LanguageFileTranslatesFormsAndMessages()
        ' The language file holds one tab-separated pair per line, keyed by the English text. The
        ' file named with "de" is expected to serve the culture de-AT.
        Dim languages As String = IO.Path.GetDirectoryName(TempFile("gConnectionManager-de.txt",
            "&File" & vbTab & "&Datei" & vbLf &
            AdminPrompt & vbTab & "Administratorrechte sind nötig.\r\nNeu starten?" & vbLf))
        Try
            LocalizationManager.Path = languages
            LocalizationManager.Load("gConnectionManager-", New CultureInfo("de-AT"))
            Using form As New FormConnectionManager()
                LocalizationManager.Load(form)
                Assert.Equal("&Datei", form.MenuItemFile.Text)
                ' Open has no entry in the file, so it keeps the English text.
                Assert.Equal("&Open", form.MenuItemFileOpen.Text)
            End Using
            Assert.Equal("Administratorrechte sind nötig." & vbCrLf & "Neu starten?", LocalizationManager.GetString(AdminPrompt))

            ' No file for the culture: the English text of the code.
            LocalizationManager.Load("gConnectionManager-", New CultureInfo("fr-FR"))
            Using form As New FormConnectionManager()
                LocalizationManager.Load(form)
                Assert.Equal("&File", form.MenuItemFile.Text)
            End Using
        Finally
            ' Resetting the path and loading the invariant culture gives later tests English text
            ' again.
            LocalizationManager.Path = Nothing
            LocalizationManager.Load("gConnectionManager-", CultureInfo.InvariantCulture)
        End Try
    End Sub

    <Fact>
    Public Sub DefaultsKeysAndFormats()
        LocalizationManager.AddString("LocalizationTests_Key", "Default text")
        LocalizationManager.AddString("LocalizationTests_Empty", "")
        Assert.Equal("Default text", LocalizationManager.GetString("LocalizationTests_Key"))
        Assert.Equal("", LocalizationManager.GetString("LocalizationTests_Empty"))
        Assert.Equal("Not registered", LocalizationManager.GetString("Not registered"))
        ' The ParamArray overload fills {0} with the argument.
        Assert.Equal("File 'a.sdf' already exist.", LocalizationManager.GetString("File '{0}' already exist.", "a.sdf"))
        ' Only the ParamArray form formats: a file dialog filter passes unchanged.
        Assert.Equal("Files {0}|*.*", LocalizationManager.GetString("Files {0}|*.*"))
    End Sub
End Class
