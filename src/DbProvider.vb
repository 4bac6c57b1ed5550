' DbProvider describes one data access provider: a name, an ID, a class type, a provider type and
' a DbServer taken from DbServerFactory by server type. The Friend constructor fixes these values
' and derives the wizard and query table flags from them, so the flags depend only on construction
' arguments. Two providers are equal when name and ID match ignoring case, so reference identity
' does not matter. The DSN members pass the provider ID to OdbcTools, so for DSN providers the ID
' doubles as the data source name being looked up.
Imports System.Globalization

''' <summary>
''' Represents a database provider.
''' </summary>
Public Class DbProvider

    ''' <summary>
    ''' Gets a name suitable for Debug.Print() and similar.
    ''' </summary>
    ''' <returns>A string representing the connection.</returns>
    Public Function DebugName() As String
        ' Formats in the invariant culture so the text is the same under any user locale, and
        ' lists all five identity fields including the server's type.
        Return String.Format(CultureInfo.InvariantCulture,
            "DbProvider({0}, {1}, {2}, {3}, {4})",
            Me._ProviderName, Me._ProviderID, Me._ProviderClassType, Me._ProviderType,
            Me._Server.ServerType)
    End Function

    ''' <summary>
    ''' Compares two DbProvider objects to determine if they
    ''' represent the same provider.
    ''' </summary>
    ''' <param name="objA">One provider.</param>
    ''' <param name="objB">Another provider.</param>
    ''' <returns>True if the same provider.</returns>
    Public Shared Function Equals(ByVal objA As DbProvider, ByVal objB As DbProvider) As Boolean
        ' Both Nothing counts as equal and one Nothing as unequal; otherwise only ProviderName and
        ' ProviderID are compared, ordinally ignoring case, so class type, provider type and
        ' server play no part. Example: names "A" and "a" with the same ID compare equal.
        If (objA Is Nothing AndAlso objB Is Nothing) Then
            Return True
        ElseIf (objA Is Nothing OrElse objB Is Nothing) Then
            Return False
        ElseIf (Not String.Equals(objA.ProviderName, objB.ProviderName,
            StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(objA.ProviderID,
            objB.ProviderID, StringComparison.OrdinalIgnoreCase)) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Kept private so code outside the class builds instances only through the Friend constructor,
    ''' which fills the identity fields and the server.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub New(ByVal providerName As String, ByVal providerID As String, providerClassType As DbProviderClassType, providerType As DbProviderType,
                   serverType As DbServerType)
        Me._ProviderName = providerName
        Me._ProviderID = providerID
        Me._ProviderClassType = providerClassType
        Me._ProviderType = providerType
        ' The server is resolved before the flag checks below, because they read its ServerType.
        Me._Server = DbServerFactory.GetServer(serverType)
        ' Starts equal to the exact ID; it differs only if a caller later uses the setter.
        Me.ProviderGenericID = providerID

        ' A .NET class provider for a SQL Server server is hidden from the connection wizard; the
        ' property stays writable, so callers may change this afterwards.
        If providerClassType = DbProviderClassType.Net AndAlso Me._Server.ServerType = DbServerType.SqlServer Then
            Me.ShowInConnectionWizard = False
        End If
        ' These three provider types are kept out of the publish wizard; the property has no
        ' setter, so the value fixed here is final for the instance.
        If providerType = DbProviderType.GaltarioWeb OrElse providerType = DbProviderType.GaltarioText OrElse
            providerType = DbProviderType.DB2OleDbMS Then
            Me._ShowInPublishWizard = False
        End If

        ' Query tables are switched off for every .NET class provider and for three further
        ' provider types; all others keep the True default.
        If Me._ProviderClassType = DbProviderClassType.Net OrElse
                Me._ProviderType = DbProviderType.SqlServerCeOleDb OrElse
                Me._ProviderType = DbProviderType.GaltarioWeb OrElse
                Me._ProviderType = DbProviderType.GaltarioText Then
            Me._IsQueryTableSupported = False
        End If
        ' A trace line is written only when the factory's trace switch is enabled, with the text
        ' built by DebugName.
        If (DbServerFactory.TraceProvider.Enabled) Then
            Trace.WriteLine(String.Format(CultureInfo.InvariantCulture,
                "DbProvider created: {0}",
                Me.DebugName()))
        End If
    End Sub

    Private _ProviderName As String
    Public ReadOnly Property ProviderName() As String
        Get
            Return Me._ProviderName
        End Get
    End Property

    Private _ProviderID As String
    Public ReadOnly Property ProviderID() As String
        Get
            Return Me._ProviderID
        End Get
    End Property

    ''' <summary>
    ''' Represents a generic ProviderID, so all Sql Server Native Client
    ''' providers, regardless of version, return the same value
    ''' </summary>
    Private _ProviderGenericID As String
    Public Property ProviderGenericID() As String
        Get
            Return Me._ProviderGenericID
        End Get
        Set(ByVal value As String)
            Me._ProviderGenericID = value
        End Set
    End Property

    Private _ProviderClassType As DbProviderClassType
    Public ReadOnly Property ProviderClassType() As DbProviderClassType
        Get
            Return Me._ProviderClassType
        End Get
    End Property

    Private _ProviderType As DbProviderType
    Public ReadOnly Property ProviderType() As DbProviderType
        Get
            Return Me._ProviderType
        End Get
    End Property

    Private _Server As DbServer
    Public ReadOnly Property Server As DbServer
        Get
            Return Me._Server
        End Get
    End Property

    ''' <summary>
    ''' For .NET class providers the suffix "_NET" is appended before asking the server, so it can
    ''' hold separate formats per class; for example "Table" becomes "Table_NET", while other
    ''' classes pass "Table" unchanged.
    ''' </summary>
    Public Function ExecuteFormat(ByVal objectType As String) As String
        Select Case Me._ProviderClassType
            Case DbProviderClassType.Net
                Return Me.Server.ExecuteFormat(objectType & "_NET")
            Case Else
                Return Me.Server.ExecuteFormat(objectType)
        End Select
    End Function

    '   ShowInConnectionWizard
    Private _ShowInConnectionWizard As Boolean = True
    Public Property ShowInConnectionWizard As Boolean
        Get
            Return Me._ShowInConnectionWizard
        End Get
        Set(ByVal value As Boolean)
            Me._ShowInConnectionWizard = value
        End Set
    End Property

    Private _ShowInPublishWizard As Boolean = True
    Public ReadOnly Property ShowInPublishWizard As Boolean
        Get
            Return Me._ShowInPublishWizard
        End Get
    End Property

    Private _Description As String

    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me._Description = value
        End Set
    End Property

    Private _Installed As Boolean = False
    Public Property Installed() As Boolean
        Get
            Return Me._Installed
        End Get
        Set(ByVal value As Boolean)
            Me._Installed = value
        End Set
    End Property

    ' Is Query Table backend supported by this provider?
    Private _IsQueryTableSupported As Boolean = True
    Public ReadOnly Property IsQueryTableSupported() As Boolean
        Get
            Return Me._IsQueryTableSupported
        End Get
    End Property

    ' ==================================================================================
    '   Properties for DSN providers
    ' ==================================================================================

    Public ReadOnly Property IsDsn As Boolean
        Get
            ' Decided by the class type alone, independent of the provider type.
            Return (Me.ProviderClassType = DbProviderClassType.Dsn)
        End Get
    End Property

    ''' <summary>
    ''' Each DSN property asks OdbcTools on every read with the provider ID; nothing is cached here,
    ''' so repeated reads repeat the lookup.
    ''' </summary>
    Public ReadOnly Property DsnServer As String
        Get
            Return OdbcTools.DsnServer(Me._ProviderID)
        End Get
    End Property
    Public ReadOnly Property DsnDatabase As String
        Get
            Return OdbcTools.DsnDatabase(Me._ProviderID)
        End Get
    End Property

    Public ReadOnly Property DsnIntegratedSecurity As Boolean
        Get
            Return OdbcTools.DsnIntegratedSecurity(Me._ProviderID)
        End Get
    End Property
    Public ReadOnly Property DsnUserName As String
        Get
            Return OdbcTools.DsnUserName(Me._ProviderID)
        End Get
    End Property
    Public ReadOnly Property DsnPassword As String
        Get
            Return OdbcTools.DsnPassword(Me._ProviderID)
        End Get
    End Property

End Class
