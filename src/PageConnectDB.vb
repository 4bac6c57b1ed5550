' Lets the user choose a server, an authentication mode, and either a database or a file for the
' shared ConnectionData.Connection, and marks the wizard step complete only when that connection
' tests Ok. Controls are bound once to the connection and to this page's computed properties. The
' page raises PropertyChanged and also listens to the connection's PropertyChanged, re-reading
' bindings and retesting when credentials, server or file change. Test results are cached per
' connection string in TestedConnectionStrings: typing only looks up the cache, while committing a
' value, browsing or pressing Test opens a real connection. Reload must run before the page is
' used, because it creates the bindings and fills the server and database lists.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports SaveToDB.Tools

''' <summary>
''' PageConnectDB class: step of wizard for defining server, logon credentials, database or file name.
''' </summary>
Partial Public Class PageConnectDB : Inherits PageBase : Implements INotifyPropertyChanged

    ''' <summary>
    ''' Gates LogConnectionStringResults; the default value "1" leaves the switch enabled unless
    ''' configuration overrides it.
    ''' </summary>
    Friend Shared DebugSwitch As New BooleanSwitch( _
        "DebugConnectDB", _
        "Debug ConnectDB", _
        "1")

#Region " Overridden methods "

    ''' <summary>
    ''' Has no body, so resizing this page does nothing here; the VisibleChanged handler resets the
    ''' parent form to its minimum size instead.
    ''' </summary>
    Friend Overrides Sub AutoResize()
    End Sub

    ''' <summary>
    ''' Re-runs the connection check, which may open a connection, so the wizard advances only when
    ''' the current connection string has tested Ok.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        Me.UpdateConnectionStatus()
        Return Me.StepComplete
    End Function

    Friend Overrides Sub Reload()
        ' These private fields hold the value of the alternative that is not selected, so
        ' ChangeDatabaseFileName can restore it when the user switches between database and file.
        Me.database = ConnectionData.Connection.Database
        Me.filename = ConnectionData.Connection.FileName

        Dim rebindAll As Boolean = False
        ' The server box has no bindings until BindControls has run, which marks the first load;
        ' BindControls must run only once, because adding a second binding for the same control
        ' property throws.
        If ComboBoxServer.DataBindings.Count = 0 Then
            Me.BindControls()
            rebindAll = True

        ElseIf Me.LastServerType <> ConnectionData.Connection.Provider.Server.ServerType _
            OrElse ConnectionData.Connection.Provider.IsDsn Then

            ' A different server type or a DSN provider can make the current server and database
            ' lists wrong, so they are rebuilt.
            rebindAll = True
        End If


        ' FillServerList also refills or resets the database list; LastServerType is recorded so a
        ' later Reload with the same type and no DSN skips the refill.
        If rebindAll Then
            Me.FillServerList()
            Me.LastServerType = ConnectionData.Connection.Provider.Server.ServerType
        End If
        ' Runs after the lists are filled because FillServerList can set the connection's Server,
        ' which the enabled states depend on.
        Me.SetFormControls()

        Me.UpdateConnectionStatus()

        ' Assigned last so the box shows the connection's Server even if filling or selecting list
        ' items changed the displayed text.
        ComboBoxServer.Text = ConnectionData.Connection.Server

        ' A text server type ends the wizard at this page.
        Me.HasNextStep = Not ConnectionData.Connection.Provider.Server.IsText
    End Sub

    Private Sub PageConnectDB_VisibleChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.VisibleChanged

        If Me.Visible Then
            ' resized page is shown on change step - set initial size
            Me.ParentForm.Size = Me.ParentForm.MinimumSize
        End If

        LinkLabelConnectionExamples.TabStop = False

        ' Focus goes to the server box only when it can be edited.
        If ComboBoxServer.Enabled Then
            ComboBoxServer.Select()
        End If
    End Sub

#End Region

#Region " Logging "

    ''' <summary>
    ''' Lazily created and shared by all instances, so debug lines from every page collect in one
    ''' builder.
    ''' </summary>
    Friend Shared ReadOnly Property DebugStringBuilder() As StringBuilder
        Get
            If _DebugStringBuilder Is Nothing Then
                _DebugStringBuilder = New StringBuilder
            End If
            Return _DebugStringBuilder
        End Get
    End Property
    Private Shared _DebugStringBuilder As StringBuilder

    ''' <summary>
    ''' Calls to this method, including evaluation of their arguments, exist only in DEBUG builds;
    ''' each line records the message, the connection string and the current StepComplete.
    ''' </summary>
    <Conditional("DEBUG")> _
    Friend Sub LogConnectionStringResults(ByVal message As String, ByVal connection As DbObjectConnection)
        If DebugSwitch.Enabled Then
            DebugStringBuilder.AppendLine( _
                String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", _
                message, _
                connection.ExcelConnectionString, _
                StepComplete))
        End If
    End Sub

#End Region

#Region " Reload "

    ''' <summary>
    ''' Holds the server type for which the lists were last filled; Reload compares it with the
    ''' current type.
    ''' </summary>
    Private LastServerType As DbServerType = DbServerType.NotInitialized

    ''' <summary>
    ''' Connection values bound to Text use the default update mode, so they reach the connection
    ''' when the control validates; Checked and Enabled bindings to this page use OnPropertyChanged.
    ''' </summary>
    Private Sub BindControls()
        ' bind controls: bind methods and properties to values on a form

        ComboBoxServer.DataSource = Me.ServerList
        ComboBoxServer.DataBindings.Add("Text", ConnectionData.Connection, "Server")

        ' Both authentication radios drive the same IntegratedSecurity flag, one directly and the
        ' other through its inverse IsNativeSecurity.
        RadioButtonWindowsAuth.DataBindings.Add("Checked", _
        ConnectionData.Connection, "IntegratedSecurity", True, DataSourceUpdateMode.OnPropertyChanged)
        RadioButtonNativeAuth.DataBindings.Add("Checked", _
            Me, "IsNativeSecurity", True, DataSourceUpdateMode.OnPropertyChanged)

        TextBoxUserName.DataBindings.Add("Text", ConnectionData.Connection, "UserName")
        TextBoxPassword.DataBindings.Add("Text", ConnectionData.Connection, "Password")

        ' The Enabled sources are computed read-only properties that raise no change notice, so
        ' UpdateBindedControls must call ReadValue to refresh them.
        TextBoxUserName.DataBindings.Add("Enabled", _
            Me, "UserNameEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
        TextBoxPassword.DataBindings.Add("Enabled", _
            Me, "PasswordEnabled", True, DataSourceUpdateMode.OnPropertyChanged)

        ' IsDatabaseSelected and IsFileNameSelected are two views of the single
        ' _IsDatabaseSelected field, so checking one radio flips the other.
        RadioButtonDatabase.DataBindings.Add("Checked", _
            Me, "IsDatabaseSelected", True, DataSourceUpdateMode.OnPropertyChanged)

        RadioButtonFileName.DataBindings.Add("Checked", _
            Me, "IsFileNameSelected", True, DataSourceUpdateMode.OnPropertyChanged)

        ' The bound list is filled and cleared in place by FillDatabaseList and
        ' FillInitialDatabaseList, so the box follows those changes.
        ComboBoxDatabase.DataSource = Me.DatabaseList
        ComboBoxDatabase.DataBindings.Add("Text", ConnectionData.Connection, "Database")
        ComboBoxDatabase.DataBindings.Add("Enabled", _
            Me, "DatabaseEnabled", True, DataSourceUpdateMode.OnPropertyChanged)

        TextBoxFileName.DataBindings.Add("Text", ConnectionData.Connection, "FileName")
        TextBoxFileName.DataBindings.Add("Enabled", _
            Me, "FileNameEnabled", True, DataSourceUpdateMode.OnPropertyChanged)

    End Sub

    Private Sub SetFormControls()

        ' Removing before adding keeps exactly one subscription however often Reload runs, since
        ' removing a handler that is not attached does nothing.
        RemoveHandler ConnectionData.Connection.PropertyChanged, AddressOf Me.Connection_PropertyChanged
        AddHandler ConnectionData.Connection.PropertyChanged, AddressOf Me.Connection_PropertyChanged

        ' simpilify code: use local reference
        Dim serverObject As DbServer = ConnectionData.Connection.Provider.Server


        ' some actions require different vaules of Cursor - now they are explicitly set to default value
        Me.Cursor = Cursors.Default

        ' The following controls are diabled by some options when wizard page is loaded
        ComboBoxServer.Enabled = Me.ServerEnabled
        ' A disabled server box is shown in Simple style.
        ComboBoxServer.DropDownStyle = If(ComboBoxServer.Enabled, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)
        RadioButtonWindowsAuth.Enabled = Me.IntegratedSecurityEnabled
        RadioButtonNativeAuth.Enabled = Me.NativeSecurityEnabled

        ' server type allows mix of Database and FileName specifications
        PanelDatabaseLabels.Visible = serverObject.IsDatabaseSupported OrElse serverObject.IsFileNameSupported
        RadioButtonFileName.Visible = serverObject.IsFileNameSupported
        ' The two radios are offered only when the server supports both forms and no DSN fixes the
        ' database; for example, a DSN whose DsnDatabase is set disables both radios.
        RadioButtonDatabase.Enabled = serverObject.IsDatabaseSupported AndAlso serverObject.IsFileNameSupported _
            AndAlso Not (ConnectionData.Connection.Provider.IsDsn AndAlso _
            Not String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnDatabase))
        RadioButtonFileName.Enabled = RadioButtonDatabase.Enabled

        ComboBoxDatabase.Enabled = serverObject.IsDatabaseSupported
        ComboBoxDatabase.Visible = serverObject.IsDatabaseSupported
        TextBoxFileName.Visible = serverObject.IsFileNameSupported
        ButtonBrowse.Visible = serverObject.IsFileNameSupported


        ' When neither form is supported the selection is left unchanged and the panel stays
        ' hidden.
        If Not serverObject.IsDatabaseSupported AndAlso Not serverObject.IsFileNameSupported Then

        ElseIf serverObject.IsDatabaseSupported AndAlso serverObject.IsFileNameSupported Then

            ' may use both FileName and Database
            Me.IsDatabaseSelected = String.IsNullOrEmpty(ConnectionData.Connection.FileName)

        ElseIf serverObject.IsFileNameSupported Then

            ' only FileName may be used
            Me.IsFileNameSelected = True

        Else

            ' only Database may be used
            Me.IsDatabaseSelected = True
        End If

        ' database box cannot be edited by the user if database is discoverable
        ComboBoxDatabase.DropDownStyle = If( _
            serverObject.IsDatabaseDiscoverable _
            , ComboBoxStyle.DropDownList _
            , ComboBoxStyle.DropDown)

        ' The create-database button is shown only for the DbServerType.SqlServerCE server type.
        ButtonCreateDatabase.Visible = (serverObject.ServerType = DbServerType.SqlServerCE)

        ' Pushes the recomputed Enabled and Checked values into the controls after the state above
        ' has been set.
        Me.UpdateBindedControls()
    End Sub

    ''' <summary>
    ''' Calls ReadValue only for bindings whose source is this page or a DbServer, and only on the
    ''' page's direct child controls; bindings to the connection itself are not re-read here.
    ''' </summary>
    Private Sub UpdateBindedControls()
        Dim c As Control
        For Each c In Me.Controls
            Dim b As Binding
            For Each b In c.DataBindings
                If b.DataSource Is Nothing Then

                ElseIf b.DataSource Is Me Then

                    b.ReadValue()

                ElseIf TypeOf b.DataSource Is DbServer Then

                    b.ReadValue()

                End If
            Next
        Next
    End Sub

#End Region

#Region " Bind properties to Connection "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Bindings created with OnPropertyChanged mode listen to this event and re-read the named
    ''' property.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        If Not PropertyChangedEvent Is Nothing Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
    Private database As String
    Private filename As String

    ''' <summary>
    ''' Credential, server and file changes re-read the page bindings and retest the connection;
    ''' Database changes only retest, and other property names are ignored.
    ''' </summary>
    Private Sub Connection_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "IntegratedSecurity", "Server", "Password", "FileName"
                Me.UpdateBindedControls()
                Me.UpdateConnectionStatus()

            Case "UserName"
                With ConnectionData.Connection
                    ' The helper is asked to preset a password only when a user name is given and
                    ' no password has been entered yet.
                    If Not String.IsNullOrEmpty(.UserName) _
                        AndAlso String.IsNullOrEmpty(.Password) Then

                        ' find user password to preset Password if Password is not specified.
                        ConnectionData.Helper.FindUserPassword(ConnectionData.Connection)

                    End If

                    Me.UpdateBindedControls()
                    Me.UpdateConnectionStatus()
                End With

            Case "Database"
                ' In DropDownList style the selection handler already sets Database and calls
                ' UpdateConnectionStatus, so testing again here would open a second connection.
                If ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList Then
                    ' ComboBoxDatabase.SelectionChangeCommitted changes ConnectionData.Connection.Database
                    Exit Select
                Else
                    Me.UpdateConnectionStatus()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' The server box is disabled when the server type takes no server or when the DSN already
    ''' supplies one.
    ''' </summary>
    Public ReadOnly Property ServerEnabled() As Boolean
        Get
            With ConnectionData.Connection.Provider
                If Not .Server.IsServerSupported OrElse Not String.IsNullOrEmpty(.DsnServer) Then
                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    ''' <summary>
    ''' With a DSN, integrated security is offered only if the DSN sets no integrated security and
    ''' supplies both a user name and a password; a DSN with a user name but an empty password
    ''' disables it.
    ''' </summary>
    Public ReadOnly Property IntegratedSecurityEnabled() As Boolean
        Get
            With ConnectionData.Connection.Provider
                If Not .Server.IsIntegratedSecuritySupported _
                    OrElse (.IsDsn AndAlso (.DsnIntegratedSecurity OrElse _
                    String.IsNullOrEmpty(.DsnUserName) OrElse String.IsNullOrEmpty(.DsnPassword))) Then

                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Uses the same DSN rule as IntegratedSecurityEnabled, so with a DSN both radios are enabled
    ''' or disabled together unless the server lacks support for one of them.
    ''' </summary>
    Public ReadOnly Property NativeSecurityEnabled() As Boolean
        Get
            With ConnectionData.Connection.Provider
                If (Not .Server.IsUserNameSupported AndAlso Not .Server.IsPasswordSupported) _
                    OrElse (.IsDsn AndAlso (.DsnIntegratedSecurity OrElse _
                    String.IsNullOrEmpty(.DsnUserName) OrElse String.IsNullOrEmpty(.DsnPassword))) Then

                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Disabled under integrated security, when the server takes no user name, or when the DSN
    ''' supplies one.
    ''' </summary>
    Public ReadOnly Property UserNameEnabled() As Boolean
        Get
            With ConnectionData.Connection
                If .IntegratedSecurity OrElse _
                    Not .Provider.Server.IsUserNameSupported OrElse _
                    Not String.IsNullOrEmpty(.Provider.DsnUserName) Then

                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    Public ReadOnly Property PasswordEnabled() As Boolean
        Get
            With ConnectionData.Connection
                If .IntegratedSecurity OrElse _
                    Not .Provider.Server.IsPasswordSupported OrElse _
                    Not String.IsNullOrEmpty(.Provider.DsnPassword) Then

                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Requires IsServerCredentialsOk, so the database box stays disabled until server and
    ''' credentials are enough to reach the server, and also while file mode is selected.
    ''' </summary>
    Public ReadOnly Property DatabaseEnabled() As Boolean
        Get
            With ConnectionData.Connection
                If Not .Provider.Server.IsDatabaseSupported OrElse _
                    Not String.IsNullOrEmpty(.Provider.DsnDatabase) OrElse _
                    Not .IsServerCredentialsOk OrElse _
                    Not Me.IsDatabaseSelected Then

                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    Public ReadOnly Property FileNameEnabled() As Boolean
        Get
            With ConnectionData.Connection
                If Not .Provider.Server.IsFileNameSupported OrElse _
                    Not Me.IsFileNameSelected Then

                    Return False
                End If
            End With

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Runs after _IsDatabaseSelected has already changed. It saves the value being hidden and
    ''' restores the saved alternative: with FileName "a.sdf", switching to database stores "a.sdf",
    ''' writes the saved database and clears FileName, and switching back writes "a.sdf" again.
    ''' </summary>
    Private Sub ChangeDatabaseFileName()
        If _IsDatabaseSelected Then
            filename = ConnectionData.Connection.FileName
            ConnectionData.Connection.Database = database
            ConnectionData.Connection.FileName = Nothing
        Else
            database = ConnectionData.Connection.Database
            ' Clearing the selection first keeps the list box from still showing a database after
            ' Database is set to Nothing.
            ComboBoxDatabase.SelectedIndex = -1
            ConnectionData.Connection.Database = Nothing
            ConnectionData.Connection.FileName = filename
        End If
    End Sub

    Private _IsDatabaseSelected As Boolean

    Public Property IsDatabaseSelected() As Boolean
        Get
            Return _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            ' Returning early on an unchanged value keeps the two-way radio binding from repeating
            ' the swap when it writes back the current value.
            If _IsDatabaseSelected = value Then
                Exit Property
            End If

            _IsDatabaseSelected = value

            Me.ChangeDatabaseFileName()

            Me.NotifyPropertyChanged("IsDatabaseSelected")

            ' Only looks up the cached status, so switching modes never opens a connection.
            Me.UpdateTestedConnectionStatus()

        End Set
    End Property

    ''' <summary>
    ''' The getter inverts the shared field. In the setter, a value equal to _IsDatabaseSelected is
    ''' a real change: with database selected (True), setting this to True flips the field to False
    ''' and swaps the values; setting it to False already matches and exits.
    ''' </summary>
    Public Property IsFileNameSelected() As Boolean
        Get
            Return Not _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            If _IsDatabaseSelected = value Then
                ' revert the value
                _IsDatabaseSelected = Not value

                Me.ChangeDatabaseFileName()

                Me.NotifyPropertyChanged("IsFileNameSelected")

                Me.UpdateTestedConnectionStatus()

            Else
                Exit Property
            End If
        End Set
    End Property

    ''' <summary>
    ''' The connection is written only when the value differs, so the radio bindings pushing back
    ''' their current states cause no assignment.
    ''' </summary>
    Public Property IsNativeSecurity() As Boolean
        Get
            Return Not ConnectionData.Connection.IntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            If ConnectionData.Connection.IntegratedSecurity <> Not value Then
                ConnectionData.Connection.IntegratedSecurity = Not value
            End If
        End Set
    End Property

#End Region

#Region " Connection status "

    ''' <summary>
    ''' Maps each tested connection string to its last DbExecuteStatus for the life of the page;
    ''' every TestConnection call overwrites the entry for its string.
    ''' </summary>
    Private TestedConnectionStrings As New Dictionary(Of String, DbExecuteStatus)

    Private Sub UpdateTestedConnectionStatus()
        Me.UpdateTestedConnectionStatus(ConnectionData.Connection)
    End Sub

    ''' <summary>
    ''' Never opens a connection: StepComplete is true only when credentials are sufficient and this
    ''' exact string has a cached Ok status, so any string not yet tested gives False.
    ''' </summary>
    Private Sub UpdateTestedConnectionStatus(ByVal connection As DbObjectConnection)
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized

        Me.StepComplete = _
                connection.IsDatabaseCredentialsOk AndAlso _
                Me.TestedConnectionStrings.TryGetValue( _
                    connection.ExcelConnectionString, _
                    status) AndAlso _
                status = DbExecuteStatus.Ok
    End Sub

    ''' <summary>
    ''' A string already known to fail is not retried. Otherwise, if credentials are sufficient, the
    ''' connection is tested without force, and on success the server is added to the server list.
    ''' </summary>
    Private Sub UpdateConnectionStatus()
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized

        ' No Exit here: execution continues, and TestConnection returns BadConnectionString for an
        ' empty string, so StepComplete still ends False.
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            Me.StepComplete = False

        ElseIf Me.TestedConnectionStrings.TryGetValue( _
            ConnectionData.Connection.ExcelConnectionString, _
            status) AndAlso _
            status <> DbExecuteStatus.Ok Then

            Me.StepComplete = False

            Exit Sub
        End If

        If Not ConnectionData.Connection.IsDatabaseCredentialsOk Then
            Me.StepComplete = False
            Exit Sub
        End If

        ' Uses a short timeout of 5, unlike the Test button, which passes
        ' ConnectionData.ConnectionTimeout and force True.
        status = Me.TestConnection(False, 5)

        Me.StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso _
            status = DbExecuteStatus.Ok

        ' A server that connected but is missing from the list is put first and selected, so the
        ' next visit offers it.
        If Me.StepComplete AndAlso _
            Not String.IsNullOrEmpty(ConnectionData.Connection.Server) AndAlso _
            ServerList.IndexOf(ConnectionData.Connection.Server) < 0 Then

            If ServerList.Count = 0 Then
                ServerList.Add(ConnectionData.Connection.Server)
            Else
                ServerList.Insert(0, ConnectionData.Connection.Server)
            End If
            ComboBoxServer.SelectedItem = ConnectionData.Connection.Server
        End If

    End Sub

    ''' <summary>
    ''' Shows the wait cursor during the test and restores it in Finally even if the loader throws;
    ''' a status is cached only when the call returns, under the connection string read after the
    ''' test.
    ''' </summary>
    Private Function TestConnection( _
        ByVal force As Boolean, _
        ByVal connectionTimeout As Integer) As DbExecuteStatus
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            Return DbExecuteStatus.BadConnectionString
        End If

        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized

        Me.Cursor = Cursors.WaitCursor
        Try
            status = DbLoader.TestConnection( _
                ConnectionData.Connection, _
                force, _
                connectionTimeout)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Me.TestedConnectionStrings(ConnectionData.Connection.ExcelConnectionString) = status
        Return status
    End Function

#End Region

#Region " Connection Status Message "

    ''' <summary>
    ''' Reads the loader's shared last message and status, so it must be called right after the test
    ''' it reports; some statuses append an extra hint paragraph.
    ''' </summary>
    Friend Shared Function ConnectionStatusMessage() As String
        Dim msg As New StringBuilder

        msg.AppendLine(DbLoader.LastMessage)

        Select Case DbLoader.LastStatus()
            Case DbExecuteStatus.SysNotSupported
                msg.AppendLine()
                msg.AppendLine( _
                    LocalizationManager.GetString( _
                    "Microsoft Excel does not support connection as SYS with SYSDBA or SYSOPER.\r\n" & _
                    "You may connect as SYSTEM."))

            Case DbExecuteStatus.BracketsNotSupported
                msg.AppendLine()
                msg.AppendLine( _
                    LocalizationManager.GetString( _
                    "Microsoft Excel has the brackets in the installation path:\r\n" & _
                    "{0}\r\n\r\n" & _
                    "The Oracle Database provider does not work in this environment.\r\n" & _
                    "See the help to fix this issue.", DbLoader.ExecutablePath))

            Case DbExecuteStatus.SqlError
                msg.AppendLine()
                msg.AppendLine( _
                    LocalizationManager.GetString( _
                    "Please contact SaveToDB developers about this issue."))

            Case DbExecuteStatus.GeneralError
                msg.AppendLine()
                msg.AppendLine( _
                    LocalizationManager.GetString( _
                    "Please contact SaveToDB developers about this issue."))
        End Select

        Return msg.ToString
    End Function

#End Region

#Region " Button Browse Click "

    Private Sub ButtonBrowse_Click( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ButtonBrowse.Click

        ' set current filename
        Dim selectedFile As String = TextBoxFileName.Text
        ' The text box value, which may be a relative name, is offered as the dialog's starting
        ' file.
        OpenFileDialog1.FileName = selectedFile

        ' ignore changes to the sub directory
        If Not String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
            ' set once ConnectionData.InitialDirectory when OpenFileDialog1.FileName was empty
            ' do nothing

        ElseIf String.IsNullOrEmpty(selectedFile) _
            OrElse selectedFile.IndexOf("|"c) >= 0 _
            OrElse String.IsNullOrEmpty(IO.Path.GetDirectoryName(selectedFile)) Then

            ' use directory defined at ConnectionData.Init
            OpenFileDialog1.InitialDirectory = ConnectionData.InitialDirectory

        Else

            ' use directory from fileName
            OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(selectedFile)

        End If

        ' set server-specific filter
        OpenFileDialog1.Filter = LocalizationManager.GetString( _
            ConnectionData.Connection.Provider.Server.FileNameFilter)

        ' set current extension based upon the file extension
        OpenFileDialog1.FilterIndex = PageConnectDB.GetFilterIndex( _
            OpenFileDialog1.Filter, OpenFileDialog1.FileName)

        ' do not restore the working directory
        OpenFileDialog1.RestoreDirectory = False
        ' Exactly one existing file must be chosen.
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.CheckFileExists = True
        ' OpenFileDialog1.ValidateNames - do not verify extension (avoid Access Denied)
        OpenFileDialog1.ValidateNames = False

        ' default result is DialogResult.Cancel
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        selectedFile = OpenFileDialog1.FileName
        ' A file directly inside ConnectionData.InitialDirectory is stored by name only unless
        ' KeepDatabasePath is set; both forms of the directory, with and without a trailing
        ' backslash, are checked. With InitialDirectory C:\Data, choosing C:\Data\db.sdf stores
        ' "db.sdf", while C:\Data\sub\db.sdf keeps the full path.
        If (System.IO.Path.GetDirectoryName(selectedFile) = ConnectionData.InitialDirectory OrElse _
            System.IO.Path.GetDirectoryName(selectedFile) = ConnectionData.InitialDirectory & "\") AndAlso _
            Not ConnectionData.KeepDatabasePath Then

            ' Convert local FileName into relative path "file.xls" instead of "d:\xlWork\file.xls"
            Me.FileName = System.IO.Path.GetFileName(selectedFile)
        Else
            Me.FileName = selectedFile
        End If
        ' Me.FileName is the private filename field, since VB names ignore case; setting it before
        ' IsFileNameSelected lets ChangeDatabaseFileName write the chosen file when switching from
        ' database mode, and the assignment below covers the case where file mode was already
        ' selected and no swap runs.
        TextBoxFileName.Text = Me.FileName
        Me.IsFileNameSelected = True

        ConnectionData.Connection.FileName = Me.FileName
    End Sub


    ''' <summary>
    ''' Filter strings alternate description and pattern, so odd indexes hold patterns and the
    ''' 1-based filter index is (i + 1) \ 2. With "Db|*.sdf|All|*.*", "x.sdf" matches at i = 1 and
    ''' gives 1, while "x.txt" falls back to "*.*" at i = 3 and gives 2; with no filter or no name
    ''' the result is 1.
    ''' </summary>
    Friend Shared Function GetFilterIndex(ByVal filter As String, ByVal fileName As String) As Integer
        If String.IsNullOrEmpty(filter) OrElse String.IsNullOrEmpty(fileName) Then
            Return 1
        End If

        Dim strArray() As String = filter.Split(New String() {"|"}, StringSplitOptions.None)

        Dim extension As String

        ' A name without an extension yields an empty extension, which IndexOf finds at position
        ' 0, so the first pattern is chosen.
        extension = IO.Path.GetExtension(fileName)
        For i As Integer = 1 To strArray.Length - 1 Step 2
            If strArray(i).IndexOf(extension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return (i + 1) \ 2
            End If
        Next

        extension = "*.*"
        For i As Integer = 1 To strArray.Length - 1 Step 2
            If strArray(i).IndexOf(extension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return (i + 1) \ 2
            End If
        Next

        Return 1
    End Function

#End Region

#Region " Create SQL Server CE Database "

    ''' <summary>
    ''' Passes the provider, the current file and the initial directory to the dialog and, unless it
    ''' is cancelled, copies the new file and its password into the page and the connection.
    ''' Argument, IO and other system exceptions are shown in a message box, and the form is
    ''' disposed in Finally.
    ''' </summary>
    Private Sub ButtonCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ButtonCreateDatabase.Click

        Dim createSqlServerCEDatabase As New FormCreateSqlServerCeDatabase()
        Try
            createSqlServerCEDatabase.Provider = ConnectionData.Connection.Provider
            createSqlServerCEDatabase.FileName = TextBoxFileName.Text
            createSqlServerCEDatabase.InitialDirectory = ConnectionData.InitialDirectory
            If createSqlServerCEDatabase.ShowDialog() = DialogResult.Cancel Then
                Exit Sub
            End If

            Me.FileName = createSqlServerCEDatabase.FileName
            TextBoxFileName.Text = Me.FileName
            TextBoxPassword.Text = createSqlServerCEDatabase.Password
            ' The Text binding writes only on validation, so WriteValue pushes the new password
            ' into the connection at once.
            TextBoxPassword.DataBindings("Text").WriteValue()
            ' As in ButtonBrowse_Click, Me.FileName is the private filename field that
            ' ChangeDatabaseFileName restores when switching to file mode.
            Me.IsFileNameSelected = True

            ConnectionData.Connection.FileName = Me.FileName

        Catch ex As System.ArgumentException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        Catch ex As System.IO.IOException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        Catch ex As System.SystemException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        Finally
            createSqlServerCEDatabase.Dispose()
        End Try

    End Sub

#End Region

#Region " Button TestConnection Click "

    Private Sub ButtonTestConnection_Click( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ButtonTestConnection.Click

        ' Forces a real test with the configured timeout, even for a string already cached, and
        ' then reports the result.
        Dim status As DbExecuteStatus = Me.TestConnection(True, ConnectionData.ConnectionTimeout)

        Me.StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso _
            status = DbExecuteStatus.Ok

        Select Case status

            Case DbExecuteStatus.Ok
                MsgBox(LocalizationManager.GetString("Test connection succeded."), _
                    MsgBoxStyle.Information, Me.ParentForm.Text)

            Case Else
                MsgBox(PageConnectDB.ConnectionStatusMessage, _
                    MsgBoxStyle.Exclamation, Me.ParentForm.Text)

        End Select

    End Sub

#End Region

#Region " Button ConnectionExamples Click "

    Private Sub LinkLabelConnectionExamples_LinkClicked( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles LinkLabelConnectionExamples.LinkClicked

        ShowHelp.Invoke()

    End Sub

#End Region

#Region " Refresh Server List "

    Friend ReadOnly Property ServerList() As BindingList(Of String)
        Get
            Return _ServerList
        End Get
    End Property
    Private _ServerList As New BindingList(Of String)

    ''' <summary>
    ''' Rebuilds the server list from the helper without duplicates and puts the current server's
    ''' display name first if it is missing; when no server is set, the first listed server becomes
    ''' the connection's Server. The database list is then filled fully only for non-discoverable
    ''' servers with sufficient credentials, and otherwise only reset.
    ''' </summary>
    Friend Sub FillServerList()
        Me.ServerList.Clear()

        For Each serverName As String _
            In ConnectionData.Helper.GetServerList( _
            ConnectionData.Connection.Provider.Server)

            If Me.ServerList.IndexOf(serverName) < 0 Then
                Me.ServerList.Add(serverName)
            End If
        Next

        If Not String.IsNullOrEmpty(ConnectionData.Connection.Server) Then
            If Me.ServerList.Count = 0 Then
                Me.ServerList.Add(ConnectionData.Connection.ServerDisplayName)
            ElseIf Me.ServerList.IndexOf(ConnectionData.Connection.ServerDisplayName) < 0 Then
                Me.ServerList.Insert(0, ConnectionData.Connection.ServerDisplayName)
            End If
        ElseIf Me.ServerList.Count > 0 Then
            ConnectionData.Connection.Server = Me.ServerList(0)
        End If

        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable AndAlso _
            ConnectionData.Connection.IsServerCredentialsOk Then

            Me.FillDatabaseList()
        Else
            Me.FillInitialDatabaseList()
        End If
    End Sub

#End Region

#Region " Refresh Database List "

    Friend ReadOnly Property DatabaseList() As BindingList(Of String)
        Get
            Return _DatabaseList
        End Get
    End Property
    Private _DatabaseList As New BindingList(Of String)

    ''' <summary>
    ''' Copying the current Database into the snapshot makes the comparison ignore database changes,
    ''' so nothing is done if the rest of the connection is unchanged since the last fill.
    ''' </summary>
    Private Sub FillInitialDatabaseList()
        Me.LastFillDatabaseConnection.Database = ConnectionData.Connection.Database
        If DbObjectConnection.ConnectionEquals( _
    LastFillDatabaseConnection, ConnectionData.Connection) Then
            Exit Sub
        End If

        ' The Database is saved before Clear and written back afterwards, so clearing the bound
        ' list cannot leave the connection with a changed Database.
        Dim db As String = ConnectionData.Connection.Database
        Me.DatabaseList.Clear()
        ConnectionData.Connection.Database = db

        If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
            Me.DatabaseList.Add(ConnectionData.Connection.Database)
        End If

        ' Clearing the remembered string makes the next comparison see a different connection, so
        ' a later FillDatabaseList performs a real fill.
        Me.LastFillDatabaseConnection.ExcelConnectionString = Nothing
    End Sub

    ''' <summary>
    ''' Returns False when skipped because the connection is unchanged, and True after a refill.
    ''' Sources are the DSN's database, workbook names plus the current database for
    ''' non-discoverable servers, or a server query under a wait cursor for discoverable ones.
    ''' </summary>
    Friend Function FillDatabaseList() As Boolean
        Me.LastFillDatabaseConnection.Database = ConnectionData.Connection.Database
        If DbObjectConnection.ConnectionEquals( _
            LastFillDatabaseConnection, ConnectionData.Connection) Then
            Return False
        End If

        Dim db As String = ConnectionData.Connection.Database
        Me.DatabaseList.Clear()
        ConnectionData.Connection.Database = db

        With ConnectionData.Connection.Provider
            If .IsDsn AndAlso Not String.IsNullOrEmpty(.DsnDatabase) Then
                Me.DatabaseList.Add(.DsnDatabase)

            ElseIf .Server.IsDatabaseSupported Then
                If Not .Server.IsDatabaseDiscoverable Then
                    Me.FillDatabaseListFromWorkbook()
                    If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                        Me.DatabaseList.Add(ConnectionData.Connection.Database)
                    End If
                Else
                    Me.Cursor = Cursors.WaitCursor
                    Try
                        Me.FillDatabaseListFromQuery()
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try
                End If
            End If

        End With

        ' The snapshot records the directory and string that this fill used, for the
        ' unchanged-connection check.
        Me.LastFillDatabaseConnection.CurrentDirectory = ConnectionData.Connection.CurrentDirectory
        Me.LastFillDatabaseConnection.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString

        Return True
    End Function
    ''' <summary>
    ''' Snapshot of the connection as it was at the last database list fill.
    ''' </summary>
    Private LastFillDatabaseConnection As New DbObjectConnection

    Private Sub FillDatabaseListFromWorkbook()
        ' Adds the helper's names for this connection, skipping any already listed.
        For Each databaseName As String In ConnectionData.Helper.GetDatabaseList(ConnectionData.Connection)
            If Me.DatabaseList.IndexOf(databaseName) < 0 Then
                Me.DatabaseList.Add(databaseName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' First tries the selected database; if that fails, it tries the default database, unless no
    ''' database was selected. Azure connections continue even when these tests fail. Every
    ''' TestConnection call here also updates the status cache.
    ''' </summary>
    Private Sub FillDatabaseListFromQuery()
        ' avoid unnecessary connecting to ODBC.
        ' Connection may contain dsn as ODBC;DSN=MasterDB, where DSN MasterDB stands for _
        ' 'server=...;database=...', then normal connecton should not contain the DSN.
        ' it is expected that normal connection fails and connetion to the default database succeeds

        Dim db As String = ConnectionData.Connection.Database

        ' connection to database - it is better to use specified database
        If Me.TestConnection(False, -1) <> DbExecuteStatus.Ok Then
            If String.IsNullOrEmpty(ConnectionData.Connection.Database) _
            AndAlso Not ConnectionData.Connection.IsSqlAzure Then
                Exit Sub
            End If

            ' connection to default database is the last ressort
            ConnectionData.Connection.Database = ""

            If Me.TestConnection(False, -1) <> DbExecuteStatus.Ok _
                AndAlso Not ConnectionData.Connection.IsSqlAzure Then
                ' This early exit is outside the Try, so the Database has to be restored here by
                ' hand.
                ConnectionData.Connection.Database = db
                Exit Sub
            End If
        End If

        Try
            ' Databases are listed from the default database; the Finally block restores the
            ' user's choice in every case.
            ConnectionData.Connection.Database = ""

            DbLoader.LoadDatabases(ConnectionData.Connection, Me.DatabaseList)

            If Not ConnectionData.Connection.IsSqlAzure Then
                Exit Sub
            End If

            ' check every database for Azure
            Me.FillDatabaseListFromWorkbook()
            If Not String.IsNullOrEmpty(db) AndAlso _
                Me.DatabaseList.IndexOf(db) < 0 Then

                Me.DatabaseList.Add(db)
            End If

            ' Walking backwards lets removals keep unvisited indexes valid: with [a, b, c],
            ' removing c at index 2 leaves a and b at 0 and 1.
            For idx As Integer = Me.DatabaseList.Count - 1 To 0 Step -1

                ConnectionData.Connection.Database = Me.DatabaseList(idx)

                ' Only DatabaseNotFound removes an entry; names that fail in other ways stay in
                ' the list.
                If Me.TestConnection(False, -1) = DbExecuteStatus.DatabaseNotFound Then
                    Me.DatabaseList.Remove(Me.DatabaseList(idx))
                End If

            Next
        Finally
            ConnectionData.Connection.Database = db
        End Try

    End Sub

#End Region

#Region " Change Server "

    Private Sub ComboBoxServer_SelectionChangeCommitted( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ComboBoxServer.SelectionChangeCommitted

        ' Written directly because the Text binding would update the connection only on
        ' validation.
        ConnectionData.Connection.Server = ComboBoxServer.SelectedItem.ToString

        Me.ServerChanged()

    End Sub

    Private Sub ComboBoxServer_Leave( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ComboBoxServer.Leave

        ' An ordinal match means the user left without changing the server, so no helper lookup or
        ' retest is run.
        If String.Equals( _
            ConnectionData.Connection.Server, ComboBoxServer.Text, StringComparison.Ordinal) Then
            Exit Sub
        End If

        ConnectionData.Connection.Server = ComboBoxServer.Text

        Me.ServerChanged()

    End Sub

    ''' <summary>
    ''' Lets the helper adjust the connection for the new server, then picks authentication: Azure
    ''' always uses a user name and password, and servers that default to integrated security switch
    ''' to it when no user name is set. Non-discoverable lists are filled now, while discoverable
    ''' ones are filled when the box drops down.
    ''' </summary>
    Friend Sub ServerChanged()
        ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)
        If ConnectionData.Connection.IsSqlAzure Then
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported AndAlso _
            ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault AndAlso _
            String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then

            ConnectionData.Connection.IntegratedSecurity = True
        End If

        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            Me.FillDatabaseList()
        End If

        ' For Azure the database box stays editable; other discoverable servers use a fixed list.
        If ConnectionData.Connection.IsSqlAzure Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        ElseIf ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        End If

        Me.UpdateConnectionStatus()

        ' After a failed connection, a database still selected in a fixed list is cleared, because
        ' it belonged to the earlier server.
        If Not Me.StepComplete AndAlso _
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList AndAlso _
            ComboBoxDatabase.SelectedIndex >= 0 Then

            ComboBoxDatabase.SelectedIndex = -1

        End If

    End Sub

#End Region

#Region " Change Database "

    Private Sub ComboBoxDatabase_SelectionChangeCommitted( _
        ByVal sender As Object, ByVal e As EventArgs) _
        Handles ComboBoxDatabase.SelectionChangeCommitted

        ' An empty selection sets Database to Nothing instead of calling ToString on Nothing.
        ConnectionData.Connection.Database = If( _
            ComboBoxDatabase.SelectedItem Is Nothing, _
            Nothing, _
            ComboBoxDatabase.SelectedItem.ToString)

        Me.UpdateConnectionStatus()

    End Sub

    Private Sub ComboBoxDatabase_DropDown( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ComboBoxDatabase.DropDown

        ' Only discoverable servers load their list on drop-down; others already filled it in
        ' ServerChanged.
        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            Exit Sub
        End If

        Me.FillDatabaseList()

        ' The error is posted with BeginInvoke so the message box appears after the drop-down
        ' event has finished instead of inside it.
        If ComboBoxDatabase.Items.Count = 0 AndAlso DbLoader.LastStatus <> DbExecuteStatus.Ok Then
            ComboBoxDatabase.BeginInvoke(New InvokeDelegate(AddressOf Me.DatabaseError))

        End If

    End Sub

    Private Delegate Sub InvokeDelegate()
    ''' <summary>
    ''' Shows the loader's last error; for a fixed list it moves focus to the password under native
    ''' authentication, otherwise to the server box if it is enabled.
    ''' </summary>
    Private Sub DatabaseError()
        MsgBox(PageConnectDB.ConnectionStatusMessage, _
            MsgBoxStyle.Exclamation, Me.ParentForm.Text)
        ' If ComboBoxDatabase is a drop-down list then set cursor focus on server or user password
        If ComboBoxDatabase.DropDownStyle <> ComboBoxStyle.DropDown Then
            If RadioButtonNativeAuth.Checked Then
                Me.TextBoxPassword.Select()
            ElseIf ComboBoxServer.Enabled Then
                ComboBoxServer.Select()
            End If
        End If
    End Sub

#End Region

#Region " Bind properties to Text and validate "

    ''' <summary>
    ''' Builds a separate connection with the same directory and string, so handlers can apply typed
    ''' text and check the cache without changing the shared connection.
    ''' </summary>
    Private Function GetTestConnection() As DbObjectConnection
        Dim connection As New DbObjectConnection(ConnectionData.Connection.CurrentDirectory)
        connection.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString
        Return connection
    End Function

    Private Sub ComboBoxServer_KeyPress( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
            Handles ComboBoxServer.KeyPress
        ' For the DbServerType.Oracle server type a typed backslash is replaced with a forward
        ' slash.
        If e.KeyChar = "\"c AndAlso _
            ConnectionData.Connection.Provider.Server.ServerType = DbServerType.Oracle Then

            e.KeyChar = "/"c
        End If
    End Sub

    Private Sub ComboBoxServer_TextChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles ComboBoxServer.TextChanged

        If Not Me.Visible Then
            ' Do not react on reset Text events on loading an application
            Exit Sub
        End If

        ' The typed server text is applied only to the copy; the shared connection changes only on
        ' selection or when the box loses focus.
        Dim connection As DbObjectConnection = Me.GetTestConnection()
        connection.Server = ComboBoxServer.Text

        Me.UpdateTestedConnectionStatus(connection)

    End Sub

    Private Sub TextBoxUserName_TextChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles TextBoxUserName.TextChanged

        If Not Me.Visible Then
            Exit Sub
        End If

        Dim connection As DbObjectConnection = Me.GetTestConnection()
        connection.UserName = TextBoxUserName.Text

        Me.UpdateTestedConnectionStatus(connection)
    End Sub

    Private Sub TextBoxPassword_TextChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TextBoxPassword.TextChanged

        If Not Me.Visible Then
            Exit Sub
        End If

        Dim connection As DbObjectConnection = Me.GetTestConnection()
        connection.Password = TextBoxPassword.Text

        Me.UpdateTestedConnectionStatus(connection)

        With connection
            ' Uses the copy holding the typed password, so the database box can be enabled while
            ' typing, before the password binding has written to the connection.
            Me.ComboBoxDatabase.Enabled = _
                .Provider.Server.IsDatabaseSupported AndAlso _
                String.IsNullOrEmpty(.Provider.DsnDatabase) AndAlso _
                .IsServerCredentialsOk AndAlso _
                Me.IsDatabaseSelected
        End With

    End Sub

    Private Sub ComboBoxDatabase_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles ComboBoxDatabase.TextChanged

        If Not Me.Visible Then
            Exit Sub
        End If

        Dim connection As DbObjectConnection = Me.GetTestConnection()
        ' Only the cache is consulted for the typed name; a real test runs through the
        ' connection's Database change or the selection handler.
        connection.Database = ComboBoxDatabase.Text

        Me.UpdateTestedConnectionStatus(connection)

    End Sub

    Private Sub TextBoxFileName_TextChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TextBoxFileName.TextChanged

        If Not Me.Visible Then
            Exit Sub
        End If

        Dim connection As DbObjectConnection = Me.GetTestConnection()
        ' The typed file name is checked against the cache on the copy; the shared FileName
        ' changes through its binding on validation.
        connection.FileName = TextBoxFileName.Text

        Me.UpdateTestedConnectionStatus(connection)
    End Sub

#End Region

End Class
