' Parses SQL object names into schema and name, normalizes how SQL command text ends, and converts
' values between Excel cell objects, ribbon text, SQL literal text and command text. Conversions
' classify a value through GetValueExcelType, which looks up the runtime type name in a dictionary
' filled by the shared constructor and then splits dates into date, time or datetime by their
' parts. The TryParse methods feed TryRibbonValueToExcelValue, whose throwing wrapper is
' RibbonValueToExcelValue, while SqlValueToExcelValue and CmdValueToObject unquote literals before
' parsing. AppCultureInfo is the shared fallback culture for text parsing: the shared constructor
' sets it to en-US, and any caller may replace it for all later calls.
Imports System.Globalization

Public NotInheritable Class DbSqlHelper
    Private Shared _AppCultureInfo As CultureInfo
    ''' <summary>
    ''' Second culture tried by the text parsers after the current or invariant culture; assigning
    ''' it changes every later parse in the process.
    ''' </summary>
    Public Shared Property AppCultureInfo() As CultureInfo
        Get
            Return _AppCultureInfo
        End Get
        Set(ByVal value As CultureInfo)
            _AppCultureInfo = value
        End Set
    End Property

    ''' <summary>
    ''' The private constructor allows no instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "SqlServer"
    ''' <summary>
    ''' Split query object into schema and name
    ''' If it fails, both schema and name are set to null
    ''' Supported string format: a.b.c  "a.b".c  [a].b  a."b".c [a].[b].[c]
    ''' </summary>
    Friend Shared Sub SplitQueryObject(ByVal queryObject As String, ByRef schema As String, ByRef name As String)
        ' Both outputs are cleared first, so each early return leaves them Nothing.
        schema = Nothing
        name = Nothing

        If String.IsNullOrEmpty(queryObject) Then
            Return
        End If

        Dim objectNameEndPos As Integer
        Dim delimiter As String

        ' The opening quote character of the first segment picks a delimiter that includes the
        ' closing quote, so dots inside a quoted first segment, as in [a.b].c, are not taken as
        ' the separator.
        If queryObject.StartsWith("[", StringComparison.Ordinal) Then
            delimiter = "]."
        ElseIf queryObject.StartsWith("""", StringComparison.Ordinal) Then
            delimiter = """."
        ElseIf queryObject.StartsWith("`", StringComparison.Ordinal) Then
            delimiter = "`."
        Else
            ' A lone dot would otherwise match at position 0 and yield an empty name; returning
            ' here keeps both outputs Nothing.
            If queryObject = "." Then
                Return
            End If
            delimiter = "."
        End If

        ' The search starts at delimiter.Length - 1, which is index 0 for a plain dot and index 1
        ' for the two-character delimiters, so the opening quote is skipped; for [a].b the match
        ' is at 2, giving schema [a] and name b.
        objectNameEndPos = queryObject.IndexOf(delimiter, delimiter.Length - 1, StringComparison.Ordinal)
        ' No separator: the whole text is the name, e.g. abc or [a].
        If objectNameEndPos < 0 Then
            name = queryObject
        ElseIf objectNameEndPos = 0 Then
            name = queryObject.Substring(delimiter.Length)
        ElseIf objectNameEndPos + delimiter.Length = queryObject.Length Then
            schema = queryObject.Substring(0, objectNameEndPos + delimiter.Length - 1)
        Else
            schema = queryObject.Substring(0, objectNameEndPos + delimiter.Length - 1)
            name = queryObject.Substring(objectNameEndPos + delimiter.Length)
        End If
    End Sub

    ''' <summary>
    ''' Remove brackets ("ABC" -> ABC)
    ''' </summary>
    Friend Shared Function RemoveNameBrackets(ByVal name As String) As String
        ' Null and empty pass through unchanged.
        If String.IsNullOrEmpty(name) Then
            Return name
        End If

        ' A one-character name is returned as is, since Substring(1, Length - 2) would ask for a
        ' negative length.
        If name.Length = 1 Then
            Return name
        End If

        ' Only the first character is checked, and the last character is dropped without being
        ' checked, so [dbo], "dbo" and `dbo` all give dbo.
        If name.StartsWith("[", StringComparison.Ordinal) Then
            Return name.Substring(1, name.Length - 2)
        ElseIf name.StartsWith("""", StringComparison.Ordinal) Then
            Return name.Substring(1, name.Length - 2)
        ElseIf name.StartsWith("`", StringComparison.Ordinal) Then
            Return name.Substring(1, name.Length - 2)
        End If

        Return name
    End Function

    ''' <summary>
    ''' Extract schema and name from query object, removes the bracket delimiters
    ''' </summary>
    Public Shared Sub ParseQueryObject(ByVal queryObject As String, ByRef schema As String, ByRef name As String)
        schema = Nothing
        name = Nothing

        If String.IsNullOrEmpty(queryObject) Then
            Return
        End If

        Dim schema1 As String = Nothing
        Dim name1 As String = Nothing
        Dim name2 As String = Nothing

        ' The first split separates the leading part; for a one-part name, or one with a leading
        ' or trailing dot, one side is Nothing and no second split is needed.
        SplitQueryObject(queryObject, schema1, name1)
        If (schema1 Is Nothing OrElse name1 Is Nothing) Then
            schema = RemoveNameBrackets(schema1)
            name = RemoveNameBrackets(name1)
            Return
        End If

        ' a.b.c
        SplitQueryObject(name1, name1, name2)

        ' The second split reuses name1 as its schema output; its ByVal input took the value
        ' before the call cleared name1. For a.b.c the splits give a | b.c and then b | c, so the
        ' result is schema b and name c, and the leading part is dropped. For a.b the second split
        ' finds no dot, name1 stays Nothing, and the schema falls back to a.
        If String.IsNullOrEmpty(name1) Then
            schema = RemoveNameBrackets(schema1)
        Else
            schema = RemoveNameBrackets(name1)
        End If

        ' name2 is Nothing when the text ends with a dot: a.b. gives schema b and no name.
        name = RemoveNameBrackets(name2)
    End Sub

    ''' <summary>
    ''' Returns the schema of @queryObject.
    ''' </summary>
    Public Shared Function GetObjectSchema(ByVal queryObject As String) As String
        If String.IsNullOrEmpty(queryObject) Then
            Return Nothing
        End If

        Dim schema As String = Nothing
        Dim name As String = Nothing

        ' The result is ParseQueryObject's schema with quotes removed: a.b.c gives b, and a
        ' one-part name gives Nothing.
        ParseQueryObject(queryObject, schema, name)
        Return schema
    End Function

    ''' <summary>
    ''' Returns the name of @queryObject
    ''' </summary>
    Public Shared Function GetObjectName(ByVal queryObject As String) As String
        If String.IsNullOrEmpty(queryObject) Then
            Return Nothing
        End If

        Dim schema As String = Nothing
        Dim name As String = Nothing

        ' The result is ParseQueryObject's name with quotes removed: [dbo].[t] gives t.
        ParseQueryObject(queryObject, schema, name)
        Return name
    End Function
#End Region

#Region "Excel"
    ''' <summary>
    ''' True for text ending in the word GO, in any case, after a space or ";" or alone.
    ''' </summary>
    Private Shared Function EndsWithGo(ByVal command As String) As Boolean
        ' EndsWith guarantees at least two characters, so the Length = 2 test comes first and
        ' keeps index Length - 3 in range; LOGO fails because the character before GO is O.
        Return command.EndsWith("GO", StringComparison.OrdinalIgnoreCase) AndAlso (command.Length = 2 OrElse Char.IsWhiteSpace(command, command.Length - 3) OrElse command(command.Length - 3) = ";"c)
    End Function

    Public Shared Function FormatExcelSqlCommandEnd(ByVal command As String) As String
        If String.IsNullOrEmpty(command) Then
            Return command
        End If

        ' Trailing whitespace is trimmed first, so a GO or ; followed by spaces or line breaks is
        ' still found.
        command = command.TrimEnd()

        ' GO is removed before the semicolon, so "x; GO" reduces to "x".
        If EndsWithGo(command) Then
            command = command.Substring(0, command.Length - 2).TrimEnd()
        End If

        ' At most one GO and then one semicolon are removed: x;; gives x;, and x; GO; gives x; GO
        ' because the final semicolon hides the GO.
        If command.EndsWith(";", StringComparison.Ordinal) Then
            command = command.Substring(0, command.Length - 1).TrimEnd()
        End If

        Return command
    End Function
#End Region

#Region "Sql"
    ''' <summary>
    ''' Ensures the command ends in a terminator. Text already ending in ; or a standalone GO is
    ''' only right-trimmed; anything else gets ; appended, so SELECT 1 followed by spaces becomes
    ''' SELECT 1;.
    ''' </summary>
    Public Shared Function FormatSqlCommandEnd(ByVal command As String) As String
        If String.IsNullOrEmpty(command) Then
            Return command
        End If

        command = command.TrimEnd()

        If command.EndsWith(";", StringComparison.Ordinal) _
         Then
            Return command
        ElseIf EndsWithGo(command) Then
            Return command
        End If

        Return command + ";"
    End Function

    ''' <summary>
    ''' Add ";" + NewLine at end of the SQL command
    ''' </summary>
    Public Shared Function FormatSqlLineEnd(ByVal command As String) As String
        ' Empty input returns unchanged, with no line break added.
        If String.IsNullOrEmpty(command) Then
            Return command
        End If

        command = command.TrimEnd()

        If command.EndsWith(";", StringComparison.Ordinal) _
         Then
            Return (command + Microsoft.VisualBasic.vbCrLf)
        ElseIf EndsWithGo(command) Then
            Return (command + Microsoft.VisualBasic.vbCrLf)
        End If

        ' Every non-empty result ends in CRLF, so successive results concatenate one statement per
        ' line.
        Return (command + ";" + Microsoft.VisualBasic.vbCrLf)
    End Function

    ''' <summary>
    ''' True only for a String exactly equal to the marker text &lt;...&gt;; Nothing and non-string
    ''' values give False.
    ''' </summary>
    Public Shared Function IsLongTextValue(ByVal value As Object) As Boolean
        If value Is Nothing OrElse Not ((TypeOf value Is String)) Then
            Return False
        End If

        Return CStr(value) = "<...>"
    End Function

    ''' <summary>
    ''' Keyed by the full runtime type name from Type.ToString, such as System.Int32, compared
    ''' ordinal and case-insensitive; types absent here, such as DateTimeOffset or arrays, classify
    ''' as Unknown.
    ''' </summary>
    Private Shared ExcelTypeDictionary As Dictionary(Of String, DbExcelType)
    ''' <summary>
    ''' The Date at OLE Automation serial 0; double serials below 1 land on this day, and both
    ''' GetValueExcelType and the TimeType check treat it like a time-only date.
    ''' </summary>
    Private Shared OleMinDate As Date

    ''' <summary>
    ''' Runs before the first use of any Shared member, so the dictionary, OleMinDate and the
    ''' default culture are set before any conversion runs.
    ''' </summary>
    Shared Sub New()

        ' en-US is only a default; assigning AppCultureInfo later changes the fallback culture for
        ' every parser.
        AppCultureInfo = New Globalization.CultureInfo("en-US")

        ' All integer widths, signed or not, map to IntegerType, and the floating and decimal
        ' types map to DoubleType, so callers see one number kind per family; Char counts as text.
        Dim typeDictionary As New Dictionary(Of String, DbExcelType)(StringComparer.OrdinalIgnoreCase) From _
         {{GetType(Byte).ToString, DbExcelType.IntegerType}, _
          {GetType(SByte).ToString, DbExcelType.IntegerType}, _
          {GetType(Short).ToString, DbExcelType.IntegerType}, _
          {GetType(Integer).ToString, DbExcelType.IntegerType}, _
          {GetType(Long).ToString, DbExcelType.IntegerType}, _
          {GetType(UShort).ToString, DbExcelType.IntegerType}, _
          {GetType(UInteger).ToString, DbExcelType.IntegerType}, _
          {GetType(ULong).ToString, DbExcelType.IntegerType}, _
          {GetType(Single).ToString, DbExcelType.DoubleType}, _
          {GetType(Double).ToString, DbExcelType.DoubleType}, _
          {GetType(Decimal).ToString, DbExcelType.DoubleType}, _
          {GetType(Date).ToString, DbExcelType.DateTimeType}, _
          {GetType(TimeSpan).ToString, DbExcelType.TimeType}, _
          {GetType(Boolean).ToString, DbExcelType.BooleanType}, _
          {GetType(Char).ToString, DbExcelType.StringType}, _
          {GetType(String).ToString, DbExcelType.StringType}, _
          {GetType(Guid).ToString, DbExcelType.GuidType} _
         }

        ExcelTypeDictionary = typeDictionary

        OleMinDate = Date.FromOADate(0)
    End Sub

    Public Shared Function GetValueExcelType(ByVal value As Object) As DbExcelType
        ' Nothing is NullType; an unlisted runtime type returns Unknown before any refinement.
        If value Is Nothing Then
            Return DbExcelType.NullType
        End If

        Dim excelType As DbExcelType = DbExcelType.Unknown
        If Not ExcelTypeDictionary.TryGetValue(value.GetType.ToString, excelType) Then
            Return DbExcelType.Unknown
        End If

        Select Case excelType
            ' Dates are refined by their parts. The VB literal #12:00:00 AM# is the default Date,
            ' which stays DateTimeType rather than DateType.
            Case DbExcelType.DateTimeType
                Dim dateTimeValue As DateTime = CDate(value)
                If dateTimeValue = #12:00:00 AM# Then
                    Return excelType
                End If

                ' A value with no time of day, e.g. midnight of any day but the default one, is
                ' DateType.
                If dateTimeValue.Date = dateTimeValue Then
                    Return DbExcelType.DateType
                End If

                ' A time on the default date is TimeType; such values come from parsing with
                ' NoCurrentDateDefault or from adding a TimeSpan to New Date.
                If dateTimeValue.Date = #12:00:00 AM# Then
                    Return DbExcelType.TimeType
                End If

                ' A double serial such as 0.5 becomes noon on the OLE day zero through FromOADate
                ' and is also TimeType.
                If dateTimeValue.Date = OleMinDate Then
                    Return DbExcelType.TimeType
                End If

                Return excelType
            Case Else
                Return excelType
        End Select
    End Function

    ''' <summary>
    ''' Lenient: the text is uppercased, and only YES, TRUE, 1 or Y give True; any other text gives
    ''' False. TryParseBoolean instead rejects unknown text.
    ''' </summary>
    Public Shared Function GetBooleanValue(ByVal value As String) As Boolean
        If String.IsNullOrEmpty(value) Then
            Return False
        End If

        Dim boolValue As String = UCase(value)
        Select Case boolValue
            Case "YES", "TRUE", "1", "Y"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function TryParseDateTime(ByVal excelValue As Object, ByRef dt As Date) As Boolean
        ' Unlike the other TryParse methods, Nothing here is an error, not a False result.
        If excelValue Is Nothing Then
            Throw New ArgumentNullException("excelValue")
        End If

        ' Fix datetime Excel object
        Select Case excelValue.GetType().ToString()
            Case "System.DateTime"
                dt = CDate(excelValue)
                Return True
            ' A double is taken as an OLE Automation serial; FromOADate throws for values outside
            ' its range instead of returning False.
            Case "System.Double"
                dt = Date.FromOADate(CDbl(excelValue))
                Return True
            ' A TimeSpan is added to the default Date, so GetValueExcelType later sees TimeType; a
            ' zero span gives the default Date itself, which classifies as DateTimeType.
            Case "System.TimeSpan"
                dt = (New Date).Add(CType(excelValue, TimeSpan))
                Return True
        End Select

        ' Any other object is parsed from its ToString text.
        Dim dateString As String = excelValue.ToString

        ' The current culture is tried first, so ambiguous day/month text follows the user's
        ' settings before AppCultureInfo or the invariant culture. NoCurrentDateDefault gives
        ' time-only text the default date instead of today, which lets it classify as TimeType.
        If DateTime.TryParse(dateString, System.Globalization.CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, dt) Then
            Return True
        End If

        If DateTime.TryParse(dateString, AppCultureInfo, DateTimeStyles.NoCurrentDateDefault, dt) Then
            Return True
        End If

        If DateTime.TryParse(dateString, System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, dt) Then
            Return True
        End If

        ' Last resort for fixed ISO-like and compact layouts that the culture-based attempts may
        ' not read, such as yyyyMMdd with an optional time.
        If DateTime.TryParseExact(dateString, {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.fffffff", _
                                               "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.fff", "yyyyMMdd HH:mm:ss.fffffff", _
                                               "yyyy-MM-dd", "yyyyMMdd", _
                                               "HH:mm:ss", "HH:mm:ss.fff", "HH:mm:ss.fffffff" _
                          }, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dt) Then
            Return True
        End If

        Return False
    End Function


    Public Shared Function TryParseInteger(ByVal excelValue As Object, ByRef [int] As Integer) As Boolean
        ' Nothing classifies as NullType and unlisted types as Unknown; both fall through to
        ' False, as do Date and Guid values.
        Dim excelType As DbExcelType = GetValueExcelType(excelValue)

        Select Case excelType
            Case DbExcelType.IntegerType
                ' CInt throws OverflowException for integer values outside the Integer range, such
                ' as a large Long.
                [int] = CInt(excelValue)
                Return True

            Case DbExcelType.DoubleType
                Dim dbl As Double = CDbl(excelValue)
                ' Math.Round rounds halves to even, and success needs the rounded value to equal
                ' the original: 3.0 gives 3 and True, while 2.5 rounds to 2 and returns False with
                ' [int] already set to 2.
                [int] = CInt(Math.Round(dbl, 0))
                If [int] = dbl Then
                    Return True
                End If

            Case DbExcelType.StringType
                Dim str As String = CStr(excelValue)

                ' The invariant culture is tried before AppCultureInfo. NumberStyles.Number also
                ' accepts group separators and signs, so 1,000 gives 1000.
                If Integer.TryParse(str, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, [int]) OrElse _
                   Integer.TryParse(str, Globalization.NumberStyles.Number, AppCultureInfo, [int]) _
                Then
                    Return True
                End If

            Case DbExcelType.BooleanType
                ' True maps to 1 and False to 0.
                [int] = (If(CBool(excelValue), 1, 0))
                Return True
        End Select

        Return False
    End Function

    Public Shared Function TryParseDouble(ByVal excelValue As Object, ByRef value As Double) As Boolean
        Dim excelType As DbExcelType = GetValueExcelType(excelValue)

        Select Case excelType
            Case DbExcelType.IntegerType
                value = CDbl(excelValue)
                Return True

            Case DbExcelType.DoubleType
                value = CDbl(excelValue)
                Return True

            Case DbExcelType.StringType
                Dim str As String = CStr(excelValue)
                ' The invariant culture is tried first and treats the comma as a group separator,
                ' so 1,5 reads as 15 before AppCultureInfo is consulted; only text the invariant
                ' culture rejects reaches the second attempt.
                If Double.TryParse(str, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, value) OrElse _
                   Double.TryParse(str, Globalization.NumberStyles.Number, AppCultureInfo, value) _
                Then
                    Return True
                End If

            Case DbExcelType.BooleanType
                ' True becomes 1.0 and False 0.0.
                value = (If(CBool(excelValue), 1, 0))
                Return True
        End Select

        Return False
    End Function

    Public Shared Function TryParseBoolean(ByVal excelValue As Object, ByRef [bool] As Boolean) As Boolean
        ' Each branch that recognises the value falls through to the final Return True;
        ' unrecognised values and other types return False.
        Dim excelType As DbExcelType = GetValueExcelType(excelValue)

        Select Case excelType
            Case DbExcelType.BooleanType
                [bool] = CBool(excelValue)

            Case DbExcelType.IntegerType
                ' Only exactly 1 or 0 is accepted; any other integer, e.g. 2, is rejected rather
                ' than read as true.
                Select Case CInt(excelValue)
                    Case 1
                        [bool] = True
                    Case 0
                        [bool] = False
                    Case Else
                        Return False
                End Select

            Case DbExcelType.DoubleType
                Dim dbl As Double = CDbl(excelValue)
                If dbl = 1.0 Then
                    [bool] = True
                ElseIf dbl = 0.0 Then
                    [bool] = False
                Else
                    Return False
                End If

            Case DbExcelType.StringType
                ' Invariant uppercasing makes the match case-insensitive, so yes, Y and True are
                ' all accepted.
                Select Case CStr(excelValue).ToUpperInvariant()
                    Case "YES", "TRUE", "1", "Y"
                        [bool] = True
                    Case "NO", "FALSE", "0", "N"
                        [bool] = False
                    Case Else
                        Return False
                End Select

            Case Else
                Return False
        End Select

        Return True
    End Function

    Friend Shared Function TryRibbonValueToExcelValue(ByVal ribbonValue As String, ByVal excelType As DbExcelType, ByRef excelValue As Object, ByRef errorMessage As String) As Boolean
        ' Outputs are reset so a failure leaves no stale value; errorMessage is set on every False
        ' path and left Nothing on every True path.
        excelValue = Nothing
        errorMessage = Nothing

        ' Empty ribbon text succeeds with a Nothing value for every target type.
        If String.IsNullOrEmpty(ribbonValue) Then
            Return True
        End If

        Select Case excelType
            Case DbExcelType.StringType
                excelValue = ribbonValue
                Return True

            Case DbExcelType.DoubleType
                Dim d As Double
                ' ribbonValue is a String, so the parse helpers take their StringType branch.
                If Not TryParseDouble(ribbonValue, d) Then
                    errorMessage = "Enter a double value"
                    Return False
                End If
                excelValue = d
                Return True

            Case DbExcelType.IntegerType
                Dim i As Integer
                If Not TryParseInteger(ribbonValue, i) Then
                    errorMessage = "Enter an integer value"
                    Return False
                End If
                excelValue = i
                Return True

            Case DbExcelType.DateTimeType, DbExcelType.DateTimeOffsetType
                Dim dt As Date
                If Not TryParseDateTime(ribbonValue, dt) Then
                    errorMessage = "Enter a datetime value"
                    Return False
                End If
                excelValue = dt
                Return True

            Case DbExcelType.DateType
                Dim dt As Date
                If Not TryParseDateTime(ribbonValue, dt) Then
                    errorMessage = "Enter a date value"
                    Return False
                ElseIf dt.Date <> dt Then
                    errorMessage = "Enter a date value"
                    Return False
                End If
                excelValue = dt
                Return True

            Case DbExcelType.TimeType
                Dim dt As Date
                If Not TryParseDateTime(ribbonValue, dt) Then
                    errorMessage = "Enter a time value"
                    Return False
                ElseIf dt.Date <> Nothing AndAlso dt.Date <> OleMinDate Then
                    errorMessage = "Enter a time value"
                    Return False
                End If
                excelValue = dt
                Return True

            Case DbExcelType.BooleanType
                Dim b As Boolean = False
                If Not TryParseBoolean(ribbonValue, b) Then
                    errorMessage = "Enter a boolean value (0/1, Y/N, Yes/No, True/False)"
                    Return False
                End If
                excelValue = b
                Return True

            Case DbExcelType.GuidType
                Dim guidValue As Guid
                If Not Guid.TryParse(ribbonValue, guidValue) Then
                    errorMessage = "Enter a GUID value"
                    Return False
                End If

                excelValue = guidValue
                Return True

            Case DbExcelType.VariantType
                Dim dt As Date
                ' Text that reads as a number is a number; other text is tried as a date first. The
                ' text is then reparsed as the type detected from the parsed value, so time-only text
                ' ends as TimeType and a midnight date as DateType. GetValueExcelType never returns
                ' VariantType for a Date or Double, so the recursion is one level deep.
                Dim dbl As Double
                Dim isNumber As Boolean = TryParseDouble(ribbonValue, dbl)
                If Not isNumber AndAlso TryParseDateTime(ribbonValue, dt) Then
                    Return TryRibbonValueToExcelValue(ribbonValue, GetValueExcelType(dt), excelValue, errorMessage)
                End If

                If isNumber Then
                    ' For example, 42 parses as Double 42, which classifies as DoubleType, so the
                    ' value is stored as a Double, not an Integer.
                    Return TryRibbonValueToExcelValue(ribbonValue, GetValueExcelType(dbl), excelValue, errorMessage)
                End If

                ' Text that is neither a number nor a date is kept as the string.
                excelValue = ribbonValue
                Return True

            Case DbExcelType.NullType
                ' NullType accepts any text but produces Nothing.
                Return True

            Case DbExcelType.RefCursor
                errorMessage = "Datatype not supported"
                Return False

            Case DbExcelType.ImageType
                errorMessage = "Datatype not supported"
                Return False

            Case DbExcelType.Unknown
                errorMessage = "Datatype is unknown"
                Return False

            Case DbExcelType.NotSupported
                errorMessage = "Datatype not supported"
                Return False

            Case Else
                errorMessage = "Invalid value for datatype"
                Return False
        End Select
    End Function

    Public Shared Function RibbonValueToExcelValue(ByVal ribbonValue As String, ByVal excelType As DbExcelType) As Object
        ' Empty text returns Nothing without calling the Try method.
        If String.IsNullOrEmpty(ribbonValue) Then
            Return Nothing
        End If

        Dim excelValue As Object = Nothing
        Dim errorMessage As String = Nothing

        If TryRibbonValueToExcelValue(ribbonValue, excelType, excelValue, errorMessage) Then
            Return excelValue
        Else
            ' Failures surface as InvalidCastException carrying the Try method's message.
            Throw New InvalidCastException(errorMessage)
        End If
    End Function

    Public Shared Function ExcelValueToRibbonValue(ByVal excelValue As Object) As String
        ' Nothing and NullType both give an empty string.
        If excelValue Is Nothing Then
            Return String.Empty
        End If

        Dim excelType As DbExcelType = GetValueExcelType(excelValue)
        Select Case excelType
            Case DbExcelType.StringType
                Return CStr(excelValue)

            Case DbExcelType.IntegerType
                ' Numbers use ToString with the current culture.
                Return excelValue.ToString()

            Case DbExcelType.DoubleType
                Return excelValue.ToString()

            Case DbExcelType.DateTimeOffsetType
                Return CDate(excelValue).ToString(Globalization.CultureInfo.CurrentCulture)

            Case DbExcelType.DateTimeType
                Return CDate(excelValue).ToString(Globalization.CultureInfo.CurrentCulture)

            Case DbExcelType.DateType
                Return CDate(excelValue).ToShortDateString()

            Case DbExcelType.TimeType
                Dim time As DateTime
                ' TimeType covers both Date and TimeSpan values; TryParseDateTime turns either
                ' into a Date, so the short time string can be taken.
                If TryParseDateTime(excelValue, time) Then
                    Return time.ToShortTimeString()
                End If

            Case DbExcelType.BooleanType
                Return excelValue.ToString()

            Case DbExcelType.GuidType
                Return CType(excelValue, Guid).ToString()

            Case DbExcelType.NullType
                Return String.Empty
        End Select

        ' Reached for Unknown types and any type case that does not return; the message names the
        ' runtime type.
        Throw New InvalidCastException(String.Format(Globalization.CultureInfo.InvariantCulture, "Data type {0} not supported", excelValue.GetType().ToString()))
    End Function

    Public Shared Function SqlValueToExcelValue(ByVal sqlValue As String, ByVal excelType As DbExcelType) As Object
        ' The text is first converted without a target type; only BooleanType gets further
        ' coercion.
        Dim excelValue As Object = SqlValueToExcelValue(sqlValue)

        Select Case excelType
            Case DbExcelType.BooleanType
                Dim b As Boolean
                ' The converted value is a Double, String, Date or Nothing: unquoted 1 gives
                ' Double 1 and True, 'Y' gives True, and NULL or unrecognised text gives False
                ' rather than Nothing.
                If TryParseBoolean(excelValue, b) Then
                    Return b
                Else
                    Return False
                End If
            Case Else
                Return excelValue
        End Select
    End Function

    ''' <summary>
    ''' Convert sqlValue into excelValue (Date, Double or String)
    ''' If the value cannot be converted, original sqlValue is returned (string)
    ''' </summary>
    Public Shared Function SqlValueToExcelValue(ByVal sqlValue As String) As Object
        If String.IsNullOrEmpty(sqlValue) Then
            Return Nothing
        End If

        ' Surrounding whitespace is ignored, and NULL in any letter case means no value.
        sqlValue = sqlValue.Trim

        If String.Equals(sqlValue, "NULL", StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If

        ' String value
        If Not sqlValue.StartsWith("'", StringComparison.Ordinal) AndAlso Not sqlValue.StartsWith("N'", StringComparison.Ordinal) Then
            ' Unquoted text is a number if TryParseDouble accepts it, e.g. 10 gives Double 10.0;
            ' otherwise the trimmed text is returned.
            Dim value As Double
            If TryParseDouble(sqlValue, value) Then
                Return value
            End If

            Return sqlValue
        End If

        ' Check unicode
        If sqlValue.StartsWith("N'", StringComparison.Ordinal) Then
            ' N'...' literals are returned as text after undoubling quotes and are never tried as
            ' dates; the slice drops N' and the closing quote.
            Return (sqlValue.Substring(2, sqlValue.Length - 3).Replace("''", "'"))
        Else
            ' A plain quoted literal loses its outer quotes, and doubled quotes are undoubled
            ' before date layouts are tried, so 'It''s' becomes It's.
            sqlValue = (sqlValue.Substring(1, sqlValue.Length - 2).Replace("''", "'"))
        End If
        Dim dateValue As Date

        ' Date-time layouts are tried before date-only and time-only ones, all in the invariant
        ' culture.
        If DateTime.TryParseExact(sqlValue, {"yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
            Return dateValue
        End If

        If DateTime.TryParseExact(sqlValue, {"yyyyMMdd", "yyyy-MM-dd"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
            Return dateValue
        End If

        If DateTime.TryParseExact(sqlValue, "HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
            Return dateValue
        End If

        ' Format not recognized
        Return sqlValue
    End Function

    ''' <summary>
    ''' Convert cmdValue into value (Date, Double or String)
    ''' If the value cannot be converted, original cmdValue is returned (string)
    ''' </summary>
    Public Shared Function CmdValueToObject(ByVal cmdValue As String) As Object
        If String.IsNullOrEmpty(cmdValue) Then
            Return Nothing
        End If

        cmdValue = cmdValue.Trim

        If String.Equals(cmdValue, "NULL", StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If

        ' Single-quoted and N'-quoted values are handed to SqlValueToExcelValue and follow its
        ' rules.
        If cmdValue.StartsWith("'", StringComparison.Ordinal) OrElse cmdValue.StartsWith("N'", StringComparison.Ordinal) Then
            Return SqlValueToExcelValue(cmdValue)
        End If

        ' Double-quoted text is unwrapped with doubled quotes undoubled; text with only an opening
        ' quote is returned as typed.
        If cmdValue.StartsWith("""", StringComparison.Ordinal) Then
            If cmdValue.EndsWith("""", StringComparison.Ordinal) Then
                Return (cmdValue.Substring(1, cmdValue.Length - 2).Replace("""""", """"))
            Else
                Return cmdValue
            End If
        End If

        Dim dblValue As Double
        ' NumberStyles.Float allows a sign and an exponent but no group separators. So 1,5 fails
        ' the dot-decimal attempt and reads as 1.5 on the comma-decimal one, and 1e3 gives 1000.
        If (Double.TryParse(cmdValue, Globalization.NumberStyles.Float, _
                            New Globalization.NumberFormatInfo() With {.NumberDecimalSeparator = "."}, dblValue) _
         OrElse (Double.TryParse(cmdValue, Globalization.NumberStyles.Float, _
                                 New Globalization.NumberFormatInfo() With {.NumberDecimalSeparator = ","}, dblValue))) _
        Then
            Return dblValue
        End If

        Dim dateValue As Date
        If DateTime.TryParseExact(cmdValue, {"yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
            Return dateValue
        End If

        ' Unlike SqlValueToExcelValue, compact yyyyMMdd alone is not listed; such eight-digit text
        ' has already returned as a Double above.
        If DateTime.TryParseExact(cmdValue, {"yyyy-MM-dd"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
            Return dateValue
        End If

        If DateTime.TryParseExact(cmdValue, "HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
            ' Time-only text is returned as a TimeSpan, not a Date as in SqlValueToExcelValue.
            Return dateValue.TimeOfDay
        End If

        ' Anything unrecognised is returned as the trimmed original text.
        Return cmdValue
    End Function
#End Region

End Class
