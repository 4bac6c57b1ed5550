' Describes one database data type: how its name is printed, how a column of it is selected and
' how its values become SQL literals. The registry builds instances with the Friend constructor or
' GetNotSupported, and copies a shared entry with Clone before changing it. IsReadOnly is derived
' on each read from ExcelType and SqlValueFormat.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data
Imports System.Globalization

Public Class DbDataTypeProperties
    Public Property DataType As String
    Public Property ExcelType As DbExcelType = DbExcelType.Unknown
    Public Property DbType As DbType = DbType.Object
    Public Property DataTypeNameFormat As String
    Public Property SelectFieldFormat As String
    Public Property IsWhereSuitable As Boolean
    Public Property SqlValueFormat As String
    Public Property ToStringFormat As String
    Public Property MaxSelectLength As Integer
    Public Property MaxSelectFieldFormat As String

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            ' True when values of this kind cannot be written back: an unsupported, unknown or
            ' image kind, or no format to build a literal from.
            Return (ExcelType = DbExcelType.NotSupported OrElse ExcelType = DbExcelType.Unknown OrElse ExcelType = DbExcelType.ImageType OrElse String.IsNullOrEmpty(SqlValueFormat))
        End Get
    End Property

    Private Sub New()
    End Sub

    Friend Sub New(dataType As String, excelType As DbExcelType, dbType As DbType, dataTypeNameFormat As String, selectFieldFormat As String, isWhereSuitable As Boolean, sqlValueFormat As String, toStringFormat As String, maxSelectLength As Integer, maxSelectFieldFormat As String)
        Me.DataType = dataType
        Me.ExcelType = excelType
        Me.DbType = dbType
        Me.DataTypeNameFormat = dataTypeNameFormat
        Me.SelectFieldFormat = selectFieldFormat
        Me.IsWhereSuitable = isWhereSuitable
        Me.SqlValueFormat = sqlValueFormat
        Me.ToStringFormat = toStringFormat
        Me.MaxSelectLength = maxSelectLength
        Me.MaxSelectFieldFormat = maxSelectFieldFormat

    End Sub

    Friend Function Clone() As DbDataTypeProperties
        Return New DbDataTypeProperties(DataType, ExcelType, DbType, DataTypeNameFormat, SelectFieldFormat, IsWhereSuitable, SqlValueFormat, ToStringFormat, MaxSelectLength, MaxSelectFieldFormat)
    End Function

    Friend Shared Function GetNotSupported() As DbDataTypeProperties
        ' The private constructor leaves every text property Nothing, so the result is read-only
        ' and formats to Nothing or an empty string.
        Dim result As New DbDataTypeProperties()
        result.ExcelType = DbExcelType.NotSupported
        Return result
    End Function

    Public Function FormatDataType(maxLength As String, precision As String, scale As String) As String
        If String.IsNullOrEmpty(DataType) OrElse String.IsNullOrEmpty(DataTypeNameFormat) Then
            Return Nothing
        End If

        ' Handle DECFLOAT(16) here
        If String.Equals(DataType, "DECFLOAT", StringComparison.OrdinalIgnoreCase) Then
            ' Precision is compared as text, so only the exact string "8" picks DECFLOAT(16);
            ' Nothing, empty or any other text gives DECFLOAT(34).
            If precision = "8" Then
                Return "DECFLOAT(16)"
            Else
                Return "DECFLOAT(34)"
            End If
        End If
        ' DataType, maxLength, precision and scale fill {0} to {3}, and empty arguments leave
        ' brackets that the Replace calls remove. With a format "{0}({1})", type "varchar" and no
        ' length, "varchar()" becomes "varchar".
        Return String.Format(CultureInfo.InvariantCulture, DataTypeNameFormat, DataType, maxLength, precision, scale).Replace("(,)", "").Replace("()", "").Replace("varbinary(-1)", "varbinary(max)")
    End Function

    Public Function FormatSelectField(fieldName As String) As String
        Dim isCasted As Boolean
        Return FormatSelectField(fieldName, isCasted)
    End Function

    Public Function FormatSelectField(fieldName As String, ByRef isCasted As Boolean) As String
        If String.IsNullOrEmpty(fieldName) Then
            Return String.Empty
        End If
        If String.IsNullOrEmpty(SelectFieldFormat) Then
            Return String.Empty
        End If

        ' Any "(" in the format counts as a cast. On empty input isCasted is left as passed in,
        ' and the one-argument overload discards it.
        isCasted = SelectFieldFormat.Contains("(")
        Return String.Format(CultureInfo.InvariantCulture, SelectFieldFormat, fieldName)
    End Function

End Class
