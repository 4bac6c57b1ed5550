Imports System.ComponentModel
Imports System.Globalization
Imports System.IO

''' <summary>
''' Represents a database connection.
''' </summary>
''' <remarks>
''' It holds the full ADO.NET connection string, as well as the
''' individual fields making up the full connection string.
''' </remarks>
Public Class DbObjectConnection
    Implements INotifyPropertyChanged

    ' ==================================================================================
    '   Interface INotifyPropertyChanged
    ' ==================================================================================

    Public Event PropertyChanged As PropertyChangedEventHandler _
            Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Used when changing a connection string.
    ''' When changing the connection string, property events
    ''' are deferred until all properties have confirmed the
    ''' new values.
    ''' </summary>
    Private delayedEvents As New List(Of String)

    ''' <summary>
    ''' Without listeners, the cached strings are cleared at once, except while SetConnectionString
    ''' runs or for the two connection string names, and nothing is queued. With listeners, names are
    ''' queued while a connection string is being applied. Any other change clears the cache and
    ''' raises the property, then both connection string names.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' PropertyChangedEvent is the backing field Visual Basic generates for the PropertyChanged
        ' event. It is Nothing while no handler is attached.
        If PropertyChangedEvent Is Nothing Then
            ' Nothing to raise; no listeners.
            If (Not Me.ConnectionStringChanging AndAlso _
                    Not propertyName.EndsWith("ConnectionString", _
                    StringComparison.Ordinal)) Then
                ' No one is going to update the connection string,
                ' so we need to do it here...
                ResetConnectionString()
            End If
            Return
        End If
        ' The cache is not cleared on this path, so strings stored by SetConnectionString for
        ' OData survive the property setters it calls.
        If Me.ConnectionStringChanging Then
            Me.delayedEvents.Add(propertyName)
            Return
        End If

        ' Either connection string name acts as the flush signal. Queued names are raised first, in
        ' the order they were set, then both string names. The cache is left untouched here.
        If (propertyName.EndsWith("ConnectionString", _
                StringComparison.Ordinal)) Then
            ' The queue can hold a name more than once, for example when the UserName and Password
            ' setters each change IntegratedSecurity. Every entry is raised.
            For Each propertyChangedName In Me.delayedEvents
                RaiseEvent PropertyChanged(Me, _
                    New PropertyChangedEventArgs(propertyChangedName))
            Next
            Me.delayedEvents.Clear()
            RaiseEvent PropertyChanged(Me, _
                New PropertyChangedEventArgs("ExcelConnectionString"))
            RaiseEvent PropertyChanged(Me, _
                New PropertyChangedEventArgs("DatabaseConnectionString"))
        Else
            ' Any other property name!
            ResetConnectionString()
            RaiseEvent PropertyChanged(Me, _
                New PropertyChangedEventArgs(propertyName))
            RaiseEvent PropertyChanged(Me, _
                New PropertyChangedEventArgs("ExcelConnectionString"))
            RaiseEvent PropertyChanged(Me, _
                New PropertyChangedEventArgs("DatabaseConnectionString"))
        End If
    End Sub

    ''' <summary>
    ''' Gets a name suitable for Debug.Print() and similar.
    ''' </summary>
    ''' <returns>A string representing the connection.</returns>
    Public Function DebugName() As String
        Return String.Format(CultureInfo.InvariantCulture,
            "DbObjectConnection({0}, {1})",
            Me.ServerKey, Me.DatabaseKey)
    End Function

    ''' <summary>
    ''' Read only by FullFileName, to resolve a relative FileName.
    ''' </summary>
    Public Property CurrentDirectory As String
    ' ==================================================================================
    '   New() & overloads
    ' ==================================================================================

    Public Sub New()
    End Sub

    Public Sub New(ByVal currentDirectory As String)
        Me.CurrentDirectory = currentDirectory
    End Sub

    ' ==================================================================================
    '   ConnectionString
    ' ==================================================================================

    ' CC NOTE: When you provide a connection string through SetConnectionString(), the
    ' decomposed strings are changed to accurately reflect your input.

    Private _ExcelConnectionString As String
    Private _DatabaseConnectionString As String

    Private Sub ResetConnectionString()
        Me._ExcelConnectionString = Nothing
        Me._DatabaseConnectionString = Nothing
    End Sub

    Public Property ExcelConnectionString() As String
        Get
            ' Composed lazily and cached. An empty result counts as not composed, so it is rebuilt
            ' on every read. OData providers use the service fields; all others use the server,
            ' database and file fields.
            If (Not String.IsNullOrEmpty(Me._ExcelConnectionString)) Then
                ' Already composed...
            ElseIf (Me._Provider.Server.IsOData) Then
                Me._ExcelConnectionString = ODataConnectionStrings.ConnectionString(
                                            Me._Provider, Me.ServiceUrl, Me.HasMetadata,
                                            Me.AuthProvider, Me.Scope, Me.Accept)
            Else
                ' Compose the connection string from the decomposed properties...
                Me._ExcelConnectionString = DbConnectionStrings.ExcelConnectionString(
                    Me._Provider, _
                    Me.Server, Me.Database, Me.FileName, _
                    Me.UserName, Me.Password, Me.Extended, Me.Encrypt, Me.Trust)
            End If
            Return Me._ExcelConnectionString
        End Get
        Set(ByVal value As String)
            ' No provider name is passed, so GetProvider picks the provider from the string alone.
            SetConnectionString(Nothing, value)
        End Set
    End Property
    ''' <summary>
    ''' Differs from ExcelConnectionString in two ways. It uses DatabaseProvider, which may swap in
    ''' the .NET SQL Server provider, and FullFileName, which resolves a relative file against
    ''' CurrentDirectory. For OData both strings are the same.
    ''' </summary>
    Public ReadOnly Property DatabaseConnectionString() As String
        Get
            If (Not String.IsNullOrEmpty(Me._DatabaseConnectionString)) Then
                ' Already composed...
            ElseIf (Me._Provider.Server.IsOData) Then
                Me._DatabaseConnectionString = Me.ExcelConnectionString
            Else
                ' Compose the connection string from the decomposed properties...
                Me._DatabaseConnectionString = DbConnectionStrings.DatabaseConnectionString(
                    Me.DatabaseProvider, _
                    Me.Server, Me.Database, Me.FullFileName, _
                    Me.UserName, Me.Password, Me.Extended, Me.Encrypt, Me.Trust)
            End If
            Return Me._DatabaseConnectionString
        End Get
        ' There is no setter, as this should only be composed
        ' from the decomposed properties...
    End Property


    Private ConnectionStringChanging As Boolean = False

    ''' <summary>
    ''' Replaces every decomposed field from one connection string. Setters run with
    ''' ConnectionStringChanging set, so their events are queued and raised together at the end. If
    ''' a step throws, the flag is still cleared, but the closing notifications are skipped and
    ''' queued names stay in the queue.
    ''' </summary>
    Public Sub SetConnectionString(ByVal providerName As String, ByVal connectionString As String)
        ' Must run before the flag is set, because while it is set the setters no longer clear the
        ' cached strings.
        Me.ResetConnectionString()
        Me.ConnectionStringChanging = True
        Try
            ' Set first, because later setters and getters read the new provider's capabilities,
            ' such as integrated security and database support.
            Me.Provider = DbProviders.GetProvider(providerName, connectionString)
            ' An empty or Nothing string resets every field to its default. IntegratedSecurity
            ' ends up True only if the provider supports it.
            If (String.IsNullOrEmpty(connectionString)) Then
                Me.Server = Nothing
                Me.Database = Nothing
                Me.FileName = Nothing
                Me.UserName = Nothing
                Me.IntegratedSecurity = True
                Me.Password = Nothing
                Me.Encrypt = False
                Me.Trust = False
                Me.CodePage = Nothing
                Me.ServiceUrl = Nothing
                Me.HasMetadata = False
                Me.AuthProvider = Nothing
                Me.Scope = Nothing
                Me.Accept = Nothing
            ElseIf (Me._Provider.Server.IsOData) Then
                Me.Server = Nothing
                Me.Database = Nothing
                Me.FileName = Nothing
                Me.UserName = Nothing
                Me.IntegratedSecurity = Me._Provider.Server.IsIntegratedSecurityByDefault
                Me.Encrypt = False
                Me.Trust = False
                Me.CodePage = Nothing
                Me.ServiceUrl = ODataConnectionStrings.ServiceUrl(connectionString)
                Me.HasMetadata = ODataConnectionStrings.HasMetadata(connectionString)
                Me.AuthProvider = ODataConnectionStrings.AuthProvider(connectionString)
                Me.Scope = ODataConnectionStrings.Scope(connectionString)
                Me.Accept = ODataConnectionStrings.Accept(connectionString)
                ' Also set connection string, to preserve all the properties
                ' we are not yet parsing (TargetVersion in SharePoint for
                ' example)...
                Me._ExcelConnectionString = connectionString
                ' Both caches hold the given string, so the getters return it verbatim instead of
                ' composing one from the parsed fields.
                Me._DatabaseConnectionString = connectionString
            Else
                Me.Server = DbConnectionStrings.Server(connectionString)
                Me.Database = DbConnectionStrings.Database(connectionString)
                Me.FileName = DbConnectionStrings.FileName(connectionString)
                Me.UserName = DbConnectionStrings.UserName(connectionString)
                Me.Password = DbConnectionStrings.Password(connectionString)
                Me.CodePage = DbConnectionStrings.CodePage(connectionString)
                ' Overrides whatever the UserName and Password setters chose above. Reads the raw
                ' fields because the getters return Nothing while integrated security is on.
                ' Example: a provider that defaults to integrated security and a string with no
                ' user and no password gives True. A string with a user gives False unless it asks
                ' for integrated security itself.
                Me.IntegratedSecurity = (
                    Me._Provider.Server.IsIntegratedSecuritySupported AndAlso _
                    (DbConnectionStrings.IntergatedSecurity(connectionString) OrElse _
                    (Me._Provider.Server.IsIntegratedSecurityByDefault _
                    AndAlso String.IsNullOrEmpty(Me._UserName) _
                    AndAlso String.IsNullOrEmpty(Me._Password))) _
                    )
                Me.Encrypt = DbConnectionStrings.Encrypt(connectionString)
                Me.Trust = DbConnectionStrings.Trust(connectionString)
                ' Append an explicit port to the server name...
                Dim portString As String = DbConnectionStrings.Port(connectionString)
                ' Written to _Server directly, so no extra event is queued; the cache was already
                ' cleared at the start.
                If (Not String.IsNullOrEmpty(portString)) Then
                    ' Only if explicitly set: Default ports are rarely explicit.
                    Me._Server = DbConnectionStrings.AddPort(
                        Me._Server,
                        portString,
                        Me._Provider.Server.PortDelimiter)
                End If
                Me.ServiceUrl = Nothing
                Me.HasMetadata = False
                Me.AuthProvider = Nothing
                Me.Scope = Nothing
                Me.Accept = Nothing
                ' Reads the raw fields because the getters hide values for unsupported features. A
                ' provider that takes a file but no server gets the parsed server value as its
                ' file name.
                If (Me._Provider.Server.IsFileNameSupported AndAlso
                        Not Me._Provider.Server.IsServerSupported _
                        AndAlso String.IsNullOrEmpty(Me._FileName) _
                        AndAlso Not String.IsNullOrEmpty(Me._Server)) Then
                    ' File provider probably...
                    Me.FileName = Me._Server
                    Me._Server = Nothing
                End If
                ' Runs after the server move, so a database value moves into FileName only when
                ' FileName is still empty.
                If (Me._Provider.Server.IsFileNameSupported AndAlso
                        Not Me._Provider.Server.IsDatabaseSupported _
                        AndAlso String.IsNullOrEmpty(Me._FileName) _
                        AndAlso Not String.IsNullOrEmpty(Me._Database)) Then
                    Me.FileName = Me._Database
                    Me._Database = Nothing
                End If
            End If

        Finally
            Me.ConnectionStringChanging = False
        End Try

        ' Raised after the flag is cleared so the queued names are flushed. With no listeners
        ' nothing was queued, and this call changes nothing.
        Me.NotifyPropertyChanged("ExcelConnectionString")
        Me.NotifyPropertyChanged("DatabaseConnectionString")
    End Sub


    ' ==================================================================================
    '   ChangeSqlOleDbToNet
    '
    '   Change the connection string to the faster .NET implementation
    ' ==================================================================================
    Private Shared _ChangeSqlOleDbToNet As Boolean = False
    ''' <summary>
    ''' Shared, so it affects every connection. Changing it does not clear strings already cached.
    ''' </summary>
    Public Shared Property ChangeSqlOleDbToNet As Boolean
        Get
            Return _ChangeSqlOleDbToNet
        End Get
        Set(ByVal value As Boolean)
            _ChangeSqlOleDbToNet = value
        End Set
    End Property
    Public ReadOnly Property DatabaseProvider As DbProvider
        Get
            ' Only providers whose ID contains Provider=SQLOLEDB, ignoring case, are swapped.
            ' ExcelConnectionString keeps the original provider.
            If (ChangeSqlOleDbToNet AndAlso
                    Me.Provider.ProviderID.IndexOf(
                    "Provider=SQLOLEDB",
                    StringComparison.OrdinalIgnoreCase) >= 0) Then
                Return DbProviders.SqlServerNetProvider
            Else
                Return Me._Provider
            End If
        End Get
    End Property

    ' ==================================================================================
    '   Provider
    ' ==================================================================================

    Private _Provider As DbProvider = DbProviders.NotInitializedProvider
    Public Property Provider As DbProvider
        Get
            Return Me._Provider
        End Get
        Set(ByVal value As DbProvider)
            ' Providers count as equal when name and ID match ignoring case. Assigning another
            ' instance with the same name and ID therefore changes nothing.
            If (Not DbProvider.Equals(Me._Provider, value)) Then
                ' Nothing is replaced by the provider GetProvider returns for no name, so the
                ' getters that read _Provider.Server are not handed Nothing from here.
                Me._Provider = If(value IsNot Nothing, value, DbProviders.GetProvider(Nothing))
                ' Set the connection string according to the new provider...
                Me.NotifyPropertyChanged("Provider")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   Server
    ' ==================================================================================

    Private _Server As String
    Public Property Server() As String
        Get
            Return Me._Server
        End Get
        Set(ByVal value As String)
            ' The Visual Basic <> operator treats Nothing and an empty string as equal, so
            ' switching between them raises no change.
            If (Me._Server <> value) Then
                Me._Server = value
                ' Set the connection string to reflect the new Server...
                Me.NotifyPropertyChanged("Server")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   Database
    ' ==================================================================================

    Private _Database As String
    Public Property Database As String
        Get
            ' The stored value is kept when the provider lacks databases, so it reappears if a
            ' provider that supports them is set again.
            If (Not Me._Provider.Server.IsDatabaseSupported) Then
                Return Nothing
            Else
                Return Me._Database
            End If
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._Database, value, StringComparison.Ordinal)) Then
                Me._Database = value
                ' Set the connection string according to the new database...
                Me.NotifyPropertyChanged("Database")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   FileName
    ' ==================================================================================

    Private _FileName As String
    Public Property FileName As String
        Get
            ' Same rule as Database: hidden but not cleared for providers without file names.
            If (Not Me._Provider.Server.IsFileNameSupported) Then
                Return Nothing
            Else
                Return Me._FileName
            End If
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._FileName, value, StringComparison.Ordinal)) Then
                Me._FileName = value
                ' Set the connection string according to the new file name...
                Me.NotifyPropertyChanged("FileName")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   IntegratedSecurity
    ' ==================================================================================

    Private _IntegratedSecurity As Boolean = True
    Public Property IntegratedSecurity As Boolean
        Get
            Return Me._IntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            ' The comparison uses the requested value, but the stored value is masked by provider
            ' support. Setting True on a provider without integrated security stores False yet
            ' still raises the change.
            If (Me._IntegratedSecurity <> value) Then
                Me._IntegratedSecurity = value AndAlso Me._Provider.Server.IsIntegratedSecuritySupported
                ' Set the connection string, depending on whether
                ' we now use integrated security...
                Me.NotifyPropertyChanged("IntegratedSecurity")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   UserName & Password
    ' ==================================================================================

    Private _UserName As String
    Public Property UserName As String
        Get
            ' Hidden but not cleared while integrated security is on, so the value returns when it
            ' is turned off.
            If (Me._IntegratedSecurity) Then
                Return Nothing
            Else
                Return Me._UserName
            End If
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._UserName, value, StringComparison.Ordinal)) Then
                Me._UserName = value
                ' Set the connection string to include UserName...
                Me.NotifyPropertyChanged("UserName")
                ' Raised after UserName's own event. Integrated security is switched on only when
                ' both user name and password are empty, so setting a user name with no password
                ' turns it off.
                Me.IntegratedSecurity = (String.IsNullOrEmpty(Me._UserName) AndAlso String.IsNullOrEmpty(Me._Password))
            End If
        End Set
    End Property

    Private _Password As String
    Public Property Password As String
        Get
            If (Me._IntegratedSecurity) Then
                Return Nothing
            Else
                Return Me._Password
            End If
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._Password, value, StringComparison.Ordinal)) Then
                Me._Password = value
                ' Set the connection string to include Password...
                Me.NotifyPropertyChanged("Password")
                ' Same rule as in UserName: both empty means integrated security.
                Me.IntegratedSecurity = (String.IsNullOrEmpty(Me._UserName) AndAlso String.IsNullOrEmpty(Me._Password))
            End If
        End Set
    End Property

    ' ==================================================================================
    '   Encrypt
    ' ==================================================================================

    Private _Encrypt As Boolean
    Public Property Encrypt As Boolean
        Get
            Return Me._Encrypt
        End Get
        Set(ByVal value As Boolean)
            If (Me._Encrypt <> value) Then
                Me._Encrypt = value
                ' Set the connection string according to the new encryption...
                Me.NotifyPropertyChanged("Encrypt")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   Trust
    ' ==================================================================================

    Private _Trust As Boolean
    Public Property Trust() As Boolean
        Get
            Return Me._Trust
        End Get
        Set(ByVal value As Boolean)
            If (Me._Trust <> value) Then
                Me._Trust = value
                ' Set the connection string according to the new trust setting...
                Me.NotifyPropertyChanged("Trust")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   CodePage
    ' ==================================================================================

    Private _CodePage As String
    Public Property CodePage As String
        Get
            Return Me._CodePage
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._CodePage, value, StringComparison.Ordinal)) Then
                Me._CodePage = value
                Me.NotifyPropertyChanged("CodePage")
            End If
        End Set
    End Property

    ' ==================================================================================
    '   OData Parameters
    ' ==================================================================================

    Private _ServiceUrl As String
    Public Property ServiceUrl() As String
        Get
            Return Me._ServiceUrl
        End Get
        Set(ByVal value As String)
            ' Same Nothing-versus-empty rule as Server.
            If (Me._ServiceUrl <> value) Then
                Me._ServiceUrl = value
                ' Set the connection string to reflect the new ServiceUrl...
                Me.NotifyPropertyChanged("ServiceUrl")
            End If
        End Set
    End Property
    ' hasMetadata Boolean optional true Loads the service document for the data service and uses the metadata to populate the list.
    Private _HasMetadata As Boolean
    Public Property HasMetadata As Boolean
        Get
            Return Me._HasMetadata
        End Get
        Set(ByVal value As Boolean)
            If (Me._HasMetadata <> value) Then
                Me._HasMetadata = value
                ' Set the connection string to reflect the new HasMetadata...
                Me.NotifyPropertyChanged("HasMetadata")
            End If
        End Set
    End Property
    ' The authProvider property specifies the type of authentication to use
    ' when the data service is accessed. When omitted, the data service uses
    ' Windows authentication. Currently, CentralAdminAuth is the only supported alternate provider.
    Private _AuthProvider As String
    Public Property AuthProvider As String
        Get
            Return Me._AuthProvider
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._AuthProvider, value, StringComparison.Ordinal)) Then
                Me._AuthProvider = value
                Me.NotifyPropertyChanged("AuthProvider")
            End If
        End Set
    End Property
    ' scope Uri optional Scope or path to a specified sub-folder of the Web. 
    ' Within a Web, lists that are nested in sub-folders are refered to explicitly, 
    ' using a sub-folder path. Sub-folders that support Web page functionality are 
    ' recognized as sub-Webs, and not lists.
    Private _Scope As String
    Public Property Scope As String
        Get
            Return Me._Scope
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._Scope, value, StringComparison.Ordinal)) Then
                Me._Scope = value
                Me.NotifyPropertyChanged("Scope")
            End If
        End Set
    End Property

    Private _AuthData As String
    Public Property AuthData As String
        Get
            Return Me._AuthData
        End Get
        Set(ByVal value As String)
            ' Unlike most fields, this raises no change and leaves the cached connection strings
            ' in place.
            Me._AuthData = value
        End Set
    End Property

    Private _Accept As String
    Public Property Accept As String
        Get
            Return Me._Accept
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._Accept, value, StringComparison.Ordinal)) Then
                Me._Accept = value
                Me.NotifyPropertyChanged("Accept")
            End If
        End Set
    End Property

    Private _UserAgent As String
    Public Property UserAgent As String
        Get
            Return Me._UserAgent
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._UserAgent, value, StringComparison.Ordinal)) Then
                ' Clears the cached strings and raises both string names, though the value is not
                ' passed to either composer here.
                Me._UserAgent = value
                ' Set the updated connection string to reflect the new UserAgent...
                Me.NotifyPropertyChanged("UserAgent")
            End If
        End Set
    End Property

    Private _Timeout As Integer
    Public Property Timeout() As Integer
        Get
            Return Me._Timeout
        End Get
        Set(ByVal value As Integer)
            If (Me._Timeout <> value) Then
                ' Same as UserAgent: the cache is cleared, though the composers here do not read
                ' it.
                Me._Timeout = value
                ' Set the updated connection string to reflect the new Timeout...
                Me.NotifyPropertyChanged("Timeout")
            End If
        End Set
    End Property
    Private _Pages As Integer
    Public Property Pages() As Integer
        Get
            Return Me._Pages
        End Get
        Set(ByVal value As Integer)
            If (Me._Pages <> value) Then
                Me._Pages = value
                ' Set the updated connection string to reflect the new Pages...
                Me.NotifyPropertyChanged("Pages")
            End If
        End Set
    End Property

    Private _RootPath As String
    Public Property RootPath As String
        Get
            Return Me._RootPath
        End Get
        Set(ByVal value As String)
            If (Not String.Equals(Me._RootPath, value, StringComparison.Ordinal)) Then
                Me._RootPath = value
                ' Set the updated connection string to reflect the new RootPath...
                Me.NotifyPropertyChanged("RootPath")
            End If
        End Set
    End Property

    Private _DbFormatLoadQuery As String
    Public Property DbFormatLoadQuery As String
        Get
            Return Me._DbFormatLoadQuery
        End Get
        Set(ByVal value As String)
            ' No change event and no cache reset.
            Me._DbFormatLoadQuery = value
        End Set
    End Property

    Private _DbFormatSaveQuery As String
    Public Property DbFormatSaveQuery As String
        Get
            Return Me._DbFormatSaveQuery
        End Get
        Set(ByVal value As String)
            Me._DbFormatSaveQuery = value
        End Set
    End Property

    ' ==================================================================================
    '   IsServerCredentialsOk
    '   IsDatabaseCredentialsOk
    ' ==================================================================================

    Public ReadOnly Property IsServerCredentialsOk As Boolean
        Get
            ' A provider whose server lacks IsSaveToDB never passes, whatever the other fields
            ' hold.
            If (Not Me.Provider.Server.IsSaveToDB) Then
                Return False
            End If
            ' An empty server fails only where the provider uses a server and does not allow it
            ' empty.
            If (Me.Provider.Server.IsServerSupported AndAlso
                    String.IsNullOrEmpty(Me.Server) AndAlso
                    Not Me.Provider.Server.IsServerEmptySupported) Then
                Return False
            End If
            ' Integrated security is accepted before the user name and password are checked.
            If (Me.Provider.Server.IsIntegratedSecuritySupported AndAlso
                    Me.IntegratedSecurity) Then
                Return True
            End If

            ' A user name is required whenever the provider supports one; a password only when the
            ' provider supports passwords.
            If (Me.Provider.Server.IsUserNameSupported) Then
                If (String.IsNullOrEmpty(Me.UserName) OrElse
                        (Me.Provider.Server.IsPasswordSupported AndAlso
                        String.IsNullOrEmpty(Me.Password))) Then
                    Return False
                End If
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property IsDatabaseCredentialsOk As Boolean
        Get
            ' Database credentials can be OK only when the server credentials are.
            If (Not Me.IsServerCredentialsOk) Then
                Return False
            End If

            If (Not (
                    Me._Provider.Server.IsDatabaseSupported OrElse
                    Me._Provider.Server.IsFileNameSupported)) Then
                Return True
            ElseIf (Me._Provider.Server.IsDatabaseSupported AndAlso
                    Me._Provider.Server.IsFileNameSupported) Then
                ' When a provider supports both, either a database or a file name is enough.
                Return Not (
                    String.IsNullOrEmpty(Me.Database) AndAlso
                    String.IsNullOrEmpty(Me.FileName))
            ElseIf (Me._Provider.Server.IsDatabaseSupported) Then
                Return Not String.IsNullOrEmpty(Me.Database)
            ElseIf (Me._Provider.Server.IsFileNameSupported) Then
                Return Not String.IsNullOrEmpty(Me.FileName)
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsSqlAzure As Boolean
        Get
            If (String.IsNullOrEmpty(Me.Server)) Then
                Return False
            Else
                ' The test is greater than zero, not zero or more, so text must come before the
                ' suffix. "x.database.windows.net" matches, while ".database.windows.net" alone
                ' does not.
                Return Me.Server.IndexOf(".DATABASE.WINDOWS.NET", StringComparison.OrdinalIgnoreCase) > 0
            End If
        End Get
    End Property

    Public ReadOnly Property ServerDisplayName As String
        Get
            If (Me.IsSqlAzure) Then
                Return LCase(Me._Server)
            Else
                Return Me._Server
            End If
        End Get
    End Property

    ' ==================================================================================
    '   DatabaseOrFileName
    ' ==================================================================================
    Public ReadOnly Property DatabaseOrFileName As String
        Get
            If (Not String.IsNullOrEmpty(Me.Database)) Then
                Return Me.Database
            ElseIf (Not String.IsNullOrEmpty(Me.FileName)) Then
                Return Me.FileName
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' ==================================================================================
    '   FullFileName
    '
    '       Resolves file name to full name, when file name is relative...
    ' ==================================================================================
    Public ReadOnly Property FullFileName() As String
        Get
            ' Uses the raw _FileName because the getter hides it; the unsupported case returns
            ' Nothing first.
            If (Not Me._Provider.Server.IsFileNameSupported OrElse
                    String.IsNullOrEmpty(Me._FileName)) Then
                Return Nothing
            ElseIf (String.IsNullOrEmpty(Me.CurrentDirectory) OrElse
                    Me._FileName.IndexOf("|"c) >= 0 OrElse
                    Not String.IsNullOrEmpty(Path.GetDirectoryName(Me._FileName))) Then
                ' Returned unchanged when no directory is known, when it contains "|", or when it
                ' already has a directory part. The "|" test must stay ahead of
                ' Path.GetDirectoryName, which throws ArgumentException on that character in .NET
                ' Framework 4.0.
                Return Me._FileName
            ElseIf (Me.CurrentDirectory.EndsWith("\", StringComparison.Ordinal)) Then
                Return Path.Combine(Me.CurrentDirectory, Me._FileName)
            Else
                ' Example: CurrentDirectory "C:\Data" and FileName "a.mdb" give "C:\Data\a.mdb".
                Return Path.Combine(Me.CurrentDirectory & "\", Me._FileName)
            End If
        End Get
    End Property

    ' ==================================================================================
    '   Extended
    ' ==================================================================================
    Public ReadOnly Property Extended As String
        Get
            Dim extendedProperties As String = Nothing
            If (Not String.IsNullOrEmpty(Me.CodePage)) Then
                ' Example: CodePage "1252" gives "CodePage=1252". With no code page the result is
                ' Nothing.
                extendedProperties = "CodePage=" & Me.CodePage
            End If
            Return extendedProperties
        End Get
    End Property


    ' ==================================================================================
    '   ServerKey
    '   DatabaseKey
    ' ==================================================================================

    Public ReadOnly Property ServerKey() As String
        Get
            ' For SQL Server only the text before the first ";" is used, so a server value
            ' carrying extra options still yields the same key.
            If (Me._Provider.Server.ServerType = DbServerType.SqlServer AndAlso Not String.IsNullOrEmpty(Me._Server)) Then
                If (Me.Server.IndexOf(";"c) >= 0) Then
                    ' Legacy connection string! Should not occur with new code setting
                    ' Server as expected... Necessary for state consistency...
                    Return Me.Server.Substring(0, Me.Server.IndexOf(";"c))
                Else
                    Return Me.Server
                End If
            ElseIf (Me._Provider.IsDsn AndAlso String.IsNullOrEmpty(Me._Server)) Then
                ' A DSN provider with no server is keyed by its server type and its provider ID.
                Return String.Format(CultureInfo.InvariantCulture, "{0}.{1}", Me._Provider.Server.ServerType, Me._Provider.ProviderID)
            Else
                ' For other providers the key is the server type name, a dot, then the server cut
                ' at its first ";". An empty server leaves the key ending in the dot.
                Return String.Format(CultureInfo.InvariantCulture, "{0}.{1}", Me._Provider.Server.ServerType, If(String.IsNullOrEmpty(Me.Server) OrElse Me.Server.IndexOf(";"c) < 0, Me.Server, Me.Server.Substring(0, Me.Server.IndexOf(";"c))))
            End If
        End Get
    End Property

    Public ReadOnly Property ServerDatabaseKey() As String
        Get
            Return Me.ServerKey & "." & Me.DatabaseKey
        End Get
    End Property

    Public ReadOnly Property DatabaseKey() As String
        Get
            ' Names containing a dot are wrapped in double quotes so the dot is not read as the
            ' separator in ServerDatabaseKey. Example: sales.db is returned in quotes, while sales
            ' stays bare.
            If (Not String.IsNullOrEmpty(Me._Database) AndAlso Me._Provider.Server.IsDatabaseSupported) Then
                If (Me._Database.IndexOf("."c) < 0) Then
                    Return Me._Database
                Else
                    Return """" & Me._Database & """"
                End If
            ElseIf (Not String.IsNullOrEmpty(Me._FileName) AndAlso Me._Provider.Server.IsFileNameSupported) Then
                Dim shortName As String
                Try
                    ' Path.GetFileName throws ArgumentException for invalid path characters, and
                    ' the whole file name is used instead. Most file names have an extension, so
                    ' they end up quoted.
                    shortName = Path.GetFileName(Me._FileName)

                Catch ex As ArgumentException
                    shortName = Me._FileName
                End Try
                If (shortName.IndexOf("."c) < 0) Then
                    Return shortName
                Else
                    Return """" & shortName & """"
                End If
            Else
                ' When neither is set the key is empty, and ServerDatabaseKey then ends in a dot.
                Return String.Empty
            End If
        End Get
    End Property

    ' ==================================================================================
    '   Equality
    ' ==================================================================================

    ''' <summary>
    ''' Compares to determine if objA and objB use the same
    ''' server.
    ''' </summary>
    ''' <param name="objA">One connection.</param>
    ''' <param name="objB">Another connection.</param>
    ''' <returns>True if the same server.</returns>
    Public Shared Function ServerEquals(ByVal objA As DbObjectConnection,
            ByVal objB As DbObjectConnection) As Boolean
        If (objA Is Nothing AndAlso objB Is Nothing) Then
            Return True
        ElseIf (objA Is Nothing OrElse objB Is Nothing) Then
            Return False
        ElseIf (Not DbServer.Equals(objA.Provider.Server, objB.Provider.Server) OrElse
                Not String.Equals(objA.Server, objB.Server, StringComparison.OrdinalIgnoreCase)) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares to determine if objA and objB use the same
    ''' server and database.
    ''' </summary>
    ''' <param name="objA">One connection.</param>
    ''' <param name="objB">Another connection.</param>
    ''' <returns>True if the same database.</returns>
    Public Shared Function DatabaseEquals(ByVal objA As DbObjectConnection,
            ByVal objB As DbObjectConnection) As Boolean
        If (objA Is Nothing AndAlso objB Is Nothing) Then
            Return True
        ElseIf (objA Is Nothing OrElse objB Is Nothing) Then
            Return False
        ElseIf (Not DbServer.Equals(objA.Provider.Server, objB.Provider.Server) OrElse
                Not String.Equals(objA.Server, objB.Server, StringComparison.OrdinalIgnoreCase)) Then
            Return False
        ElseIf (objA.Provider.Server.IsDatabaseSupported AndAlso
                Not String.Equals(objA.Database, objB.Database, StringComparison.OrdinalIgnoreCase)) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares to determine if objA and objB represents
    ''' the same connection (server, database, options etc).
    ''' </summary>
    ''' <param name="objA">One connection.</param>
    ''' <param name="objB">Another connection.</param>
    ''' <returns>True if the same connection.</returns>
    Public Shared Function ConnectionEquals(ByVal objA As DbObjectConnection,
            ByVal objB As DbObjectConnection) As Boolean
        If (objA Is Nothing AndAlso objB Is Nothing) Then
            Return True
        ElseIf (objA Is Nothing OrElse objB Is Nothing) Then
            Return False
        Else
            ' Compares the composed strings ignoring case. Reading them may compose and cache them
            ' on either object.
            Return (
                String.Equals(
                    objA.ExcelConnectionString,
                    objB.ExcelConnectionString,
                    StringComparison.OrdinalIgnoreCase))
        End If
    End Function

End Class
