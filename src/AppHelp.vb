Option Explicit On 
Imports System.io
Imports System.collections.generic
Imports System.globalization
Imports System.windows.forms

''' <summary> Shared methods to locate and show the application's help file. </summary>
Public NotInheritable Class AppHelp
    ''' <summary> Reference of chm file that can be read by the application.
    ''' This property is initialized by the Load function.
    ''' It is used by the ShowHelp function. </summary>
    Friend Shared Property HelpFile As String = Nothing

    ''' <summary>
    ''' The private constructor prevents instances, because all members are shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary> Find the help file, and initialize property so help can show later when needed.
    ''' The help file comes in these forms: 
    ''' Projectname.chm
    ''' Projectname-xx.chm or Projectname_xx.chm
    ''' This function will search for a helpFile first with a language matching before searching for a generic help file
    ''' Search starts in the help subdirectory of path and then in path itself.
    ''' </summary>
    Public Shared Sub Load(ByVal path As String, ByVal baseFileName As String, ByVal cultureInfo As CultureInfo)
        HelpFile = FindHelpFile(path, baseFileName, cultureInfo)
    End Sub

    Public Shared Function FindHelpFile(ByVal path As String, ByVal baseFileName As String, ByVal cultureInfo As CultureInfo) As String
        ' assert argument
        If String.IsNullOrEmpty(baseFileName) Then
            Return Nothing
        End If

        ' normalize argument
        If cultureInfo Is Nothing Then
            ' With no culture given, only the English and generic names are searched.
            cultureInfo = New CultureInfo("en-US")
        End If

        If baseFileName.EndsWith(".chm", StringComparison.OrdinalIgnoreCase) Then
            ' Both "App" and "App.chm" give the same base name.
            baseFileName = baseFileName.Substring(0, baseFileName.Length - 4)
        End If

        ' prepare the list of possible helpfile name extensions
        Dim helpfileExtensions As New List(Of String)()
        ' the help file name may have been localized, or may be localized in future
        If Not cultureInfo.TwoLetterISOLanguageName = "en" Then
            helpfileExtensions.AddRange(New String() {"-" & cultureInfo.TwoLetterISOLanguageName, "_" & cultureInfo.TwoLetterISOLanguageName})
        End If
        ' For a German culture the order is "-de", "_de", "-en", "_en", then the plain name. The
        ' first file that exists wins.
        helpfileExtensions.AddRange(New String() {"-en", "_en", ""})

        Dim locations() As String
        ' The help subfolder is searched before the path itself.
        locations = New String() {path & "\help", path}

        For Each location As String In locations
            For Each ext As String In helpfileExtensions
                If File.Exists(location & "\" & baseFileName & ext & ".chm") Then
                    Return location & "\" & baseFileName & ext & ".chm"
                End If
            Next
        Next
        ' Nothing here leaves HelpFile empty, and ShowHelp then does nothing.
        Return Nothing
    End Function

    ''' <summary> ShowHelp </summary>
    Public Shared Sub ShowHelp(ByVal parent As Control, ByVal command As HelpNavigator, ByVal parameter As Object) 'usually No parameters eg. <F1> pressed
        ' ShowHelp does nothing if Load was never called or found no file.
        If String.IsNullOrEmpty(HelpFile) Then
            Return
        End If
        Help.ShowHelp(parent, HelpFile, command, parameter)
    End Sub
End Class
