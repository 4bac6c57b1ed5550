' Collects rows of table data for one parameterised statement and replays them either as bound
' parameters or as literal SQL text. Callers set SqlCommandFormat with numbered placeholders such
' as {0}, register one parameter per placeholder with AddParameter, then append rows with AddData.
' PrepareCommand creates @P0, @P1 and so on once on a DbCommand, and SetValues fills them for each
' row. GetSqlCommand instead formats a row into a complete statement. Parameter i always maps to
' placeholder {i}, to @Pi and to the first index of the data buffer.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public Class DbBatchCommand
    Private _Server As DbServer
    Private _CommandTextFormat As String
    Private _SqlCommandFormat As String
    Private _Parameters As List(Of BatchCommandParameter) = New List(Of BatchCommandParameter)()
    ''' <summary>
    ''' Buffer indexed as (parameter, row). Rows are the last dimension because ReDim Preserve can
    ''' only resize the last dimension of a multidimensional array.
    ''' </summary>
    Private _Data As Object(,)
    ''' <summary>
    ''' Number of allocated row slots. The constructor sets it, and AddData grows it in steps of
    ''' 100.
    ''' </summary>
    Private _Capacity As Integer = 0
    Private _RowCount As Integer = 0

    Public ReadOnly Property Server As DbServer
        Get
            Return _Server
        End Get
    End Property

    Public ReadOnly Property CommandTextFormat As String
        Get
            Return _CommandTextFormat
        End Get
    End Property

    Public Property SqlCommandFormat As String
        Get
            Return _SqlCommandFormat
        End Get
        Set(value As String)
            _SqlCommandFormat = value
            ' Keeps the parameter text in step with the format, so "WHERE id = {0}" becomes "WHERE
            ' id = @P0".
            _CommandTextFormat = GetCommandTextFromSqlCommand(value)
        End Set
    End Property

    Friend ReadOnly Property Parameters As IList(Of BatchCommandParameter)
        Get
            Return _Parameters
        End Get
    End Property

    Public ReadOnly Property RowCount As Integer
        Get
            Return _RowCount
        End Get
    End Property

    Public Sub New(server As DbServer, capacity As Integer)
        _Server = server
        _Capacity = capacity
    End Sub

    Public Sub AddParameter(parameterName As String, dataTypeProperties As DbDataTypeProperties, tableColumn As Integer)
        Dim batchParameter As BatchCommandParameter = New BatchCommandParameter()
        batchParameter.ParameterName = parameterName
        batchParameter.DataTypeProperties = dataTypeProperties
        batchParameter.TableColumn = tableColumn
        _Parameters.Add(batchParameter)
    End Sub

    Public Sub AddData(tableData As Object(,), tableRow As Integer)
        If tableData Is Nothing Then
            Exit Sub
        End If

        If _RowCount = 0 Then
            ' The buffer is sized when the first row arrives, with one slot per parameter known at
            ' that moment, so every AddParameter call has to come before the first AddData.
            ReDim _Data(_Parameters.Count - 1, _Capacity - 1)
        Else
            ' Grows when the next row would reach the last slot. With capacity 10, adding the
            ' tenth row (RowCount 9) gives 9 + 1 >= 10, so capacity becomes 110.
            If _RowCount + 1 >= _Capacity Then
                _Capacity += 100
                ReDim Preserve _Data(_Parameters.Count - 1, _Capacity - 1)
            End If
        End If

        Dim i As Integer
        For i = 0 To _Parameters.Count - 1
            ' Copies only the columns the parameters name, in parameter order. tableRow indexes
            ' the first dimension of the source table.
            _Data(i, _RowCount) = tableData(tableRow, _Parameters(i).TableColumn)
        Next i

        _RowCount += 1
    End Sub

    Public Sub PrepareCommand(command As DbCommand)
        If command Is Nothing Then
            Exit Sub
        End If

        Dim parameter As DbParameter

        ' Clearing first lets the same command be prepared again. Parameter i is named @Pi to
        ' match the placeholders made from SqlCommandFormat.
        command.Parameters.Clear()
        command.CommandText = CommandTextFormat
        For i = 0 To Parameters.Count - 1
            parameter = command.CreateParameter()
            parameter.ParameterName = String.Format(CultureInfo.InvariantCulture,
                                                         "@P{0}", i)
            parameter.DbType = Parameters(i).DataTypeProperties.DbType
            parameter.Direction = ParameterDirection.Input
            command.Parameters.Add(parameter)
        Next i

    End Sub

    ''' <summary>
    ''' Values are assigned by position, so PrepareCommand must already have run on this command.
    ''' Rows outside 0 to RowCount - 1 are ignored without error.
    ''' </summary>
    Public Sub SetValues(command As DbCommand, row As Integer)
        If command Is Nothing Then
            Exit Sub
        End If

        If row < 0 Then
            Exit Sub
        End If

        If row > _RowCount - 1 Then
            Exit Sub
        End If

        For i = 0 To _Parameters.Count - 1
            command.Parameters(i).Value = _Data(i, row)
        Next i

    End Sub

    Public Function GetSqlCommand(row As Integer) As String
        If row < 0 Then
            Return Nothing
        End If

        If row > _Capacity - 1 Then
            Return Nothing
        End If

        Dim values = New List(Of String)()
        Dim sqlValue As String
        Dim dataValue As Object
        For i = 0 To _Parameters.Count - 1
            dataValue = _Data(i, row)
            ' The server's data type rules render each value as SQL literal text before it is
            ' substituted into the numbered format.
            sqlValue = _Server.DataTypes.ExcelValueToSqlValue(dataValue, _Parameters(i).DataTypeProperties)
            values.Add(sqlValue)
        Next i

        Return String.Format(CultureInfo.InvariantCulture, _SqlCommandFormat, values.ToArray())
    End Function

    Friend Shared Function GetCommandTextFromSqlCommand(sqlCommand As String) As String
        If String.IsNullOrEmpty(sqlCommand) Then
            Return sqlCommand
        End If

        ' {0} -> @P0
        Return Regex.Replace(sqlCommand, "{(\d+)}", "@P$1", RegexOptions.Singleline)
    End Function

    Friend Shared Function GetSqlCommandFromCommandText(command As String) As String
        If String.IsNullOrEmpty(command) Then
            Return command
        End If

        ' ? -> {0}
        Dim parts As String() = command.Split(New Char() {"?"c})
        Dim format As StringBuilder = New StringBuilder()
        format.Append(parts(0))
        Dim i As Integer
        ' Split gives one more part than there are question marks, so the k-th question mark
        ' becomes {k-1}. For example, "a=? AND b=?" splits into "a=", " AND b=" and "", which
        ' gives "a={0} AND b={1}".
        For i = 1 To parts.Length - 1
            format.AppendFormat("{{{0}}}", i - 1)
            format.Append(parts(i))
        Next i

        Return format.ToString()
    End Function

    ''' <summary>
    ''' Links one statement parameter to its data type and to the source table column it reads.
    ''' </summary>
    Friend Class BatchCommandParameter
        Public Property ParameterName As String

        Public Property DataTypeProperties As DbDataTypeProperties

        Public Property TableColumn As Integer

        Public Sub New()
        End Sub

    End Class

End Class
