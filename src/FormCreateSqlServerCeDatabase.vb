' Collects the settings for a new SQL Server Compact database file in a dialog, then creates the
' file through DbSqlCeHelper. On load, the form fills the collation and encryption-mode lists. It
' binds the file name, password, collation and case-sensitivity controls to the form's own
' properties, so those properties follow what the user enters. When OK is pressed, the file name
' is checked and resolved, then the overwrite, password-match and empty-password checks run in
' that order. ConnectionString then builds the provider string from the bound properties, and the
' dialog closes with OK only if creation succeeds. Provider must be set before OK is pressed.
Imports System.IO
Imports System.Globalization
Imports System.Text
Imports System.ComponentModel

Public Class FormCreateSqlServerCeDatabase
    Public Property Provider() As DbProvider
    Public Property TopicId() As String
    Public Property InitialDirectory() As String
    Public Property Filter() As String
    Public Property FileName() As String
    Public Property Password() As String
    Public Property IsCaseSensitive() As Boolean
    Public Property Collation() As Integer
    Public Property EncryptionMode() As String

    ''' <summary>
    ''' Adds ".sdf" when the name has no extension and, if the name has no folder and a current
    ''' directory is given, places it there. For example, "data" with "C:\db" becomes
    ''' "C:\db\data.sdf", while "x\data.db" is returned unchanged.
    ''' </summary>
    Private Shared Function GetFullFileName(ByVal fileName As String, ByVal currentDirectory As String) As String
        If String.IsNullOrEmpty(Path.GetExtension(fileName)) Then
            fileName = Path.ChangeExtension(fileName, ".sdf")
        End If

        If String.IsNullOrEmpty(Path.GetDirectoryName(fileName)) AndAlso Not String.IsNullOrEmpty(currentDirectory) Then
            fileName = Path.Combine(currentDirectory, fileName)
        End If

        Return fileName
    End Function

    ''' <summary>
    ''' Uses the invariant culture so LCID and the Boolean print as "1033" and "False". For FileName
    ''' "C:\a.sdf", collation 1033, case-insensitive and no password, the result is "Data
    ''' Source='C:\a.sdf';LCID=1033;Case Sensitive=False".
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Dim sb As New StringBuilder

            sb.AppendFormat(CultureInfo.InvariantCulture, "Data Source='{0}'", FileName)
            sb.AppendFormat(CultureInfo.InvariantCulture, ";LCID={0}", Collation)
            sb.AppendFormat(CultureInfo.InvariantCulture, ";Case Sensitive={0}", IsCaseSensitive)

            ' The Encrypt, Encryption mode and Password keys are added only when a password is
            ' set; EncryptionMode is the value ButtonOK_Click stored just before this property is
            ' read.
            If Not String.IsNullOrEmpty(Password) Then
                sb.Append(";Encrypt=True")
            End If

            If Not String.IsNullOrEmpty(Password) Then
                sb.AppendFormat(CultureInfo.InvariantCulture, ";Encryption mode={0}", EncryptionMode)
            End If

            If Not String.IsNullOrEmpty(Password) Then
                ' AppendKeyValuePair quotes and escapes the value as needed, so characters such as
                ' ';' or '=' in the password stay part of the value.
                Common.DbConnectionStringBuilder.AppendKeyValuePair(sb, "Password", Password)
            End If

            Return sb.ToString()
        End Get
    End Property

    Private Sub FormCreateSqlServerCeDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Filter = "Microsoft SQL Server Compact Databases (*.sdf)|*.sdf|All files (*.*)|*.*"

        ' Collation is set before the bindings are added so the combo box starts on the culture
        ' with LCID 1033; if no entry matches, the index check below falls back to the first
        ' entry.
        Collation = 1033
        LoadCollations()
        ' Entries display DisplayName but bind LCID, so the Collation property receives an integer
        ' LCID.
        ComboBoxCollation.DataSource = CollationsList
        ComboBoxCollation.DisplayMember = "DisplayName"
        ComboBoxCollation.ValueMember = "LCID"

        ' All three modes are added here; UpdateEncryptionMode then removes or restores
        ' "UNENCRYPTED" at index 0 to match the password box.
        ComboBoxEncryptionMode.Items.Add("UNENCRYPTED")
        ComboBoxEncryptionMode.Items.Add("Platform Default")
        ComboBoxEncryptionMode.Items.Add("Engine Default")

        ' These bindings write the control values back into the properties, which ConnectionString
        ' and ButtonOK_Click read.
        TextBoxFileName.DataBindings.Add("Text", Me, "FileName")
        TextBoxPassword.DataBindings.Add("Text", Me, "Password")
        ComboBoxCollation.DataBindings.Add("SelectedValue", Me, "Collation")
        CheckBoxCaseSensitive.DataBindings.Add("Checked", Me, "IsCaseSensitive")

        If ComboBoxCollation.SelectedIndex < 0 Then
            ComboBoxCollation.SelectedIndex = 0
        End If

        ' Runs after the bindings so the mode list matches the initial password.
        UpdateEncryptionMode()

        LocalizationManager.Load(Me)
    End Sub

    Private CollationsList As New BindingList(Of CultureInfo)
    ''' <summary>
    ''' Adds every specific culture to the bound list, sorted by EnglishName through
    ''' NamePropertyComparer; the Load handler calls this once, before the list becomes the combo
    ''' box's data source.
    ''' </summary>
    Private Sub LoadCollations()
        Dim cultures() As CultureInfo = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
        Array.Sort(cultures, New NamePropertyComparer(Of CultureInfo)("EnglishName"))

        For Each ci As CultureInfo In cultures
            CollationsList.Add(ci)
        Next
    End Sub

    ''' <summary>
    ''' Picks the starting folder in this order: a directory the dialog already has; else
    ''' InitialDirectory when FileName is empty, contains '|' or has no folder; otherwise FileName's
    ''' own folder.
    ''' </summary>
    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        OpenFileDialog1.FileName = FileName

        If Not String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
            ' Nothing
        ElseIf String.IsNullOrEmpty(FileName) OrElse FileName.IndexOf("|"c) >= 0 OrElse String.IsNullOrEmpty(Path.GetDirectoryName(FileName)) Then
            OpenFileDialog1.InitialDirectory = InitialDirectory
        Else
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(FileName)
        End If

        OpenFileDialog1.Filter = Filter
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False
        ' The existence check is off because the user is naming a file that is yet to be created.
        OpenFileDialog1.CheckFileExists = False

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            FileName = OpenFileDialog1.FileName

            ' A chosen name without an extension gets ".sdf", so "C:\db\sales" becomes
            ' "C:\db\sales.sdf".
            If String.IsNullOrEmpty(Path.GetExtension(FileName)) Then
                FileName = Path.ChangeExtension(FileName, ".sdf")
            End If

            If Path.GetDirectoryName(FileName) = InitialDirectory Then
                TextBoxFileName.Text = FileName
            Else
                TextBoxFileName.Text = FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps "UNENCRYPTED" as the first item only while the password box is empty. With no
    ''' password, it is re-inserted when two entries remain; with a password, it is removed when
    ''' three entries remain. Index 0 is then selected either way, which gives "Platform Default"
    ''' when a password is set.
    ''' </summary>
    Private Sub UpdateEncryptionMode()
        If String.IsNullOrEmpty(TextBoxPassword.Text) Then
            If ComboBoxEncryptionMode.Items.Count = 2 Then
                ComboBoxEncryptionMode.Items.Insert(0, "UNENCRYPTED")
            End If
            ComboBoxEncryptionMode.SelectedIndex = 0
        Else
            If ComboBoxEncryptionMode.Items.Count = 3 Then
                ComboBoxEncryptionMode.Items.RemoveAt(0)
            End If
            ComboBoxEncryptionMode.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Fires on Validated, so the list changes when focus leaves the password box, not on each
    ''' keystroke.
    ''' </summary>
    Private Sub TextBoxPassword_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPassword.Validated
        UpdateEncryptionMode()
    End Sub

    ''' <summary>
    ''' Returns False for empty names, for names with ';' past the first character, and for names
    ''' containing invalid path characters. Invalid characters are detected by splitting on them and
    ''' checking whether rejoining the pieces changes the text. The FileInfo constructor throws on
    ''' other malformed paths, and the Catch blocks turn those exceptions into False.
    ''' </summary>
    Private Shared Function IsValidFileName(ByVal fileName As String) As Boolean
        Try
            If String.IsNullOrEmpty(fileName) Then Return False
            If fileName.IndexOfAny(New Char() {";"c}) > 0 Then Return False
            If Not String.Equals(fileName, String.Join("", fileName.Split(Path.GetInvalidPathChars())), StringComparison.Ordinal) Then Return False
            If New FileInfo(fileName) Is Nothing Then Return False
        Catch ex1 As ArgumentException
            Return False
        Catch ex2 As PathTooLongException
            Return False
        Catch ex3 As NotSupportedException
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Shows a localized error and returns False for an empty or invalid name; the caller then puts
    ''' focus back in the file name box.
    ''' </summary>
    Private Function CheckFileName() As Boolean
        If String.IsNullOrEmpty(TextBoxFileName.Text) Then
            MsgBox(LocalizationManager.GetString("The file name cannot be empty. Provide a file name to create a database."), MsgBoxStyle.Critical, Me.Text)
            Return False
        End If

        If Not IsValidFileName(TextBoxFileName.Text) Then
            MsgBox(LocalizationManager.GetString("The file name is incorrect. Provide a valid file name to create a database."), MsgBoxStyle.Critical, Me.Text)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Tests Me.FileName, which ButtonOK_Click has already resolved with GetFullFileName, so a bare
    ''' name is checked in InitialDirectory.
    ''' </summary>
    Private Function CheckOverwriteFile() As Boolean
        If Not CheckBoxOvewriteFile.Checked AndAlso File.Exists(Me.FileName) Then
            MsgBox(LocalizationManager.GetString("File '{0}' already exist. Try using a different database name.", TextBoxFileName.Text), MsgBoxStyle.Critical, Me.Text)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Compares the two boxes ordinally, so text differing only in case or culture never counts as
    ''' a match.
    ''' </summary>
    Private Function CheckPassword() As Boolean
        If Not String.Equals(TextBoxPassword.Text, TextBoxConfirmPassword.Text, StringComparison.Ordinal) Then
            MsgBox(LocalizationManager.GetString("The passwords you typed do not match. Type the new password in both text boxes."), _
                MsgBoxStyle.Critical, Me.Text)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Asks only when the password is empty; answering No returns False, which stops the OK
    ''' handler.
    ''' </summary>
    Private Function ConfirmEmptyPassword() As Boolean
        If String.IsNullOrEmpty(TextBoxPassword.Text) Then
            If MsgBox(LocalizationManager.GetString("Are you sure you want to create a database without password protection?"), _
                MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) = MsgBoxResult.No Then

                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each failed check refocuses the relevant box and returns, leaving the dialog open. The name
    ''' is resolved before the overwrite check so that File.Exists tests the final path.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not CheckFileName() Then
            TextBoxFileName.Focus()
            Return
        End If

        Me.FileName = GetFullFileName(Me.FileName, Me.InitialDirectory)
        ' The box shows the resolved name too: Mono's Close validates every box and so writes it back.
        TextBoxFileName.Text = Me.FileName

        If Not CheckOverwriteFile() Then
            TextBoxFileName.Focus()
            Return
        End If

        If Not CheckPassword() Then
            TextBoxPassword.Focus()
            Return
        End If

        If Not ConfirmEmptyPassword() Then
            TextBoxPassword.Focus()
            Return
        End If

        ' A mode is stored only when a password exists, matching ConnectionString, which writes
        ' the mode only in that case.
        Me.EncryptionMode = If(String.IsNullOrEmpty(Me.Password), Nothing, Me.ComboBoxEncryptionMode.SelectedItem.ToString())

        ' The existing file is deleted only after every check and confirmation has passed.
        If CheckBoxOvewriteFile.Checked AndAlso File.Exists(Me.FileName) Then
            File.Delete(Me.FileName)
        End If

        ' On failure, CreateDatabase has already shown the error, and the form stays open for
        ' another try.
        If CreateDatabase(Provider.ProviderName, ConnectionString) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both help handlers open the TopicId topic and mark the event handled, so the default help
    ''' action does not also run.
    ''' </summary>
    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' DbSqlCeHelper.CreateDatabase reports failure through errorMessage, which is shown in a
    ''' message box before False is returned.
    ''' </summary>
    Friend Function CreateDatabase(ByVal providerName As String, ByVal connectionString As String) As Boolean
        Dim errorMessage As String = Nothing

        If Not DbSqlCeHelper.CreateDatabase(providerName, connectionString, errorMessage) Then
            MsgBox(errorMessage, MsgBoxStyle.Critical, Me.Text)
            Return False
        End If

        Return True
    End Function
End Class
