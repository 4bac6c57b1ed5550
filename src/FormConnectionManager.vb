Imports System.Diagnostics.CodeAnalysis
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Main window. It loads the file's connection strings into ConnectionStrings, binds them to the
''' grid, and writes them back with the chosen protection provider.
''' </summary>
Public Class FormConnectionManager
#Region "properties"
  Private _RequestRunAsAdmin As Boolean
  Private Property RequestRunAsAdmin() As Boolean
    Get
      Return _RequestRunAsAdmin
    End Get
    Set(ByVal value As Boolean)
      _RequestRunAsAdmin = value
    End Set
  End Property

  Private InitialText As String

  Private _FileName As String
  Friend Property FileName() As String
    Get
      Return _FileName
    End Get
    Set(ByVal value As String)
      _FileName = value

      ' An empty name resets the title and clears the status bar. Otherwise the title gets the
      ' file name and the status bar gets the full path.
      If (String.IsNullOrEmpty(_FileName)) Then
        Me.Text = InitialText
        Me.ToolStripStatusLabel1.Text = Nothing
      Else
        Me.Text = InitialText & " - " & Path.GetFileName(_FileName)
        Me.ToolStripStatusLabel1.Text = _FileName
      End If
    End Set
  End Property

  Private _HelpFile As String
  Friend Property HelpFile() As String
    Get
      Return _HelpFile
    End Get
    Set(ByVal value As String)
      _HelpFile = value
    End Set
  End Property

  Private _ConnectionStrings As DataTable
  Public ReadOnly Property ConnectionStrings() As DataTable
    Get
      Return _ConnectionStrings
    End Get
  End Property

  Private _ProtectionProviderNameAtOpen As String
  Friend Property ProtectionProviderNameAtOpen() As String
    Get
      Return _ProtectionProviderNameAtOpen
    End Get
    Set(ByVal value As String)
      _ProtectionProviderNameAtOpen = value
      UpdateProtectionProviderControl()
    End Set
  End Property

  Private _ProtectionProviderName As String
  Friend Property ProtectionProviderName() As String
    Get
      Return _ProtectionProviderName
    End Get
    Set(ByVal value As String)
      _ProtectionProviderName = value
    End Set
  End Property
#End Region

#Region "Handle command line"
  Private Sub ReadCommandLineArgs()
    ' Get the command line arguements.
    Dim args() As String = Environment.GetCommandLineArgs()

    ' First command line argument is always the application's path.
    Dim argumentList As New List(Of String)
    Dim optionList As New List(Of String)
    For i As Integer = 1 To args.Length - 1
      ' A one-character argument is always a file name, so a lone "/" or "-" is never read as an
      ' empty option.
      If (1 = args(i).Length) Then
        ' a file name
        argumentList.Add(args(i))
      ElseIf (args(i).StartsWith("/", StringComparison.Ordinal) _
      OrElse args(i).StartsWith("-", StringComparison.Ordinal)) Then
        ' an option
        optionList.Add(args(i))
      Else
        ' a file name
        argumentList.Add(args(i))
      End If
    Next

    If (argumentList.Count > 0) Then
      ' Only the first file name is used, and any others are ignored.
      Me.FileName = argumentList(0)
    End If

    ' Check for options
    For Each commandOption As String In optionList
      ' Substring(1) drops the leading "/" or "-", so /runas, -RUNAS and /RunAs all match.
      ' /helpfile= is matched only with "/", in any case, and its ten characters must be followed
      ' by a value. For example, /helpfile=guide.chm gives guide.chm.
      Dim upperCommandOption As String = commandOption.Substring(1).ToUpperInvariant
      If (upperCommandOption = "RUNAS") Then
        ' Need to run application with Administrator rights.
        Me.RequestRunAsAdmin = True
      ElseIf (commandOption.StartsWith("/helpfile=", StringComparison.OrdinalIgnoreCase) AndAlso commandOption.Length > 10) Then
        ' Override the helpfile to use with the application.
        Me.HelpFile = commandOption.Substring(10)
      End If
    Next
  End Sub
#End Region

#Region "File operations"
  ''' <summary>
  '''   Initializes the application.
  ''' </summary>
  Private Sub FormConnectionManager_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    Me.Text &= " " & If(Environment.Is64BitProcess, "x64", "x86") ' Add platform name to the title.
    ' InitialText must be saved before ReadCommandLineArgs runs, because the FileName setter
    ' builds the title from it. The platform suffix is added first so every later title keeps it,
    ' e.g. "gConnectionManager x64 - web.config".
    Me.InitialText = Me.Text ' Save application title.
    ConnectionManager.ConnectionConfiguration.AppTitle = Me.InitialText ' Set the title in data library.
    Me.ToolStrip1.Renderer = New CustomToolStripProfessionalRenderer

    Me.ToolStripStatusLabel1.Text = Nothing
    Me.ToolStripComboBoxProtection.SelectedIndex = 0

    Me._ConnectionStrings = New DataTable("ConnectionStrings")
    Me._ConnectionStrings.Locale = System.Globalization.CultureInfo.InvariantCulture
    ' Columns come only from the designer and bind by DataPropertyName.
    Me.TableConnections.AutoGenerateColumns = False

    ' Get file name
    ReadCommandLineArgs()

    ' If we cannot open the file, then exit
    If (Not OpenFile()) Then
      ' OpenFile returns False only when this instance has started an admin restart and is
      ' exiting.
      Return
    End If

    ' Set data grid
    Me.TableConnections.DataSource = Me.ConnectionStrings
    AddHandler CType(Me.TableConnections.BindingContext(Me.ConnectionStrings), CurrencyManager).CurrentChanged, AddressOf ConnectionStrings_CurrentChanged

    For Each column As DataGridViewColumn In TableConnections.Columns
      ' Widths are fitted to content once data is bound. The change column is then reset to 25,
      ' since this loop would size it too.
      column.Width = column.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, False)
      ' Mono answers the column's minimum width here; the grid's own resize measures the cells.
      If column.Width <= column.MinimumWidth Then TableConnections.AutoResizeColumn(column.Index, DataGridViewAutoSizeColumnMode.AllCells)
    Next
    Try
      ' The "..." button text uses a smaller font. If that font cannot be created, the default
      ' font stays.
      Me.ColumnChange.DefaultCellStyle.Font = New Drawing.Font("Microsoft Sans Serif", 6.75!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
    Catch ex As ArgumentException
      ' Just skip
    End Try
    Me.ColumnChange.Width = 25

    If Not String.IsNullOrEmpty(FileName) Then
      OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(FileName)
      SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(FileName)
    End If

    ' LoadLanguage sets the language path and culture, so it must run before the form and combo
    ' box texts are localized.
    LoadLanguage(HelpFile)

    ' Localize the form
    LocalizationManager.Load(Me)

    ' Localize combobox
    For num As Integer = 0 To Me.ToolStripComboBoxProtection.Items.Count - 1
      ' Combo box items are looked up by their English text.
      Me.ToolStripComboBoxProtection.Items(num) = LocalizationManager.GetString(CStr(Me.ToolStripComboBoxProtection.Items(num)))
    Next

    UpdateControls()
    FormSettings.LoadFormState(Me)
    ' Mono's grid commits a new row outside its own error handling; the error comes here instead.
    AddHandler Application.ThreadException, AddressOf Application_ThreadException

    TableConnections.Select()
  End Sub

  ''' <summary>
  '''   Returns the culture set in the application settings or the current culture.
  ''' </summary>
  Friend Shared Function GetAppCulture() As Globalization.CultureInfo
    ' An empty or unknown appCulture setting falls back to the current culture.
    Dim cultureName As String = ConfigurationHelper.GetAppSettingsString("appCulture", Nothing)
    If (String.IsNullOrEmpty(cultureName)) Then
      Return Globalization.CultureInfo.CurrentCulture
    End If

    Dim culture As Globalization.CultureInfo
    Try
      culture = Globalization.CultureInfo.GetCultureInfo(cultureName)
    Catch ex As Globalization.CultureNotFoundException
      culture = Globalization.CultureInfo.CurrentCulture
    End Try
    Return culture
  End Function

  ''' <include file='Help/DocFiles/gConnectionManager.vo.xml' path='gConnectionManager/Form_Documentation/LoadLanguage/Docs/*'/>
  Friend Shared Sub LoadLanguage(ByVal helpFile As String)
    Dim currentCulture As Globalization.CultureInfo = GetAppCulture()

    ' Set help
    Dim programUri As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
    Dim programPath As String = Path.GetDirectoryName(programUri.LocalPath)
    If (String.IsNullOrEmpty(helpFile)) Then
      ' Without /helpfile, the help base name is the executable name without its extension, looked
      ' up beside the executable for the culture.
      helpFile = Path.GetFileNameWithoutExtension(programUri.LocalPath)
      AppHelp.Load(programPath, helpFile, currentCulture)
    ElseIf (File.Exists(helpFile)) Then
      AppHelp.HelpFile = helpFile
    Else ' Should be helpfile for App.Load only.
      ' A name that is not an existing file is used as a base name, so guide.chm becomes guide.
      If (helpFile.EndsWith(".chm", StringComparison.OrdinalIgnoreCase)) Then helpFile = helpFile.Substring(0, helpFile.Length - 4)
      AppHelp.Load(programPath, helpFile, currentCulture)
    End If

    ' Language files are read from the Languages folder beside the executable, using the
    ' "gConnectionManager-" prefix.
    LocalizationManager.Path = programPath & "\Languages"
    LocalizationManager.Load("gConnectionManager-", currentCulture)
  End Sub

  ''' <summary>
  ''' Occurs when program is being closed.
  ''' </summary>
  ''' <remarks>
  ''' Checks whether the data file needs to be saved before closing.
  ''' </remarks>
  Private Sub FormConnectionManager_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    ' Check data format and save if needed before application close.
    If (Not ConfirmFileClose()) Then
      ' The changes check runs before CancelCurrentEdit below, which discards the row being
      ' edited; a cancelled close keeps it.
      e.Cancel = True
      Return
    End If

    ' DataSource is Nothing when Load stopped for an admin restart, and the BindingContext lookup
    ' below needs a bound source.
    If (Me.TableConnections.DataSource Is Nothing) Then
      Return
    End If

    ' Cancel the current edit before window close.
    Dim currencyManager1 As CurrencyManager = CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
    currencyManager1.CancelCurrentEdit()

    ' Save form state.
    FormSettings.SaveFormState(Me)
  End Sub

  ''' <summary>
  ''' Sets whether controls on form are enabled or disabled.
  ''' </summary>
  ''' <remarks>Used to enable or disable some controls on form based on data selection</remarks>
  Private Sub UpdateControls()
    ' Reopen menu item enabled for saved file names only
    Me.MenuItemFileReopen.Enabled = Not String.IsNullOrEmpty(FileName)
    ' Cut menu item enabled when any of the rows are selected or when a cell is being edited.
    Me.MenuItemEditCut.Enabled = Me.TableConnections.SelectedRows.Count > 0 OrElse (Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing)
    ' Set toolstrip cut button to match cut menu item.
    Me.ButtonEditCut.Enabled = Me.MenuItemEditCut.Enabled
  End Sub

  ''' <summary>
  ''' Updates the protection provider combo box.
  ''' </summary>
  ''' <remarks>Adds a custom provider item when the opened file uses one.</remarks>
  Private Sub UpdateProtectionProviderControl()
    ' The combo box has three fixed items. A fourth item holds the provider name only while the
    ' opened file uses a provider other than none or the two data protection providers, e.g.
    ' RsaProtectedConfigurationProvider.
    If (GetProtectionProviderIndex(Me.ProtectionProviderNameAtOpen) = 3) Then
      If (Me.ToolStripComboBoxProtection.Items.Count = 3) Then
        Me.ToolStripComboBoxProtection.Items.Add(Me.ProtectionProviderNameAtOpen)
      Else
        Me.ToolStripComboBoxProtection.Items(3) = Me.ProtectionProviderNameAtOpen
      End If
    Else
      If (Me.ToolStripComboBoxProtection.Items.Count = 4) Then
        Me.ToolStripComboBoxProtection.Items.RemoveAt(3)
      End If
    End If

    ' Right after an open both names match, so a custom name selects the index 3 item just added.
    Me.ToolStripComboBoxProtection.SelectedIndex = GetProtectionProviderIndex(Me.ProtectionProviderName)
  End Sub

  ''' <summary>
  ''' Index 3 returns the custom name supplied by the caller. Index 0, and any index outside 0 to 3
  ''' such as -1 for no selection, return Nothing, meaning unprotected.
  ''' </summary>
  Private Shared Function GetProtectionProviderName(ByVal index As Integer, ByVal customProvider As [String]) As String
    Select Case (index)
      Case 0
        Return Nothing
      Case 1
        Return ConnectionConfiguration.UserProtectionConfigurationProvider
      Case 2
        Return ConnectionConfiguration.DataProtectionConfigurationProvider
      Case 3
        Return customProvider
      Case Else
        ' just skip
        Return Nothing
    End Select
  End Function

  Private Shared Function GetProtectionProviderIndex(ByVal providerName As [String]) As Integer
    If (String.IsNullOrEmpty(providerName)) Then
      Return 0
    Else
      ' The comparison is ordinal and case-sensitive, so a name that differs only in case counts
      ' as a custom provider (index 3).
      If (String.Equals(providerName, ConnectionConfiguration.UserProtectionConfigurationProvider)) Then
        Return 1
      ElseIf (String.Equals(providerName, ConnectionConfiguration.DataProtectionConfigurationProvider)) Then
        Return 2
      Else
        Return 3
      End If
    End If
  End Function

  ''' <summary>
  '''   Loads the content of data grid from the file.
  ''' </summary>
  Private Function OpenFile() As Boolean
    ' Check the application is running as administrator
    Dim RunAsAdmin As Boolean = AdminHelper.IsRunAsAdmin
    ' Check whether admin privileges are required for the file
    Dim isAdminRequired As Boolean = AdminHelper.IsAdminRequired(FileName)
    ' The prompt appears only when the file needs admin rights, the process lacks them, and the
    ' process was not started with /runas. If the user answers No or the restart fails, the file
    ' is opened anyway.
    If (isAdminRequired AndAlso Not RunAsAdmin AndAlso Not Me.RequestRunAsAdmin) Then
      If (Not MsgBoxResult.No = MsgBox(LocalizationManager.GetString("Administrator privileges are required to edit this configuration file.\r\nWould you like to restart the app with the admin privileges?"), _
                      MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.InitialText)) Then
        ' The file name is quoted so a path with spaces stays one argument, and /runas makes the
        ' new instance skip this prompt. For example, C:\My App\app.config is passed as "C:\My
        ' App\app.config" /runas.
        If AdminHelper.RestartAsAdmin(""""c & Me.FileName & """ /runas") Then
          Application.Exit()
          ' Returning False stops Load before the grid is bound, so this exiting instance has no
          ' data source.
          Return False
        End If
      End If
    End If

    ' Mono's grid moves onto its new row while the reloaded table fills up and adds an item there,
    ' which hides a loaded row; the new row is left out until the table is loaded. A new row that
    ' Mono's grid still holds open would hide one too, and so would a cell left in edit mode (a
    ' clicked check box), which Mono's grid keeps over the reload.
    If MonoNewRowPending Then EndNewRowOfMonoGrid(True)
    Me.TableConnections.EndEdit()
    Me.TableConnections.AllowUserToAddRows = False
    ConnectionConfiguration.OpenConfiguration(FileName, Me.ConnectionStrings, Me.ProtectionProviderName)
    Me.TableConnections.AllowUserToAddRows = True
    ' Setting this property refreshes the protection combo box, so ProtectionProviderName must
    ' already hold the value read from the file.
    Me.ProtectionProviderNameAtOpen = Me.ProtectionProviderName ' Set initial value for ProtectionProviderNameAtOpen
    Return True
  End Function

  ''' <summary>
  '''   Check the file is saved before closing
  ''' </summary>
  Private Function ConfirmFileClose() As Boolean
    Try
      ' Ask to save only the modified file
      If (Me.ConnectionStrings Is Nothing OrElse Me.ConnectionStrings.GetChanges Is Nothing) Then
        Return True
      End If
    Catch ex As DataException
      ' Do nothing
      Return True
    End Try

    ' Cancel is the only answer that keeps the file open. After Yes the save runs and closing
    ' continues.
    Select Case MsgBox(LocalizationManager.GetString("Do you want to save the changes?"), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Me.InitialText)
      Case MsgBoxResult.Cancel ' Cancel
        Return False
      Case MsgBoxResult.Yes ' Save
        SaveFile()
      Case MsgBoxResult.No ' Continue
    End Select
    Return True
  End Function

  ''' <summary>
  '''   Saves the data grid to the file.
  ''' </summary>
  ''' <remarks>
  '''   We need to call 'cm.EndCurrentEdit()' method to end editing (if it is in edit mode).
  ''' </remarks>
  Private Sub SaveFile()
    Try
      Dim cm As CurrencyManager = CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
      ' Ends any pending grid edit so the row being typed is written. Any exception here is
      ' ignored and the save still runs.
      Me.TableConnections.EndEdit()
      cm.EndCurrentEdit()
    Catch ex As Exception
    End Try

    ' Index 3 saves with the provider name read when the file was opened.
    Dim providerName As String = GetProtectionProviderName(Me.ToolStripComboBoxProtection.SelectedIndex, Me.ProtectionProviderNameAtOpen)
    ' The save reloads the table (see OpenFile).
    If MonoNewRowPending Then EndNewRowOfMonoGrid(True)
    Me.TableConnections.AllowUserToAddRows = False
    ConnectionConfiguration.SaveConfiguration(Me.FileName, Me.ConnectionStrings, providerName)
    Me.TableConnections.AllowUserToAddRows = True
    ' The chosen provider becomes the current one only after the save call returns.
    Me.ProtectionProviderName = providerName
  End Sub
#End Region

#Region "Table Cell Positions"
  ''' <summary>
  '''   Edit the connection values.
  ''' </summary>
  ''' <param name="rowIndex">Row index of table connections.</param>
  ''' <returns>
  '''   Returns True if values changed.
  '''   Returns False in other cases
  ''' </returns>
  ''' <remarks>Shows "Connection wizard"</remarks>
  Private Function RunChangeConnectionForm(ByVal rowIndex As Integer) As Boolean
    Dim providerName As String = GetCellStringValue(Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnProviderName.Index).Value)
    Dim connectionString As String = GetCellStringValue(Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnConnectionString.Index).Value)

    If (Not RunChangeConnectionForm(providerName, connectionString)) Then Return False

    Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnProviderName.Index).Value = providerName
    Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnConnectionString.Index).Value = connectionString
    ' A row filled by the wizard is always enabled, and an empty name gets one generated with the
    ' "New" prefix. The bound row is read: Mono's grid answers Nothing for each cell of its new row.
    Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnEnable.Index).Value = True
    If IsDBNull(CType(Me.TableConnections.Rows(rowIndex).DataBoundItem, DataRowView)("Name")) Then
      Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnName.Index).Value = ConnectionConfiguration.GetNewName(Me.ConnectionStrings, "Name", "New")
    End If

    ' A row started on the placeholder stays a pending addition until EndCurrentEdit. Committing
    ' it here keeps the wizard's values in the table even if the app is closed right after.
    If (rowIndex = Me.TableConnections.NewRowIndex) Then
      Dim cm As CurrencyManager = CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
      cm.EndCurrentEdit()
      EndNewRowOfMonoGrid()
    End If

    Return True
  End Function

  ''' <summary>
  ''' Mono's grid keeps a new row that the program committed as its pending new row: it lists the
  ''' row twice, adds no new row, and a later click or paste on the last row goes into the committed
  ''' one. Its flag is cleared and the rows are read again. The .NET grid has no such field.
  ''' </summary>
  ''' <param name="cancel">Drops the pending row first, while the grid has no new row to react.</param>
  Private Sub EndNewRowOfMonoGrid(Optional ByVal cancel As Boolean = False)
    If MonoNewRowEditing Is Nothing Then Return
    MonoNewRowEditing.SetValue(Me.TableConnections, False)
    Me.TableConnections.AllowUserToAddRows = False
    ' A check box clicked before a paste leaves its cell in edit mode with the clicked value, which
    ' would be written over the pasted one when the cell is left.
    Me.TableConnections.CancelEdit()
    Dim cm As CurrencyManager = CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
    If cancel Then cm.CancelCurrentEdit()
    cm.Refresh()
    Me.TableConnections.AllowUserToAddRows = True
  End Sub

  ''' <summary>
  '''   Edit the connection values.
  ''' </summary>
  ''' <returns>
  '''   Returns True if values changed.
  '''   False in other cases
  ''' </returns>
  ''' <remarks>Shows "Connection wizard"</remarks>
  Private Shared Function RunChangeConnectionForm(ByRef providerName As String, ByRef connectionString As String) As Boolean
    ' The wizard starts from the row's current values, which are Nothing for a new row.
    Using connectForm As New FormConnect
      Dim data As DbConnectionData = connectForm.ConnectionData
      Try
        With data
          .Connection.SetConnectionString(providerName, connectionString)
        End With

        If connectForm.ShowDialog <> DialogResult.OK Then
          Return False
        End If

        providerName = data.Connection.DatabaseProvider.ProviderName
        connectionString = data.Connection.DatabaseConnectionString
      Catch ex As ArgumentException
        MsgBox(ex.Message)
        Return False
      Catch ex As DataException
        MsgBox(ex.Message)
        Return False
      End Try
    End Using

    Return True
  End Function

  ''' <summary>
  ''' Return a string value of a data grid cell.
  ''' </summary>
  Private Shared Function GetCellStringValue(ByVal value As Object) As String
    ' Empty grid cells hold DBNull, and both DBNull and Nothing map to Nothing.
    If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
    Return CStr(value)
  End Function
#End Region

#Region "Table Cell Events"
  ''' <summary>
  ''' Removes the change button from the last row in table.
  ''' </summary>
  Private Sub TableConnections_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles TableConnections.CellPainting
    If (e.RowIndex < 0) Then
      Return
    End If

    Select Case (e.ColumnIndex)
      Case Me.ColumnChange.Index ' Change cell only
        ' RowCount - 1 is the new-row placeholder. Its change button is hidden by painting only
        ' the background and marking the cell as handled.
        If (e.RowIndex <> Me.TableConnections.RowCount - 1) Then
          Return
        End If

        ' clear last row cell drawing
        e.PaintBackground(e.ClipBounds, True)

        e.Handled = True
    End Select
  End Sub

  ''' <summary>
  ''' Sets a hint to some cells.
  ''' </summary>
  ''' <remarks>Sets the column tooltip to the change and enable cells.</remarks>
  Private Sub TableConnections_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As DataGridViewCellToolTipTextNeededEventArgs) Handles TableConnections.CellToolTipTextNeeded
    If (e.RowIndex < 0) Then
      Return
    End If

    Select Case (e.ColumnIndex)
      Case Me.ColumnChange.Index, Me.ColumnEnable.Index ' Change cell and enable cell 
        ' set tooltip
        e.ToolTipText = Me.TableConnections.Columns(e.ColumnIndex).ToolTipText
        Exit Select
    End Select
  End Sub

  ''' <summary>
  ''' Starts a new connection wizard when user enters a new row, but connection are not changed.
  ''' </summary>
  ''' <remarks>We need instant connection wizard, so user modify the data and close the app without full save. We may lost a new line with connection data</remarks>
  Private Sub TableConnections_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellEnter
    If (e.RowIndex < 0) Then
      Return
    End If
    ' The new row comes back once a move within it has entered the next cell (see KeepNewRowOfMonoGridOpen).
    If MonoNewRowPending Then Me.TableConnections.AllowUserToAddRows = True

    ' Mono enters its unbound placeholder first and then adds the new item, entering it again;
    ' the wizard waits for that row. Mono adds the item cleanly only when the current cell
    ' stands on a data row, so the cell goes to the row above first. An empty grid has no row
    ' above: no cell is current while the item is added, and ConnectionStrings_CurrentChanged
    ' enters it then. The grid adds no item before it is bound.
    If Me.TableConnections.Rows(e.RowIndex).DataBoundItem Is Nothing Then
      ' Another row lacks its item only while a deletion moves the current cell past the end of
      ' the shortened list; the cell stays there.
      If Not Me.TableConnections.Rows(e.RowIndex).IsNewRow Then Return
      If e.RowIndex > 0 Then Me.TableConnections.CurrentCell = Me.TableConnections.Rows(e.RowIndex - 1).Cells(e.ColumnIndex)
      If e.RowIndex = 0 AndAlso Me.TableConnections.DataSource IsNot Nothing Then
        Me.MonoNewRowColumn = e.ColumnIndex
        Me.TableConnections.CurrentCell = Nothing
      End If
      Return
    End If
    Select Case (e.ColumnIndex)
      Case Me.ColumnProviderName.Index, Me.ColumnConnectionString.Index
        ' Need change a connection only when the user enters the last row
        If (e.RowIndex = Me.TableConnections.NewRowIndex OrElse CType(Me.TableConnections.Rows(e.RowIndex).DataBoundItem, DataRowView).IsNew) Then
          ' Paste sets this flag so that filling cells does not open the wizard for each new row.
          If (Not Me.DoNotShowConnectionWizard) Then
            Me.RunChangeConnectionForm(e.RowIndex)
          End If
        End If
        Exit Select
    End Select
  End Sub

  ''' <summary>
  ''' Enters the clicked column of the new row of an empty grid once Mono's grid has added its item,
  ''' before the grid moves to the item's first cell (see TableConnections_CellEnter).
  ''' </summary>
  Private Sub ConnectionStrings_CurrentChanged(ByVal sender As Object, ByVal e As EventArgs)
    If Me.MonoNewRowColumn < 0 OrElse Me.TableConnections.Rows.Count = 0 Then Return
    Dim column As Integer = Me.MonoNewRowColumn
    Me.MonoNewRowColumn = -1
    Me.TableConnections.CurrentCell = Me.TableConnections(column, 0)
  End Sub

  ''' <summary>
  ''' Starts a new connection wizard for existing line when user clicks a special button on cell.
  ''' </summary>
  Private Sub TableConnections_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellClick
    If (e.RowIndex < 0) Then
      Return
    End If

    Select Case (e.ColumnIndex)
      Case Me.ColumnChange.Index ' Need for a button click too.
        Me.RunChangeConnectionForm(e.RowIndex)
      Case Else
        ' Do nothing
    End Select
  End Sub

  ''' <summary>
  ''' Check selection after edit start.
  ''' </summary>
  Private Sub TableConnections_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles TableConnections.EditingControlShowing
    UpdateControls()
  End Sub

  ''' <summary>
  ''' Check selection after edit end.
  ''' </summary>
  Private Sub TableConnections_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellEndEdit
    UpdateControls()
    ' Mono's grid commits its new row when one of its cells is left by Enter or Up, outside any
    ' handler. The commit is made here first; a row it refuses gets the DataError message, stays
    ' while the grid ends the key with its row indexes, and is dropped then. A click on another row
    ' commits the row again within the message loop, which shows the message.
    If MonoNewRowEditing Is Nothing OrElse Not Me.TableConnections.Rows(e.RowIndex).IsNewRow Then Return
    Dim rowView As DataRowView = CType(Me.TableConnections.Rows(e.RowIndex).DataBoundItem, DataRowView)
    Try
      rowView.EndEdit()
    Catch ex As DataException
      If Control.MouseButtons <> MouseButtons.None Then Return
      TableConnections_DataError(Me.TableConnections, New DataGridViewDataErrorEventArgs(ex, e.ColumnIndex, e.RowIndex, DataGridViewDataErrorContexts.Commit))
      Me.TableConnections.AllowUserToAddRows = False
      Me.DoNotShowConnectionWizard = True
      BeginInvoke(New Action(Sub()
                               Me.DoNotShowConnectionWizard = False
                               rowView.CancelEdit()
                               EndNewRowOfMonoGrid()
                             End Sub))
    End Try
  End Sub

  ''' <summary>
  ''' Show a message to user in some cases.
  ''' </summary>
  ''' <remarks>Shows constraint and null value errors on commit.</remarks>
  Private Sub TableConnections_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles TableConnections.DataError
    Select Case e.Context
      Case DataGridViewDataErrorContexts.Commit
        ' Only constraint and null errors raised on commit get a message box.
        If (TypeOf (e.Exception) Is System.Data.ConstraintException OrElse TypeOf (e.Exception) Is System.Data.NoNullAllowedException) Then
          MsgBox(e.Exception.Message, MsgBoxStyle.Critical, Me.InitialText)
          e.ThrowException = False
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Shows an error that Mono's grid lets through as its DataError would, and drops the new row
  ''' that the grid failed to commit; any other error ends the program.
  ''' </summary>
  Private Sub Application_ThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
    If Me.IsDisposed Then Return
    Dim args As New DataGridViewDataErrorEventArgs(e.Exception, 0, 0, DataGridViewDataErrorContexts.Commit) With {.ThrowException = True}
    TableConnections_DataError(Me.TableConnections, args)
    If args.ThrowException Then
      Console.WriteLine(e.Exception)
      Application.Exit()
    Else
      EndNewRowOfMonoGrid(True)
    End If
  End Sub

  ''' <summary>
  ''' A click moves the current cell as the keys do (see ProcessCmdKey): within Mono's pending new
  ''' row the row stays open, and a click on another row ends it.
  ''' </summary>
  Private Sub TableConnections_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TableConnections.MouseDown
    Dim target As Integer = Me.TableConnections.HitTest(e.X, e.Y).RowIndex
    If target < 0 OrElse Not MonoNewRowPending Then Return
    If target = Me.TableConnections.CurrentCellAddress.Y Then KeepNewRowOfMonoGridOpen() Else LeaveNewRowOfMonoGrid()
  End Sub

  ''' <summary>
  ''' Keeps Mono's pending new row open while the current cell moves within it, as in the .NET grid:
  ''' Mono's grid would commit the row when the cell's edit ends, and cancel it when the cell was not
  ''' edited. The grid sees no new row until the next cell is entered (see TableConnections_CellEnter);
  ''' cleared for a moment, the pending flag keeps the grid from cancelling the cell's edit here.
  ''' </summary>
  Private Sub KeepNewRowOfMonoGridOpen()
    MonoNewRowEditing.SetValue(Me.TableConnections, False)
    Me.TableConnections.AllowUserToAddRows = False
    MonoNewRowEditing.SetValue(Me.TableConnections, True)
    ' A key or click that moves no cell (the text box's caret, the current cell) gets it back here.
    BeginInvoke(New Action(Sub() Me.TableConnections.AllowUserToAddRows = True))
  End Sub

  ''' <summary>
  ''' Ends Mono's pending new row when the current cell leaves it, as the .NET grid does: an empty
  ''' row is dropped; another one is committed, or gets the DataError message and is dropped. Mono's
  ''' grid cancels the row and starts another new row, which the move then fails to commit: the null
  ''' Name message, or the wizard again on its provider column. A cell in edit mode is ended by the
  ''' grid (see TableConnections_CellEndEdit).
  ''' </summary>
  ''' <returns>True if the current row was Mono's new row and is ended.</returns>
  Private Function LeaveNewRowOfMonoGrid() As Boolean
    Dim current As DataGridViewRow = Me.TableConnections.CurrentRow
    If current Is Nothing OrElse Me.TableConnections.IsCurrentCellInEditMode Then Return False
    Dim rowView As DataRowView = TryCast(current.DataBoundItem, DataRowView)
    If rowView Is Nothing OrElse Not rowView.IsNew Then Return False
    Dim drop As Boolean = IsDBNull(rowView("Name")) AndAlso IsDBNull(rowView("ProviderName")) AndAlso IsDBNull(rowView("ConnectionString")) AndAlso Not CBool(rowView("Enabled"))
    Try
      If Not drop Then rowView.EndEdit()
    Catch ex As DataException
      TableConnections_DataError(Me.TableConnections, New DataGridViewDataErrorEventArgs(ex, Me.TableConnections.CurrentCellAddress.X, current.Index, DataGridViewDataErrorContexts.Commit))
      drop = True
    End Try
    EndNewRowOfMonoGrid(drop)
    Return True
  End Function

  ''' <summary>
  ''' Keys on Mono's pending new row. Escape drops the row: Mono's grid cancels it and then adds
  ''' another item, which commits the cancelled one, and the null Name error would end the program.
  ''' Up, and Shift+Tab from its first cell, leave the row; Tab, Shift+Tab, Left, Right, Home and
  ''' End move within it.
  ''' </summary>
  Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
    If Me.TableConnections.ContainsFocus AndAlso MonoNewRowPending Then
      Dim address As Point = Me.TableConnections.CurrentCellAddress
      ' The column that the key enters in the row above.
      Dim above As Integer = -1
      Select Case keyData
        Case Keys.Escape
          EndNewRowOfMonoGrid(True)
          Return True
        Case Keys.Up
          above = address.X
        Case Keys.Shift Or Keys.Tab
          If address.X = 0 Then above = Me.TableConnections.ColumnCount - 1 Else KeepNewRowOfMonoGridOpen()
        Case Keys.Tab, Keys.Left, Keys.Right, Keys.Home, Keys.End
          KeepNewRowOfMonoGridOpen()
      End Select
      ' The ended row's cells are read again, so the cell above is entered here.
      If above >= 0 AndAlso address.Y > 0 AndAlso LeaveNewRowOfMonoGrid() Then
        Me.TableConnections.CurrentCell = Me.TableConnections(above, address.Y - 1)
        Return True
      End If
    End If
    ' Mono's grid would delete the selected rows itself, without leaving out its new row.
    If keyData = Keys.Delete AndAlso Me.TableConnections.Focused AndAlso MonoNewRowEditing IsNot Nothing AndAlso Me.TableConnections.SelectedRows.Count > 0 Then
      DeleteSelectedRows()
      Return True
    End If
    Return MyBase.ProcessCmdKey(msg, keyData)
  End Function

  Private Sub TableConnections_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellValidated
    Dim grid As DataGridView = CType(sender, DataGridView)
    Dim cell As DataGridViewCell = grid.Rows(e.RowIndex).Cells(e.ColumnIndex)
    ' Unbound columns such as the change button have no DataPropertyName and no row column to
    ' clear.
    If (String.IsNullOrEmpty(cell.OwningColumn.DataPropertyName)) Then Return

    If IsDBNull(cell.Value) Then Return
    ' The placeholder row has no bound item.
    If cell.OwningRow.DataBoundItem Is Nothing Then Return

    ' Remove existing error string
    Dim row As DataRow = CType(cell.OwningRow.DataBoundItem, DataRowView).Row
    ' Clears the column error on the DataRow once a non-null value passes validation.
    row.SetColumnError(cell.OwningColumn.DataPropertyName, Nothing)
  End Sub

  ''' <summary>
  ''' Check selection after selection changed.
  ''' </summary>
  Private Sub TableConnections_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TableConnections.SelectionChanged
    UpdateControls()
    ' Mono leaves the focus in the editing box that Escape took off the grid, and the menu keys
    ' (Ctrl+C...) would go there.
    If Not Me.TableConnections.IsCurrentCellInEditMode Then Me.TableConnections.Focus()
  End Sub

  ''' <summary>
  ''' Commits a check box change at once.
  ''' </summary>
  Private Sub TableConnections_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TableConnections.CurrentCellDirtyStateChanged, TableConnections.CellContentClick
    Dim grid As DataGridView = CType(sender, DataGridView)
    ' Mono's grid has no dirty state: there a click or Space on the check box of a data row commits.
    If grid.IsCurrentCellDirty OrElse (MonoNewRowEditing IsNot Nothing AndAlso TypeOf e Is DataGridViewCellEventArgs AndAlso Not grid.CurrentRow.IsNewRow) Then
      If TypeOf (grid.Columns(grid.CurrentCell.ColumnIndex)) Is DataGridViewCheckBoxColumn Then
        ' A check box change is otherwise committed only when the cell is left. Committing it and
        ' ending the row edit at once lets GetChanges see it, so the save prompt and Save include
        ' it.
        grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Dim rowView As DataRowView = CType(Me.TableConnections.CurrentRow.DataBoundItem, DataRowView)
        If (rowView IsNot Nothing) Then rowView.Row.EndEdit()
      End If
    End If
  End Sub
#End Region

#Region "Handle main menu"
  ''' <summary>
  '''   Handles "File|New" menu item command. Creates a new file.
  ''' </summary>
  Private Sub MenuItemFileNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileNew.Click, ButtonFileNew.Click
    ' Check data format and save if needed before closing 'Open file.
    If (Not ConfirmFileClose()) Then
      Return
    End If

    ' A cell left in edit mode would stay over the cleared table in Mono's grid (see OpenFile).
    Me.TableConnections.EndEdit()
    Me.ConnectionStrings.Clear()
    ' AcceptChanges after Clear leaves no pending deletions, so the next ConfirmFileClose does not
    ' ask to save the emptied table.
    Me.ConnectionStrings.AcceptChanges()

    Me.FileName = Nothing

    UpdateControls()
  End Sub

  ''' <summary>
  '''   Handles "File|Open" menu item command. Opens a file.
  ''' </summary>
  Private Sub MenuItemFileOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileOpen.Click, ButtonFileOpen.Click
    ' Check data format and save if needed before closing 'Open file.
    If (Not ConfirmFileClose()) Then
      Return
    End If

    ' Set default dialog folder and file name.
    If (IO.File.Exists(Me.FileName)) Then
      OpenFileDialog1.FileName = Me.FileName
      ' This assignment replaces the one above. The dialog gets the bare file name, and its folder
      ' goes in InitialDirectory.
      OpenFileDialog1.FileName = IO.Path.GetFileName(Me.FileName)
      OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(Me.FileName)
    Else
      If (String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory)) Then OpenFileDialog1.InitialDirectory = Environment.CurrentDirectory
    End If

    ' Set a timer to select first line
    Dim selectTimer As New Timer
    ' 100 ms after start, while the open dialog is showing, Home then Shift+End are sent to select
    ' the file name text. The timer stops after its first tick.
    selectTimer.Interval = 100
    AddHandler selectTimer.Tick, Sub(sender1 As Object, e1 As EventArgs)
                                   SendKeys.Send("{HOME}+{END}")
                                   selectTimer.Stop()
                                 End Sub
    selectTimer.Start()

    ' Prompt for new file
    If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
      Return
    End If

    Me.FileName = OpenFileDialog1.FileName
    OpenFile()

    UpdateControls()
  End Sub

  ''' <summary>
  '''   Handles "File|Reopen" menu item command. Opens an existing file.
  ''' </summary>
  Private Sub MenuItemFileReopen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileReopen.Click
    ' Reopen reads FileName again without the save prompt that Open and New use.
    OpenFile()
  End Sub

  ''' <summary>
  '''   Handles "File|Save" menu item command. Saves the data to the file.
  ''' </summary>
  Private Sub MenuItemFileSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileSave.Click, ButtonFileSave.Click
    If (String.IsNullOrEmpty(Me.FileName)) Then
      SaveAs()
    Else
      SaveFile()
    End If
  End Sub

  ''' <summary>
  '''   Handles "File|Save As" menu item command. Saves the data to the file.
  ''' </summary>
  Private Sub MenuItemFileSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileSaveAs.Click
    SaveAs()
  End Sub

  Private Sub SaveAs()
    If Not String.IsNullOrEmpty(Me.FileName) Then
      SaveFileDialog1.FileName = Me.FileName
      SaveFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(Me.FileName)
    ElseIf String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
      SaveFileDialog1.InitialDirectory = Environment.CurrentDirectory
    End If
    If SaveFileDialog1.ShowDialog = DialogResult.Cancel Then Return
    ' FileName is set first because SaveFile writes to it. This also updates the title and the
    ' status bar.
    FileName = SaveFileDialog1.FileName
    SaveFile()
  End Sub

  ''' <summary>
  '''   Handles "File|Exit" menu item command. Closes the application.
  ''' </summary>
  Private Sub MenuItemFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileExit.Click
    Close()
  End Sub

  ''' <summary>
  '''   Handles "Help|About gConnectionManager" menu item command.
  '''   Displays information about the program.
  ''' </summary>
  Private Sub MenuItemHelpAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemHelpAbout.Click
    Using ff As Form = New FormAbout
      ff.ShowDialog()
    End Using
  End Sub

  ''' <summary>
  '''   Handles EditCut Menu Item. Cut the selection.
  ''' </summary>
  Private Sub MenuItemEditCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEditCut.Click, ButtonEditCut.Click
    If (Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing) Then
      Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
      If (editBox IsNot Nothing) Then
        editBox.Cut()
      End If
    ElseIf Me.TableConnections.SelectedRows.Count > 0 Then
      ' Copy to clipboard table data
      CopyToClipboard(Me.TableConnections)
      DeleteSelectedRows()
      Me.TableConnections.ClearSelection()
      ' Cell (0, 0) exists even when every data row was cut, because the placeholder row is never
      ' removed.
      Me.TableConnections(0, 0).Selected = True
    End If
  End Sub

  ''' <summary>
  ''' Removes the selected lines from the list. Mono's grid moves the current cell off a deleted row
  ''' to the next one; on its new row it starts another row in the middle of the deletion and leaves
  ''' the current cell on the deleted row, so the new row is left out meanwhile.
  ''' </summary>
  Private Sub DeleteSelectedRows()
    Me.TableConnections.AllowUserToAddRows = MonoNewRowEditing Is Nothing
    For Each dataGridViewRow As DataGridViewRow In Me.TableConnections.SelectedRows
      If (Not dataGridViewRow.IsNewRow) Then
        ' The bound item is deleted: Mono's Rows.Remove takes only the grid row away.
        CType(dataGridViewRow.DataBoundItem, DataRowView).Delete()
      End If
    Next
    Me.TableConnections.AllowUserToAddRows = True
  End Sub

  ''' <summary>
  '''   Handles EditCopy Menu Item. Copy the selection.
  ''' </summary>
  Private Sub MenuItemEditCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEditCopy.Click, ButtonEditCopy.Click
    If (Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing) Then
      Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
      If (editBox IsNot Nothing) Then
        editBox.Copy()
      End If
    Else
      CopyToClipboard(Me.TableConnections)
    End If
  End Sub

  ''' <summary>
  '''   Handles EditPaste Menu Item. Paste from the clipboard.
  ''' </summary>
  Private Sub MenuItemEditPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEditPaste.Click, ButtonEditPaste.Click
    If (Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing) Then
      Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
      If (editBox IsNot Nothing) Then
        editBox.Paste()
      End If
    Else
      PasteFromClipboard(Me.TableConnections)
    End If
  End Sub

  ''' <summary>
  '''   Handles EditSelectAll menu item. Select all.
  ''' </summary>
  Private Sub MenuItemSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemSelectAll.Click
    If (Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing) Then
      Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
      If (editBox IsNot Nothing) Then
        editBox.SelectAll()
      End If
    Else
      Me.TableConnections.SelectAll()
      ' The .NET grid selects every row here; Mono's selects the cells only, which Copy would take
      ' as a cell selection.
      For Each row As DataGridViewRow In Me.TableConnections.Rows
        row.Selected = True
      Next
    End If
  End Sub

  ''' <summary>
  '''   Clipboard operations
  ''' </summary>
  Private Shared Sub CopyToClipboard(ByVal table As DataGridView)
    If (table.SelectedCells.Count = 0) Then Return

    ' A whole-row selection goes out as tab-separated text from GetTextForClipboard. A cell
    ' selection uses the grid's own clipboard content without header text.
    If (table.SelectedRows.Count > 0) Then
      ' copy only selected rows
      Dim data As String = GetTextForClipboard(table)
      ' The clipboard throws ExternalException when another process holds it, and the copy is then
      ' dropped without a message.
      Try
        If (Not String.IsNullOrEmpty(data)) Then Clipboard.SetText(data)
      Catch ex As System.Runtime.InteropServices.ExternalException
        ' Clipboard is not available
        Return
      End Try
    Else
      Dim dataObj As DataObject = table.GetClipboardContent
      If Not (dataObj Is Nothing) Then
        Try
          Clipboard.SetDataObject(dataObj)
        Catch ex As System.Runtime.InteropServices.ExternalException
          ' Clipboard is not available
          Return
        End Try
      End If
    End If
  End Sub

  Private Sub PasteFromClipboard(ByRef table As DataGridView)
    If (table.SelectedCells.Count = 0) Then Return

    ' Parse clipboard text
    Dim columnCount As Integer = 0
    ' columnCount is the width of the widest pasted line. With the grid's five columns, a
    ' three-column paste starting at column 3 gives 3 + 3 = 6 > 5 and is refused.
    Dim data As List(Of List(Of String)) = ParseClipboardText(Clipboard.GetText, columnCount)

    ' Find top left cell
    Dim startCell As DataGridViewCell = GetTopLeftCell(table)

    ' Check the total columns in pasted text
    If (startCell.ColumnIndex + columnCount > table.Columns.Count) Then
      ' Message about paste wider data and exit
      MsgBox(LocalizationManager.GetString("Pasted data have more columns that required"), MsgBoxStyle.Critical, InitialText)
      Return
    End If

    ' Get datatable
    Dim currency As CurrencyManager = CType(table.BindingContext(table.DataSource), CurrencyManager)
    Dim dt As DataTable = CType(table.DataSource, DataTable)
    ' BeginLoadData suspends constraint checks while cells are written. EndLoadData checks them
    ' again and throws a DataException on a violation.
    dt.BeginLoadData()

    ' Set the value to table
    DoNotShowConnectionWizard = True
    For rowIndex As Integer = 0 To data.Count - 1
      ' Table.Rows.Count - 1 is the new-row placeholder. In a multi-row paste, AddNew turns it
      ' into a real row before its cells are written. A single-row paste writes into the current
      ' row, which EndCurrentEdit below commits.
      ' Mono's grid holds no placeholder while its new row is pending: that row takes the data.
      If (startCell.RowIndex + rowIndex = table.Rows.Count - 1 AndAlso data.Count > 1 AndAlso Not MonoNewRowPending) Then
        ' Add a new row
        currency.AddNew()
      End If

      For colIndex As Integer = 0 To data(rowIndex).Count - 1
        Dim cell As DataGridViewCell = table.Item(startCell.ColumnIndex + colIndex, startCell.RowIndex + rowIndex)
        Try
          cell.Value = data(rowIndex)(colIndex)
        Catch ex As ArgumentException
          ' A value that the bound column cannot take goes to DataError, as in the .NET grid; Mono's throws it.
          TableConnections_DataError(table, New DataGridViewDataErrorEventArgs(ex, cell.ColumnIndex, cell.RowIndex, DataGridViewDataErrorContexts.Commit))
        End Try
      Next

      ' Set new name. The bound row is read: Mono's grid answers Nothing for each cell of its new row.
      If IsDBNull(CType(table.Rows(startCell.RowIndex + rowIndex).DataBoundItem, DataRowView)("Name")) Then
        table.Item(ColumnName.Index, startCell.RowIndex + rowIndex).Value = ConnectionConfiguration.GetNewName(dt, "Name", "New")
      End If
      ' Mono's grid lists a row twice once the next AddNew commits it, so each row is committed and
      ' the rows are read again, as after a one-row paste; the start cell is then a new object.
      If (MonoNewRowEditing IsNot Nothing AndAlso data.Count > 1) Then
        Dim startAddress As New Point(startCell.ColumnIndex, startCell.RowIndex)
        currency.EndCurrentEdit()
        EndNewRowOfMonoGrid()
        startCell = table.Item(startAddress.X, startAddress.Y)
      End If
    Next

    Try
      dt.EndLoadData()
    Catch ex As DataException
      ' Error message.
      MsgBox(ex.Message, MsgBoxStyle.Critical, InitialText)
    End Try
    If (data.Count = 1) Then
      Try
        currency.EndCurrentEdit()
        EndNewRowOfMonoGrid()
      Catch ex As DataException
        ' Error message.
        MsgBox(ex.Message, MsgBoxStyle.Critical, InitialText)
      End Try
    End If
    DoNotShowConnectionWizard = False
  End Sub

  ''' <summary>
  '''   Find top left cell from selection
  ''' </summary>
  Private Shared Function GetTopLeftCell(ByVal table As DataGridView) As DataGridViewCell
    If (table.SelectedCells.Count = 0) Then Return Nothing

    ' Row and column minimums are taken separately, so the result can be a cell outside the
    ' selection. Selected cells at (row 2, column 1) and (row 0, column 3) give row 0, column 1.
    Dim minRow As Integer = table.Rows.Count - 1
    Dim minCol As Integer = table.Columns.Count - 1

    For Each cell As DataGridViewCell In table.SelectedCells
      If (cell.RowIndex < minRow) Then
        minRow = cell.RowIndex
      End If
      If (cell.ColumnIndex < minCol) Then
        minCol = cell.ColumnIndex
      End If
    Next

    Return table.Rows(minRow).Cells(minCol)
  End Function

  ''' <summary>
  '''   Parse text to 2-dimension array and find the cell count
  ''' </summary>
  ''' <param name="text">Text from clipboard</param>
  ''' <param name="columnCount">Count of columns</param>
  ''' <returns>List of the string values</returns>
  Friend Shared Function ParseClipboardText(ByVal text As String, ByRef columnCount As Integer) As List(Of List(Of String))
    Dim result As New List(Of List(Of String))

    ' Extract the rows from text
    Dim rows() As String = text.Split(New [Char]() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
    For row As Integer = 0 To rows.Length - 1
      result.Add(New List(Of String))
      ' Extract the columns
      Dim cells() As String = rows(row).Split(New [Char]() {ControlChars.Tab})
      ' columnCount only grows, so the caller must pass 0 to get the widest row.
      If (columnCount < cells.Length) Then
        columnCount = cells.Length
      End If

      For col As Integer = 0 To cells.Length - 1
        result(row).Add(cells(col))
      Next
    Next

    Return result
  End Function

  Friend Shared Function GetTextForClipboard(ByVal table As DataGridView) As String
    Dim result As New System.Text.StringBuilder
    Dim columns As New List(Of Integer)
    For Each column As DataGridViewColumn In table.Columns
      ' Type names are matched exactly, so the button column and any subclass of these column
      ' types are left out.
      Select Case column.GetType.ToString
        Case "System.Windows.Forms.DataGridViewCheckBoxColumn", "System.Windows.Forms.DataGridViewComboBoxColumn", "System.Windows.Forms.DataGridViewLinkColumn", "System.Windows.Forms.DataGridViewTextBoxColumn"
          columns.Add(column.Index)
        Case Else
          ' do nothing.
          Continue For
      End Select

    Next

    ' SelectedRows is read from its last entry to its first, and the placeholder row is never
    ' copied.
    For i As Integer = table.SelectedRows.Count - 1 To 0 Step -1
      Dim row As DataGridViewRow = table.SelectedRows(i)

      If (row.IsNewRow) Then Continue For

      ' Each row becomes its copied cells joined by tabs, followed by a line break, e.g.
      ' True<Tab>Main<Tab>provider<Tab>connection string. A null cell adds nothing but keeps its
      ' tab. At least one copyable column must exist, because the last one is read at Count - 1.
      For index As Integer = 0 To columns.Count - 2
        result.Append(row.Cells(columns(index)).Value)
        result.Append(ControlChars.Tab)
      Next

      result.Append(row.Cells(columns(columns.Count - 1)).Value)

      result.AppendLine()
    Next

    Return result.ToString
  End Function
#End Region

#Region "Show help."
  ''' <summary>
  '''   Handles "Help|Help" menu item command. Opens a contents item.
  ''' </summary>
  Private Sub MenuItemHelpContents_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemHelpContents.Click
    AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
  End Sub

  ''' <summary>
  '''   Handles HelpButtonClicked event.
  ''' </summary>
  Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.HelpButtonClicked
    AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
    ' Cancelling keeps the form out of its context-help mode, and the topic is shown directly.
    e.Cancel = True
  End Sub

  ''' <summary>
  '''   Show help from Menu list if user use "F1" shortcut, for example. For context help for special controls using it.
  ''' </summary>
  Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
    AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
    ' Handled stops the request from reaching parent controls.
    hlpevent.Handled = True
  End Sub
#End Region

#Region "Compatibility stuff"
  ''' <summary>
  ''' When user enters a value for cell from Clipboard connection wizard is skipped
  ''' </summary>
  Private DoNotShowConnectionWizard As Boolean = False
  ''' <summary>The column entered on the new row of an empty grid until Mono's grid adds its item; -1 otherwise.</summary>
  Private MonoNewRowColumn As Integer = -1
  ''' <summary>The pending new row flag of Mono's grid; Nothing on .NET.</summary>
  Private Shared ReadOnly MonoNewRowEditing As Reflection.FieldInfo = GetType(DataGridView).GetField("new_row_editing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
  ''' <summary>True while Mono's grid holds a pending new row.</summary>
  Private ReadOnly Property MonoNewRowPending As Boolean
    Get
      Return MonoNewRowEditing IsNot Nothing AndAlso CBool(MonoNewRowEditing.GetValue(Me.TableConnections))
    End Get
  End Property
#End Region
End Class
