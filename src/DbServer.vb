' Describes one kind of database server: capability flags, name and parameter formats, and SQL
' script templates, each with a default set by its field initializer that inheriting classes can
' change through protected setters. The constructor stores the server type and then builds the
' DbDataTypes table, handing it this instance. Object names are built along one path:
' GetQueryObject and both GetCanonicObject overloads end in GetCanonicObjectInternal, which
' applies ObjectNameFormat separately to the schema and to the name. The shared Equals and Compare
' look only at ServerType, so two instances of different classes with the same ServerType count as
' equal and sort together.
Imports System.Globalization
Imports System.Text

Public Class DbServer
    Public Function DebugName() As String
        ' The invariant culture keeps the text the same on every machine locale; the runtime type
        ' name tells apart inheriting classes that share a ServerType.
        Return String.Format(CultureInfo.InvariantCulture, "DbServer({0}, {1})", _ServerType, Me.GetType().ToString())
    End Function

    ''' <summary>
    ''' Two Nothing arguments are equal and one Nothing argument is unequal. Otherwise only
    ''' ServerType is compared, and no other flag or format plays a part.
    ''' </summary>
    Public Shared Function Equals(objA As DbServer, objB As DbServer) As Boolean
        If (objA Is Nothing AndAlso objB Is Nothing) Then Return True
        If (objA Is Nothing OrElse objB Is Nothing) Then Return False
        Return objA.ServerType = objB.ServerType
    End Function

    ''' <summary>
    ''' Nothing sorts before any instance, so Compare(Nothing, server) is -1 and Compare(server,
    ''' Nothing) is 1. Instances are then ordered by the numeric value of their DbServerType.
    ''' </summary>
    Public Shared Function Compare(objA As DbServer, objB As DbServer) As Integer
        If (objA Is Nothing AndAlso objB Is Nothing) Then Return 0
        If (objA Is Nothing) Then Return -1
        If (objB Is Nothing) Then Return 1

        If objA.ServerType < objB.ServerType Then Return -1
        If objA.ServerType > objB.ServerType Then Return 1
        Return 0
    End Function

#Region " Member variables "
    Private _Name As String
    ''' <summary>
    ''' NotInitialized stays only until the constructor assigns the real type. IsSaveToDB returns
    ''' False while the type is NotInitialized or Unknown.
    ''' </summary>
    Private _ServerType As DbServerType = DbServerType.NotInitialized
    Friend _Queries As IDbServerQueries

    Private _DefaultProvider As String
    Private _PortDelimiter As String = ":"
    Private _IsServerSupported As Boolean = True
    Private _IsServerEmptySupported As Boolean = False
    Private _IsDatabaseSupported As Boolean = True
    Private _IsDatabaseDiscoverable As Boolean = True
    Private _IsFileNameSupported As Boolean = False
    Private _IsIntegratedSecuritySupported As Boolean = True
    Private _IsIntegratedSecurityByDefault As Boolean = True
    Private _IsUserNameSupported As Boolean = True
    Private _IsPasswordSupported As Boolean = True
    Private _IsCommandTimeoutSupported As Boolean = True
    Private _IsServerNameCaseSensitive As Boolean = False
    Private _IsSqlDB As Boolean = True
    Private _IsStoredProcedureSupported As Boolean = True
    Private _IsSchemaRequired As Boolean = True
    Private _IsSchemaSupported As Boolean = True
    Private _IsDatabaseObjectInUppercase As Boolean = False
    Private _IsDatabaseObjectInLowercase As Boolean = False
    Private _IsColumnNameInUppercase As Boolean = False
    Private _IsColumnNameInLowercase As Boolean = False
    Private _IsHandlers2Supported As Boolean = False
    ''' <summary>
    ''' The comparer is case-insensitive, so "sys" or "Information_Schema" also match. The set is
    ''' created per instance and handed out through ReadOnlySchemas. That property cannot be
    ''' reassigned, but callers can still add or remove entries through the ISet it returns.
    ''' </summary>
    Private _ReadOnlySchemas As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"SYS", "SYSTEM", "INFORMATION_SCHEMA", "db_owner", "IBMSYS", "SYSCAT", "mysql"}
    Private _FileNameFilter As String = "All files (*.*)|*.*"
    ''' <summary>
    ''' This is a composite format with a single {0} slot. GetCanonicObjectInternal fills it
    ''' separately for the schema and the name. For example, a format of "[{0}]" with schema "dbo"
    ''' and name "T" gives "[dbo].[T]".
    ''' </summary>
    Private _ObjectNameFormat As String = "{0}"
    Private _ColumnNameFormat As String = "{0}"
    ''' <summary>
    ''' The default keeps the trailing " = ", so a formatted name is ready to be followed by its
    ''' value.
    ''' </summary>
    Private _ParameterNameFormat As String = "{0} = "
    Private _CodeParameterFormat As String = "@{0}" ' can be overridden in specific server classes

    Private _SqlParameterPattern As String = "[ (,>+-/*<=](@\w+)[ ),+-/*;\r\n]"
    ''' <summary>
    ''' {0} and {1} are filled by callers of ExecuteFormat. ExecuteFormat falls back to this text
    ''' whenever _ExecuteFormats has no entry for the requested object type.
    ''' </summary>
    Private _ExecuteProcedureFormat As String = "EXEC {0} {1};" & vbCrLf
    ''' <summary>
    ''' Keys are object types matched case-insensitively. Inheriting classes fill this dictionary
    ''' through the protected ExecuteFormats property.
    ''' </summary>
    Private _ExecuteFormats As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private _QueryPreamble As String = String.Empty
    Private _ScriptGroupTerminator As String = ""
    Private _ScriptBatchTerminator As String = ";"
    Private _ScriptPrintCommand As String = "-- print"
    Private _InsertRowFormat As String = "INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf
    Private _UpdateRowFormat As String = "UPDATE {0} SET {1} WHERE {2};" & vbCrLf
    Private _DeleteRowFormat As String = "DELETE FROM {0} WHERE {1};" & vbCrLf
    Private _PrintTotalFormat As String = "-- print Processed {0} total records;" & vbCrLf
    ''' <summary>
    ''' Both identity formats default to empty strings, so by default no identity on/off text is
    ''' produced.
    ''' </summary>
    Private _InsertIdentityOnFormat As String = String.Empty
    Private _InsertIdentityOffFormat As String = String.Empty
    Private _MergeBySelect As Boolean = False


    ''' <summary>
    ''' Friend access lets code in the same assembly install the delegate. While it is Nothing,
    ''' ParamListParser returns Nothing instead of parsing.
    ''' </summary>
    Friend _ParamListParser As ParamListParserDelegate
    Private _InformationSchemaObjectParameters As String
    Private _InformationSchemaObjectParameterFormatString As String

    Private _DataTypes As DbDataTypes
#End Region


    ''' <summary>
    ''' Add new server to the system. Extend this class to describe a specific server.
    ''' </summary>
    Friend Sub New(serverType As DbServerType)
        ' In VB, field initializers run before this body, so every default above is already in
        ' place. Inheriting constructors run their own bodies only after this one returns.
        _ServerType = serverType
        ' The type is assigned first so DbDataTypes, which receives Me, sees the real server type
        ' rather than NotInitialized. It still sees only the default formats, because inheriting
        ' constructors have not run yet.
        CreateDataTypes()
    End Sub

#Region " Properties "
    Public Property Name As String
        Get
            ' When _Name is Nothing or empty, the enum name of the server type is used, so Name
            ' never returns Nothing.
            If (String.IsNullOrEmpty(_Name)) Then Return _ServerType.ToString()
            Return _Name
        End Get
        Protected Set(value As String)
            _Name = value
        End Set
    End Property

    Public ReadOnly Property ServerType As DbServerType
        Get
            Return _ServerType
        End Get
    End Property

    Friend ReadOnly Property Queries As IDbServerQueries
        Get
            Return _Queries
        End Get
    End Property

    Public Property DefaultProvider As String
        Get
            Return _DefaultProvider
        End Get
        Set(value As String)
            _DefaultProvider = value
        End Set
    End Property

    Public Property PortDelimiter As String
        Get
            Return _PortDelimiter
        End Get
        Protected Set(value As String)
            _PortDelimiter = value
        End Set
    End Property

    Public Property IsServerSupported As Boolean
        Get
            Return _IsServerSupported
        End Get
        Protected Set(value As Boolean)
            _IsServerSupported = value
        End Set
    End Property

    Public Property IsServerEmptySupported As Boolean
        Get
            Return _IsServerEmptySupported
        End Get
        Protected Set(value As Boolean)
            _IsServerEmptySupported = value
        End Set
    End Property

    Public Property IsDatabaseSupported As Boolean
        Get
            Return _IsDatabaseSupported
        End Get
        Protected Set(value As Boolean)
            _IsDatabaseSupported = value
        End Set
    End Property

    Public Property IsDatabaseDiscoverable As Boolean
        Get
            Return _IsDatabaseDiscoverable
        End Get
        Protected Set(value As Boolean)
            _IsDatabaseDiscoverable = value
        End Set
    End Property

    Public Property IsFileNameSupported As Boolean
        Get
            Return _IsFileNameSupported
        End Get
        Protected Set(value As Boolean)
            _IsFileNameSupported = value
        End Set
    End Property

    Public Property IsIntegratedSecuritySupported As Boolean
        Get
            Return _IsIntegratedSecuritySupported
        End Get
        Protected Set(value As Boolean)
            _IsIntegratedSecuritySupported = value
        End Set
    End Property

    Public Property IsIntegratedSecurityByDefault As Boolean
        Get
            Return _IsIntegratedSecurityByDefault
        End Get
        Protected Set(value As Boolean)
            _IsIntegratedSecurityByDefault = value
        End Set
    End Property

    Public Property IsUserNameSupported As Boolean
        Get
            Return _IsUserNameSupported
        End Get
        Protected Set(value As Boolean)
            _IsUserNameSupported = value
        End Set
    End Property

    Public Property IsPasswordSupported As Boolean
        Get
            Return _IsPasswordSupported
        End Get
        Protected Set(value As Boolean)
            _IsPasswordSupported = value
        End Set
    End Property

    Public Property IsCommandTimeoutSupported As Boolean
        Get
            Return _IsCommandTimeoutSupported
        End Get
        Protected Set(value As Boolean)
            _IsCommandTimeoutSupported = value
        End Set
    End Property

    Public Property IsServerNameCaseSensitive As Boolean
        Get
            Return _IsServerNameCaseSensitive
        End Get
        Protected Set(value As Boolean)
            _IsServerNameCaseSensitive = value
        End Set
    End Property

    Public ReadOnly Property IsSaveToDB As Boolean
        Get
            ' Unknown and NotInitialized are the only types reported as not saveable; every other
            ' DbServerType returns True.
            If (_ServerType = DbServerType.Unknown _
                OrElse _ServerType = DbServerType.NotInitialized) Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Determines whether DB server uses SQL syntax.
    ''' </summary>
    Public Property IsSqlDB As Boolean
        Get
            Return _IsSqlDB
        End Get
        Protected Set(value As Boolean)
            _IsSqlDB = value
        End Set
    End Property

    Public ReadOnly Property IsOData As Boolean
        Get
            ' IsOData and IsText are derived from ServerType and have no backing field, so they
            ' cannot be changed independently.
            Return ServerType = DbServerType.OData
        End Get
    End Property

    Public ReadOnly Property IsText As Boolean
        Get
            Return ServerType = DbServerType.Text
        End Get
    End Property

    Public Property IsStoredProcedureSupported As Boolean
        Get
            Return _IsStoredProcedureSupported
        End Get
        Protected Set(value As Boolean)
            _IsStoredProcedureSupported = value
        End Set
    End Property

    Public Property IsSchemaRequired As Boolean
        Get
            Return _IsSchemaRequired
        End Get
        Protected Set(value As Boolean)
            _IsSchemaRequired = value
        End Set
    End Property

    Public Property IsSchemaSupported As Boolean
        Get
            Return _IsSchemaSupported
        End Get
        Protected Set(value As Boolean)
            _IsSchemaSupported = value
        End Set
    End Property

    Public Property IsDatabaseObjectInUppercase As Boolean
        Get
            Return _IsDatabaseObjectInUppercase
        End Get
        Protected Set(value As Boolean)
            _IsDatabaseObjectInUppercase = value
        End Set
    End Property

    Public Property IsDatabaseObjectInLowercase As Boolean
        Get
            Return _IsDatabaseObjectInLowercase
        End Get
        Protected Set(value As Boolean)
            _IsDatabaseObjectInLowercase = value
        End Set
    End Property

    Public Property IsColumnNameInUppercase As Boolean
        Get
            Return _IsColumnNameInUppercase
        End Get
        Protected Set(value As Boolean)
            _IsColumnNameInUppercase = value
        End Set
    End Property

    Public Property IsColumnNameInLowercase As Boolean
        Get
            Return _IsColumnNameInLowercase
        End Get
        Protected Set(value As Boolean)
            _IsColumnNameInLowercase = value
        End Set
    End Property

    Public Property IsHandlers2Supported As Boolean
        Get
            Return _IsHandlers2Supported
        End Get
        Protected Set(value As Boolean)
            _IsHandlers2Supported = value
        End Set
    End Property

    Public ReadOnly Property ReadOnlySchemas As ISet(Of String)
        Get
            Return _ReadOnlySchemas
        End Get
    End Property

    Public Property FileNameFilter As String
        Get
            Return _FileNameFilter
        End Get
        Protected Set(value As String)
            _FileNameFilter = value
        End Set
    End Property

    Public Property ObjectNameFormat As String
        Get
            Return _ObjectNameFormat
        End Get
        Protected Set(value As String)
            _ObjectNameFormat = value
        End Set
    End Property

    Public Property ColumnNameFormat As String
        Get
            Return _ColumnNameFormat
        End Get
        Protected Set(value As String)
            _ColumnNameFormat = value
        End Set
    End Property

    Public Property ParameterNameFormat As String
        Get
            Return _ParameterNameFormat
        End Get
        Protected Set(value As String)
            _ParameterNameFormat = value
        End Set
    End Property

    Public Property CodeParameterFormat As String
        Get
            Return _CodeParameterFormat
        End Get
        Protected Set(value As String)
            _CodeParameterFormat = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing name counts as friendly. A single "." makes a name unfriendly, because a
    ''' dotted name would read as schema.name if it were written bare.
    ''' </summary>
    Private Shared Function IsNameUserFriendly(name As String) As Boolean
        If (String.IsNullOrEmpty(name)) Then Return True
        Return name.IndexOfAny({"."c}) < 0
    End Function

    ''' <summary>
    ''' GetQueryObject returns a bare "schema.name" when it can and falls back to the canonical form
    ''' otherwise. With ObjectNameFormat "[{0}]", ("dbo", "Orders") gives "dbo.Orders", but ("dbo",
    ''' "Order.Items") gives "[dbo].[Order.Items]". The schema is dropped when it is empty or when
    ''' IsSchemaSupported is False.
    ''' </summary>
    Public Function GetQueryObject(schema As String, name As String) As String
        If (String.IsNullOrEmpty(name)) Then Return Nothing
        schema = DbSqlHelper.RemoveNameBrackets(schema)
        name = DbSqlHelper.RemoveNameBrackets(name)
        ' This check runs on the values returned by RemoveNameBrackets, so a dot inside the name
        ' as passed in still forces the formatted form.
        If (Not IsNameUserFriendly(name) OrElse Not IsNameUserFriendly(schema)) Then Return GetCanonicObjectInternal(schema, name)
        If String.IsNullOrEmpty(schema) OrElse (Not IsSchemaSupported) Then Return name
        Return schema & "." & name
    End Function

    ''' <summary>
    ''' DbSqlHelper.ParseQueryObject fills schema and name through ByRef arguments. Unlike the
    ''' two-argument overload, this one does not call RemoveNameBrackets itself.
    ''' </summary>
    Public Function GetCanonicObject(objectName As String) As String
        If (String.IsNullOrEmpty(objectName)) Then Return Nothing
        Dim schema As String = Nothing
        Dim name As String = Nothing
        DbSqlHelper.ParseQueryObject(objectName, schema, name)
        Return GetCanonicObjectInternal(schema, name)
    End Function

    Public Function GetCanonicObject(schema As String, name As String) As String
        ' Nothing is returned only when both parts are Nothing. Empty strings are passed on and
        ' formatted like any other value.
        If (schema Is Nothing AndAlso name Is Nothing) Then Return Nothing
        schema = DbSqlHelper.RemoveNameBrackets(schema)
        name = DbSqlHelper.RemoveNameBrackets(name)
        Return GetCanonicObjectInternal(schema, name)
    End Function

    Private Function GetCanonicObjectInternal(schema As String, name As String) As String
        If (schema Is Nothing AndAlso name Is Nothing) Then Return Nothing
        ' With no schema, or a server without schema support, only the name is wrapped. For
        ' example, "[{0}]" and "T" give "[T]".
        If String.IsNullOrEmpty(schema) OrElse (Not IsSchemaSupported) Then Return String.Format(CultureInfo.InvariantCulture, ObjectNameFormat, name)
        Return String.Format(CultureInfo.InvariantCulture, ObjectNameFormat, schema) & "." &
          String.Format(CultureInfo.InvariantCulture, ObjectNameFormat, name)
    End Function

    Public Property SqlParameterPattern As String
        Get
            Return _SqlParameterPattern
        End Get
        Protected Set(value As String)
            _SqlParameterPattern = value
        End Set
    End Property

    Public Property ExecuteProcedureFormat As String
        Get
            Return _ExecuteProcedureFormat
        End Get
        Protected Set(value As String)
            _ExecuteProcedureFormat = value
        End Set
    End Property

    Protected ReadOnly Property ExecuteFormats As Dictionary(Of String, String)
        Get
            Return _ExecuteFormats
        End Get
    End Property

    ''' <summary>
    ''' objectType must not be Nothing, because Dictionary.TryGetValue throws ArgumentNullException
    ''' for a null key. Any type without its own entry gets ExecuteProcedureFormat.
    ''' </summary>
    Public Function ExecuteFormat(objectType As String) As String
        Dim execFormat As String = Nothing
        If _ExecuteFormats.TryGetValue(objectType, execFormat) Then Return execFormat
        Return ExecuteProcedureFormat
    End Function

    Public Property QueryPreamble As String
        Get
            Return _QueryPreamble
        End Get
        Protected Set(value As String)
            _QueryPreamble = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most settings here, MergeBySelect has a public setter, so any caller may change it
    ''' after construction.
    ''' </summary>
    Public Property MergeBySelect As Boolean
        Get
            Return _MergeBySelect
        End Get
        Set(value As Boolean)
            _MergeBySelect = value
        End Set
    End Property

    Public Property ScriptGroupTerminator As String
        Get
            Return _ScriptGroupTerminator
        End Get
        Protected Set(value As String)
            _ScriptGroupTerminator = value
        End Set
    End Property

    Public Property ScriptBatchTerminator As String
        Get
            Return _ScriptBatchTerminator
        End Get
        Protected Set(value As String)
            _ScriptBatchTerminator = value
        End Set
    End Property

    Public Property ScriptPrintCommand As String
        Get
            Return _ScriptPrintCommand
        End Get
        Protected Set(value As String)
            _ScriptPrintCommand = value
        End Set
    End Property

    Public Property InsertRowFormat As String
        Get
            Return _InsertRowFormat
        End Get
        Protected Set(value As String)
            _InsertRowFormat = value
        End Set
    End Property

    Public Property UpdateRowFormat As String
        Get
            Return _UpdateRowFormat
        End Get
        Protected Set(value As String)
            _UpdateRowFormat = value
        End Set
    End Property

    Public Property DeleteRowFormat As String
        Get
            Return _DeleteRowFormat
        End Get
        Protected Set(value As String)
            _DeleteRowFormat = value
        End Set
    End Property

    Public Property InsertIdentityOnFormat As String
        Get
            Return _InsertIdentityOnFormat
        End Get
        Protected Set(value As String)
            _InsertIdentityOnFormat = value
        End Set
    End Property

    Public Property InsertIdentityOffFormat As String
        Get
            Return _InsertIdentityOffFormat
        End Get
        Protected Set(value As String)
            _InsertIdentityOffFormat = value
        End Set
    End Property

    Public Property PrintTotalFormat As String
        Get
            Return _PrintTotalFormat
        End Get
        Protected Set(value As String)
            _PrintTotalFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Calls the installed delegate with the arguments unchanged, and returns Nothing when no
    ''' delegate has been set.
    ''' </summary>
    Friend Function ParamListParser(schema As String, name As String, paramList As String) As String
        If (_ParamListParser Is Nothing) Then Return Nothing
        Return _ParamListParser(schema, name, paramList)
    End Function

    Public Property InformationSchemaObjectParameters As String
        Get
            Return _InformationSchemaObjectParameters
        End Get
        Protected Set(value As String)
            _InformationSchemaObjectParameters = value
        End Set
    End Property

    Public Property InformationSchemaObjectParameterFormatString As String
        Get
            Return _InformationSchemaObjectParameterFormatString
        End Get
        Protected Set(value As String)
            _InformationSchemaObjectParameterFormatString = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a parenthesised UNION ALL of SELECT rows, one for each parameter name. An empty list
    ''' returns Nothing. A Nothing list throws at the Count check.
    ''' </summary>
    Friend Function GetInformationSchemaObjectParameters(schema As String, name As String, parameterNames As IList(Of String)) As String
        If (parameterNames.Count = 0) Then Return Nothing
        Dim sb As StringBuilder
        sb = New StringBuilder
        sb.Append("(")
        For index = 0 To parameterNames.Count - 1
            If (index > 0) Then
                sb.AppendLine()
                sb.Append("UNION ALL ")
            End If
            sb.Append("SELECT")
            ' The format string receives {0} schema, {1} name, {2} the 1-based position, {3} the
            ' name with every "@" removed, and {4} the literal "variant". For example, ("@a",
            ' "@b") gives position 1 with "a" and position 2 with "b".
            sb.AppendFormat(CultureInfo.InvariantCulture, InformationSchemaObjectParameterFormatString, schema, name,
                index + 1, parameterNames(index).Replace("@", ""), "variant")
            sb.AppendLine()
        Next
        sb.Append(")")
        Return sb.ToString()
    End Function
#End Region

#Region " System data type mapping "
    Private Sub CreateDataTypes()
        ' The table is created once per instance and keeps a reference back to this server through
        ' Me.
        _DataTypes = New DbDataTypes(Me)
    End Sub

    Public ReadOnly Property DataTypes As DbDataTypes
        Get
            Return _DataTypes
        End Get
    End Property

    Protected Sub RegisterVariantDataType()
        ' The "variant" entry matches the type literal that GetInformationSchemaObjectParameters
        ' passes as argument {4}. ColumnNameFormat is read when this method is called, so an
        ' inheriting class must set it first for the new format to take effect.
        DataTypes.AddDataType("variant", DbExcelType.VariantType, DbType.Object, "{0}", ColumnNameFormat, True, "{0}", Nothing)
        DataTypes.AddDataType("Edm.String", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "{0}", Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' The signature matches ParamListParser, which forwards its three arguments and returns the
    ''' delegate's result.
    ''' </summary>
    Friend Delegate Function ParamListParserDelegate(schema As String, name As String, paramList As String) As String
End Class
