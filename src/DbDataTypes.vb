' Registry of one server's data types. AddDataType fills a case-insensitive map from type name to
' properties, and a map from value kind to the first type registered for that kind. The
' GetDataTypeProperties overloads look a type up by name, by name with length, precision and
' scale, by value kind, or for a provider; they clone an entry before adjusting it so the
' registered one stays unchanged. ExcelValueToSqlValue turns a cell value into a SQL literal
' through the type's ExcelType and SqlValueFormat. When that typed conversion fails, it falls back
' to the value's own kind through ExcelValueToSqlValueByType.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Text

Public Class DbDataTypes
    ''' <summary>
    ''' The owning server; its ServerType picks the per-server branches for GUIDs, long Oracle
    ''' strings and MySql zero dates.
    ''' </summary>
    Private Server As DbServer
    ''' <summary>
    ''' Read at registration time; when both flags are true the name is upper-cased, because the
    ''' uppercase check runs first.
    ''' </summary>
    Friend Property IsDataTypeInUppercase As Boolean = False
    Friend Property IsDataTypeInLowercase As Boolean = False
    ''' <summary>
    ''' Maps a value kind to one registered type; only the first AddDataType call for each kind is
    ''' kept.
    ''' </summary>
    Private ValueDataTypeDictionary As New Dictionary(Of DbExcelType, DbDataTypeProperties)()
    ''' <summary>
    ''' Lookups ignore case, so normalising the name in AddDataType changes only the stored DataType
    ''' text, not which key matches.
    ''' </summary>
    Private _DataTypeDictionary As New Dictionary(Of String, DbDataTypeProperties)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(server As DbServer)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' Returns the live map, not a copy; changes made through it are seen by every later lookup.
    ''' </summary>
    Friend ReadOnly Property DataTypeDictionary As Dictionary(Of String, DbDataTypeProperties)
        Get
            Return _DataTypeDictionary
        End Get
    End Property

    Friend Overloads Sub AddDataType(dataType As String, excelType As DbExcelType, dbType As DbType, dataTypeNameFormat As String, selectFieldFormat As String, isWhereSuitable As Boolean, sqlValueFormat As String, toStringFormat As String)
        AddDataType(dataType, excelType, dbType, dataTypeNameFormat, selectFieldFormat, isWhereSuitable, sqlValueFormat, toStringFormat, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Registering a name again replaces its entry in the name map, but the kind map keeps the
    ''' earlier entry, so registration order decides what GetDataTypeProperties(DbExcelType)
    ''' returns.
    ''' </summary>
    Friend Overloads Sub AddDataType(dataType As String, excelType As DbExcelType, dbType As DbType, dataTypeNameFormat As String, selectFieldFormat As String, isWhereSuitable As Boolean, sqlValueFormat As String, toStringFormat As String, maxSelectLength As Integer, maxSelectFieldFormat As String)
        If IsDataTypeInUppercase Then
            dataType = dataType.ToUpperInvariant()
        ElseIf IsDataTypeInLowercase Then
            dataType = dataType.ToLowerInvariant()
        End If

        Dim dataTypeProperties As New DbDataTypeProperties(dataType, excelType, dbType, dataTypeNameFormat, selectFieldFormat, isWhereSuitable, sqlValueFormat, toStringFormat, maxSelectLength, maxSelectFieldFormat)
        DataTypeDictionary(dataType) = dataTypeProperties
        If Not ValueDataTypeDictionary.ContainsKey(excelType) Then
            ValueDataTypeDictionary(excelType) = dataTypeProperties
        End If
    End Sub

    ''' <summary>
    ''' An empty name is treated as "variant". An unknown name yields a fresh Unknown entry with no
    ''' select or value format, so it is read-only and its values convert to NULL.
    ''' </summary>
    Public Overloads Function GetDataTypeProperties(dataType As String, maxLength As String, precision As String, scale As String) As DbDataTypeProperties
        If String.IsNullOrEmpty(dataType) Then
            dataType = "variant"
        End If

        Dim result As DbDataTypeProperties = Nothing
        If Not _DataTypeDictionary.TryGetValue(dataType, result) Then
            ' Case for non-defined types
            Return New DbDataTypeProperties(dataType, DbExcelType.Unknown, DbType.Object,
                                                                     "{0}", Nothing, False, Nothing, Nothing, -1, Nothing)
        End If

        ' The fully formatted name may itself be registered, for example as a separate
        ' "varchar(max)" entry; if so, that entry replaces the base one. A name that formats to
        ' itself or is not registered keeps the base entry.
        Dim dataTypeName As String = result.FormatDataType(maxLength, precision, scale)
        If Not String.Equals(dataType, dataTypeName, StringComparison.OrdinalIgnoreCase) Then
            Dim newProperties As DbDataTypeProperties = Nothing
            If _DataTypeDictionary.TryGetValue(dataTypeName, newProperties) Then
                result = newProperties
            End If
        End If

        ' Some types have limitation of maximimum length. Adjust it
        Dim maxLengthValue As Integer
        ' Example: with MaxSelectLength 4000 and maxLength "5000", the clone selects with
        ' MaxSelectFieldFormat. With "3000", or with non-numeric text such as "max", the entry is
        ' returned unchanged.
        If result.MaxSelectLength > 0 AndAlso Integer.TryParse(maxLength, maxLengthValue) AndAlso maxLengthValue > result.MaxSelectLength Then
            ' Cloned because result may be the shared registered entry.
            result = result.Clone()
            ' Must be varchar(max=MAXVALUE) http://msdn.microsoft.com/en-us/library/ms178142.aspx
            result.SelectFieldFormat = result.MaxSelectFieldFormat
        End If

        Return result
    End Function

    ''' <summary>
    ''' Unlike the four-argument overload, an empty name returns Nothing rather than the variant
    ''' entry, and no length adjustment is made.
    ''' </summary>
    Public Overloads Function GetDataTypeProperties(dataType As String) As DbDataTypeProperties
        If String.IsNullOrEmpty(dataType) Then
            Return Nothing
        End If
        Dim result As DbDataTypeProperties = Nothing
        If _DataTypeDictionary.TryGetValue(dataType, result) Then
            Return result
        End If

        '  check that it is not something(max, something)
        If dataType.IndexOf("("c) > 0 AndAlso _DataTypeDictionary.TryGetValue(dataType.Substring(0, dataType.IndexOf("("c)).Trim(), result) Then
            Return result
        End If

        ' Case for non-defined types
        Return New DbDataTypeProperties(dataType, DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing, -1, Nothing)
    End Function

    ''' <summary>
    ''' First comes the type registered for this exact kind. Failing that, date and time kinds share
    ''' the DateTimeType entry, and GUIDs map to RAW(16) on Oracle and to 36-character types on DB2
    ''' and MySql.
    ''' </summary>
    Public Overloads Function GetDataTypeProperties(valueType As DbExcelType) As DbDataTypeProperties
        Dim result As DbDataTypeProperties = Nothing
        If ValueDataTypeDictionary.TryGetValue(valueType, result) Then
            Return result
        End If
        Select Case valueType
            Case DbExcelType.DateTimeType, DbExcelType.DateType, DbExcelType.TimeType, DbExcelType.DateTimeOffsetType
                If ValueDataTypeDictionary.TryGetValue(DbExcelType.DateTimeType, result) Then
                    Return result
                End If
            Case DbExcelType.GuidType
                Select Case Server.ServerType
                    Case DbServerType.Oracle : Return GetDataTypeProperties("RAW", "16", Nothing, Nothing)
                    Case DbServerType.DB2 : Return GetDataTypeProperties("CHARACTER", "36", Nothing, Nothing)
                    Case DbServerType.MySql : Return GetDataTypeProperties("CHAR", "36", Nothing, Nothing)
                End Select
        End Select
        ' A failed TryGetValue leaves result Nothing, so any other kind, or a date kind with no
        ' DateTimeType entry, gets an Unknown placeholder with an empty name.
        If (result Is Nothing) Then
            Return New DbDataTypeProperties("", DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing, -1, Nothing)
        End If
        Return result
    End Function


    ''' <summary>
    ''' Starts from the server-level lookup, then rewrites the select expression or marks the type
    ''' unsupported for the provider types that need it, always on a clone. An empty dataType skips
    ''' these changes.
    ''' </summary>
    Public Overloads Shared Function GetDataTypeProperties(provider As DbProvider, dataType As String, maxLength As String, precision As String, scale As String) As DbDataTypeProperties
        If provider Is Nothing Then
            Return Nothing
        End If
        Dim result As DbDataTypeProperties = provider.Server.DataTypes.GetDataTypeProperties(dataType, maxLength, precision, scale)

        If String.IsNullOrEmpty(dataType) Then
            Return result
        End If

        Select Case provider.ProviderType
            ' These branches compare the whole DataTypeNameFormat text with "varchar(max)" or
            ' "nvarchar(max)", and DataType with "xml", case-sensitively. The new select
            ' expressions return '<...>' in place of values longer than 32767 characters and cast
            ' the rest to TEXT or NTEXT.
            Case DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
                If result.DataTypeNameFormat = "varchar(max)" Then
                    result = result.Clone()
                    result.SelectFieldFormat = "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE CAST([{0}] AS TEXT) END AS [{0}]"
                ElseIf result.DataTypeNameFormat = "nvarchar(max)" Then
                    result = result.Clone()
                    result.SelectFieldFormat = "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE CAST([{0}] AS NTEXT) END AS [{0}]"
                ElseIf result.DataType = "xml" Then
                    result = result.Clone()
                    result.SelectFieldFormat = "CASE WHEN LEN(CAST([{0}] AS NVARCHAR(MAX))) > 32767 THEN '<...>' ELSE CAST(CAST([{0}] AS NVARCHAR(MAX)) AS NTEXT) END AS [{0}]"
                End If
            Case DbProviderType.DB2OleDbMS
                Dim maxLengthValue As Integer
                Dim maxLengthValue2 As Integer
                ' Upper-casing the name lets these cases match however the caller spelled it.
                ' Setting ExcelType to NotSupported makes the type read-only through IsReadOnly.
                Select Case dataType.ToUpperInvariant()
                    Case "DECIMAL"
                        result = result.Clone()
                        result.SelectFieldFormat = "CAST(""{0}"" AS DECFLOAT(16)) AS ""{0}"""
                    Case "CHARACTER", "VARCHAR", "GRAPHIC", "VARGRAPHIC"
                        result = result.Clone()
                        result.ExcelType = DbExcelType.NotSupported
                    Case "CLOB"
                        result = result.Clone()
                        result.ExcelType = DbExcelType.NotSupported
                        ' A declared length from 1 to 32671 is kept in the cast, so maxLength
                        ' "1000" selects CAST("col" AS VARCHAR(1000)) AS "col". A missing, zero or
                        ' larger length uses the capped CASE form, which returns '<...>' above
                        ' 32672 octets.
                        If Integer.TryParse(maxLength, maxLengthValue) AndAlso maxLengthValue > 0 AndAlso maxLengthValue < 32672 Then
                            result.SelectFieldFormat = "CAST(""{0}"" AS VARCHAR(" & maxLength & ")) AS ""{0}"""
                        Else
                            result.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32672 THEN '<...>' ELSE CAST(""{0}"" AS VARCHAR(32672)) END AS ""{0}"""
                        End If
                    Case "DBCLOB"
                        result = result.Clone()
                        result.ExcelType = DbExcelType.NotSupported
                        ' Same rule as CLOB, but with VARGRAPHIC and a limit of 16336 counted in
                        ' CODEUNITS16.
                        If Integer.TryParse(maxLength, maxLengthValue2) AndAlso maxLengthValue2 > 0 AndAlso maxLengthValue2 < 16336 Then
                            result.SelectFieldFormat = "CAST(""{0}"" AS VARGRAPHIC(" & maxLength & ")) AS ""{0}"""
                        Else
                            result.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 16336 THEN '<...>' ELSE CAST(""{0}"" AS VARGRAPHIC(16336)) END AS ""{0}"""
                        End If
                    Case "LONG VARCHAR"
                        result = result.Clone()
                        result.ExcelType = DbExcelType.NotSupported
                        result.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32672 THEN '<...>' ELSE CAST(""{0}"" AS VARCHAR(32672)) END AS ""{0}"""
                    Case "LONG VARGRAPHIC"
                        result = result.Clone()
                        result.ExcelType = DbExcelType.NotSupported
                        result.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 16336 THEN '<...>' ELSE CAST(""{0}"" AS VARGRAPHIC(16336)) END AS ""{0}"""
                End Select
        End Select

        Return result
    End Function

    ''' <summary>
    ''' SQL Server kinds need uniqueidentifier; the other listed servers need a fixed-width type.
    ''' maxLength is compared as text, so "036" or " 36" does not match, and unlisted servers return
    ''' False.
    ''' </summary>
    Public Function IsGuidSuitable(dataType As String, maxLength As String) As Boolean
        Select Case Server.ServerType
            Case DbServerType.SqlServer, DbServerType.SqlServerCE
                Return String.Equals(dataType, "uniqueidentifier", StringComparison.OrdinalIgnoreCase)
            Case DbServerType.Oracle
                Return ((String.Equals(dataType, "RAW", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "16") OrElse
                   (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36"))
            Case DbServerType.DB2
                Return (String.Equals(dataType, "CHARACTER", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36")
            Case DbServerType.MySql
                Return (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36")
            Case DbServerType.NuoDB
                Return (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36")
            Case Else
                Return False
        End Select

    End Function


    Public Function ExcelValueToSqlValue(excelValue As Object, dataTypeProperties As DbDataTypeProperties) As String
        Return ExcelValueToSqlValue(excelValue, dataTypeProperties, False)
    End Function

    ''' <summary>
    ''' With one quote in all, it is stripped, so "'abc" gives "abc". With two quotes and one at the
    ''' end, as in "'abc'" or "''", the text is unchanged. Otherwise a leading pair loses one quote,
    ''' so "''abc" gives "'abc", and anything else, such as "'a'b", is unchanged.
    ''' </summary>
    Friend Shared Function GetExcelString(excelValue As String) As String
        If String.IsNullOrEmpty(excelValue) Then
            Return excelValue
        End If
        If Not excelValue.StartsWith("'", StringComparison.Ordinal) Then
            Return excelValue
        End If
        Dim quotCount As Integer = excelValue.Length - excelValue.Replace("'", "").Length
        If quotCount = 1 Then
            Return excelValue.Substring(1)
        ElseIf quotCount = 2 AndAlso excelValue.EndsWith("'", StringComparison.Ordinal) Then
            Return excelValue
        ElseIf excelValue.StartsWith("''", StringComparison.Ordinal) Then
            Return excelValue.Substring(1)
        Else
            Return excelValue
        End If
    End Function

    ''' <summary>
    ''' Null values, and strings that are empty after GetExcelString, become the literal NULL. A
    ''' value the chosen kind cannot parse, or one that throws one of the four caught exceptions,
    ''' leaves the Select and reaches the fallback at the end.
    ''' </summary>
    Public Function ExcelValueToSqlValue(excelValue As Object, dataTypeProperties As DbDataTypeProperties, strong As Boolean) As String
        If dataTypeProperties Is Nothing Then
            Throw New ArgumentNullException("dataTypeProperties")
        End If
        If excelValue Is Nothing Then
            Return "NULL"
        End If
        If TypeOf excelValue Is String Then
            excelValue = GetExcelString(CStr(excelValue))
            If String.IsNullOrEmpty(CStr(excelValue)) Then
                Return "NULL"
            End If
        End If
        Try
            Select Case dataTypeProperties.ExcelType
                Case DbExcelType.IntegerType
                    Dim intValue As Integer
                    ' Integers and doubles are written with the invariant culture, so the literal
                    ' does not depend on the machine's culture.
                    If DbSqlHelper.TryParseInteger(excelValue, intValue) Then
                        Return intValue.ToString("G", CultureInfo.InvariantCulture)
                    End If
                Case DbExcelType.DoubleType
                    Dim doubleValue As Double
                    If DbSqlHelper.TryParseDouble(excelValue, doubleValue) Then
                        Return doubleValue.ToString("G", CultureInfo.InvariantCulture)
                    End If
                Case DbExcelType.StringType
                    ' A Guid is turned into its default text form before quoting.
                    If TypeOf excelValue Is Guid Then
                        excelValue = CType(excelValue, Guid).ToString()
                    End If
                    Select Case Server.ServerType
                        Case DbServerType.Oracle
                            ' Check for length > 4000
                            ' You need to break up these strings into 4,000 byte chunks and concatenate them.

                            Dim s As String = CStr(excelValue).Replace("'", "''")
                            ' Quotes are doubled first, then the text is split into pieces of at
                            ' most 4000 characters joined with ||, e.g. 9000 characters give 4000
                            ' || 4000 || 1000. A cut never falls inside a CR LF or a doubled quote.
                            Dim RemainderLength As Integer
                            Dim result As New StringBuilder()
                            Dim nextpart As Integer = 0
                            While nextpart < s.Length
                                RemainderLength = s.Length - nextpart
                                If RemainderLength > 4000 Then
                                    RemainderLength = 4000
                                End If
                                ' When the cut would fall between CR and LF, the piece is
                                ' shortened by one so the CR starts the next piece. Both this
                                ' check and the quote check skip the last piece.
                                If nextpart + RemainderLength < s.Length AndAlso s.Substring(nextpart + RemainderLength, 1) = vbLf AndAlso s.Substring(nextpart + RemainderLength - 1, 1) = vbCr Then
                                    RemainderLength = RemainderLength - 1
                                End If
                                ' An odd run of quotes at the cut would split a doubled quote.
                                If nextpart + RemainderLength < s.Length AndAlso (RemainderLength - s.Substring(nextpart, RemainderLength).TrimEnd("'"c).Length) Mod 2 = 1 Then
                                    ' Example: a piece ending in three quotes gives 3 Mod 2 = 1,
                                    ' so it loses its last quote, which then opens the next piece
                                    ' together with the rest of its pair.
                                    RemainderLength = RemainderLength - 1
                                End If
                                If result.Length > 0 Then
                                    result.Append(" || ")
                                End If
                                ' Each piece gets its own SqlValueFormat wrapping, so every piece
                                ' is a complete literal before the pieces are joined.
                                result.AppendFormat(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, s.Substring(nextpart, RemainderLength))

                                nextpart = nextpart + RemainderLength

                            End While
                            Return result.ToString()

                        Case Else
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, CStr(excelValue).Replace("'", "''"))
                    End Select
                Case DbExcelType.GuidType
                    Select Case Server.ServerType
                        Case DbServerType.Oracle
                            ' Oracle receives the GUID text without hyphens, leaving only its 32
                            ' hexadecimal digits.
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, excelValue.ToString().Replace("-", ""))
                        Case Else
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, excelValue.ToString())
                    End Select
                Case DbExcelType.DateTimeType, DbExcelType.DateType
                    Dim dateValue As Date
                    ' Support "0000-00-00" date for MySql
                    If DbSqlHelper.TryParseDateTime(excelValue, dateValue) Then
                        ' On MySql, the one date the code compares against is written as a zero
                        ' date, in date-only or date-and-time form depending on ExcelType.
                        If Server.ServerType = DbServerType.MySql AndAlso dateValue = New DateTime(1899, 12, 30) Then
                            If dataTypeProperties.ExcelType = DbExcelType.DateType Then
                                Return "'0000-00-00'"
                            Else
                                Return "'0000-00-00 00:00:00'"
                            End If
                        Else

                            ' Always force to Invariant culture as we write SQL
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
                        End If
                    End If
                Case DbExcelType.TimeType
                    Dim dateValue As Date
                    If DbSqlHelper.TryParseDateTime(excelValue, dateValue) Then
                        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
                    End If
                Case DbExcelType.DateTimeOffsetType
                    Dim dateValue As Date
                    If DbSqlHelper.TryParseDateTime(excelValue, dateValue) Then
                        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
                    End If
                Case DbExcelType.BooleanType
                    Dim value As Boolean = False
                    If DbSqlHelper.TryParseBoolean(excelValue, value) Then
                        ' Booleans are written as 1 or 0, not as TRUE or FALSE.
                        Return If(value, "1", "0")
                    End If
                Case DbExcelType.VariantType
                    ' Variant columns have no conversion of their own; the value's runtime kind
                    ' picks the type.
                    Return ExcelValueToSqlValueByType(excelValue)
                Case Else
                    ' Unknown, unsupported and image kinds, and any kind not listed above, produce
                    ' NULL rather than a literal.
                    Return "NULL"
            End Select
        Catch ex1 As InvalidCastException
        Catch ex2 As FormatException
        Catch ex3 As OverflowException
        Catch ex4 As ArgumentOutOfRangeException
        End Try
        ' In strong mode a failed conversion throws. Otherwise the value is retried through its
        ' own kind in strong mode, so a failure there throws.
        If strong Then
            Throw New InvalidCastException(String.Format(CultureInfo.InvariantCulture, "Data type: {0} value: {1}", dataTypeProperties.DataType, excelValue))
        End If
        Return ExcelValueToSqlValueByType(excelValue)


    End Function

    ''' <summary>
    ''' Picks the type from the runtime value through GetValueExcelType and the kind map, then
    ''' converts in strong mode, so a failed typed conversion throws InvalidCastException.
    ''' </summary>
    Public Function ExcelValueToSqlValueByType(excelValue As Object) As String
        If (excelValue Is Nothing) Then
            Return "NULL"
        End If
        Dim excelType As DbExcelType = DbSqlHelper.GetValueExcelType(excelValue)
        Dim properties As DbDataTypeProperties
        properties = GetDataTypeProperties(excelType)
        Return ExcelValueToSqlValue(excelValue, properties, True)
    End Function

    ''' <summary>
    ''' Like ExcelValueToSqlValueByType, except that a string is first tried as a date and then as a
    ''' number, so date or numeric text can become a typed literal. A string that both parsers
    ''' accept becomes a date, because the date test runs first.
    ''' </summary>
    Public Function ExcelValueToSqlValueByValue(excelValue As Object) As String
        If (excelValue Is Nothing) Then
            Return "NULL"
        End If
        Dim excelType As DbExcelType = DbSqlHelper.GetValueExcelType(excelValue)
        Dim properties As DbDataTypeProperties
        Dim dt As Date
        Dim d As Double
        properties = GetDataTypeProperties(excelType)
        ' The check uses the kind of the registered entry, so it applies only when some type is
        ' registered for StringType values.
        Select Case properties.ExcelType
            Case DbExcelType.StringType
                dt = Nothing
                d = 0
                If (DbSqlHelper.TryParseDateTime(excelValue, dt)) Then
                    Return ExcelValueToSqlValueByType(dt)
                ElseIf (DbSqlHelper.TryParseDouble(excelValue, d)) Then
                    Return ExcelValueToSqlValueByType(d)
                End If
        End Select
        Return ExcelValueToSqlValue(excelValue, properties, True)
    End Function

End Class
