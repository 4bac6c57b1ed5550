' Turns the parameter list of a routine declaration into SQL text: a parenthesized derived table
' of SELECT rows joined by UNION, with one row per parameter and column aliases named like
' INFORMATION_SCHEMA.PARAMETERS. ParamListParser drives the path. ParseParamList splits the list
' on commas that lie outside parentheses, ParseDeclaration turns each piece into a ParameterData,
' and AppendParameter writes each one as a row. GetParameterSectionFromDeclaration is a separate
' entry point that cuts the list text out of a full declaration by matching parentheses.
Imports System.Text

Friend NotInheritable Class DbMySQL
    Private Sub New()
    End Sub
#Region "SQL Server translation"
    ''' <summary>
    ''' Walks the parentheses from the first "(". The depth rises for each "(" met before the next
    ''' ")" and falls for each ")", so lastCloseP ends on the ")" that brings the depth to zero.
    ''' Example: for "f(a INT, b DECIMAL(10,2)) RETURNS INT" the depth goes 1, 2, 1, 0 and the
    ''' section is "a INT, b DECIMAL(10,2)". It returns False at once when either parenthesis is
    ''' missing or the first ")" comes before the first "(".
    ''' </summary>
    Friend Shared Function GetParameterSectionFromDeclaration(s As String, ByRef parameterSection As String) As Boolean
        parameterSection = Nothing
        Dim posStart As Integer = s.IndexOf("("c)
        Dim posEnd As Integer = s.IndexOf(")"c)

        If posStart < 0 OrElse posEnd < 0 OrElse posEnd < posStart Then
            Return False
        End If

        Dim pos As Integer = posStart
        Dim lastCloseP As Integer = -1
        Dim levelP As Integer = 1

        posStart = s.IndexOf("("c, posStart + 1)
        While levelP > 0 AndAlso posEnd >= 0
            If posStart < 0 AndAlso posEnd < 0 Then
                Exit While
            End If
            If posStart < 0 Then
                levelP -= 1
                lastCloseP = posEnd
                posEnd = s.IndexOf(")"c, posEnd + 1)
            Else
                If posEnd < 0 Then
                    Exit While
                End If
                If posEnd < posStart Then
                    levelP -= 1
                    lastCloseP = posEnd
                    posEnd = s.IndexOf(")"c, posEnd + 1)
                Else
                    levelP += 1
                    posStart = s.IndexOf("("c, posStart + 1)
                End If
            End If
        End While
        If lastCloseP < 0 Then
            Return False
        End If
        ' The section is assigned even when the parentheses never balance, so on a False result
        ' the caller still gets the text up to the last ")" seen; for "f((a)" that is "(a".
        parameterSection = s.Substring(pos + 1, lastCloseP - pos - 1)

        If levelP > 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads one declaration from the right: an optional "(…)" size, then the last word as the
    ''' type, then an optional mode word before the name. Example: "INOUT `qty` DECIMAL(10,2)" gives
    ''' precision "10", scale "2", no length, type "DECIMAL", mode "INOUT" and name "qty", while "n
    ''' INT" gives mode "IN".
    ''' </summary>
    Private Shared Function ParseDeclaration(s As String, ordinalPosition As Integer) As ParameterData
        Dim pd As New ParameterData()
        pd.ORDINAL_POSITION = ordinalPosition
        Dim pos As Integer = s.IndexOf("("c)
        If pos > 0 Then
            pd.CHARACTER_MAXIMUM_LENGTH = s.Substring(pos + 1, s.IndexOf(")"c) - pos - 1)
            s = s.Substring(0, pos).Trim()
            ' A comma inside the size means precision and scale, so the length is cleared.
            If pd.CHARACTER_MAXIMUM_LENGTH.IndexOf(","c) > 0 Then
                pd.NUMERIC_SCALE = pd.CHARACTER_MAXIMUM_LENGTH.Substring(pd.CHARACTER_MAXIMUM_LENGTH.IndexOf(","c) + 1)
                pd.NUMERIC_PRECISION = pd.CHARACTER_MAXIMUM_LENGTH.Substring(0, pd.CHARACTER_MAXIMUM_LENGTH.IndexOf(","c))
                pd.CHARACTER_MAXIMUM_LENGTH = Nothing
            End If
        End If
        pos = s.LastIndexOf(" "c)
        pd.DATA_TYPE = s.Substring(pos + 1)
        s = s.Substring(0, pos).Trim()
        pos = s.IndexOf(" "c)
        If pos >= 0 Then
            pd.PARAMETER_NAME = s.Substring(pos + 1).Trim()
            pd.PARAMETER_MODE = s.Substring(0, pos) ' as SQL
        Else
            'No OUT/INOUT parameters in Function-context
            pd.PARAMETER_NAME = s
            pd.PARAMETER_MODE = "IN"
        End If
        pd.PARAMETER_NAME = pd.PARAMETER_NAME.Replace("`", "")
        Return pd
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a '…' SQL literal; a Nothing value stays
    ''' Nothing, which AppendFormat writes as empty text.
    ''' </summary>
    Private Shared Function QuoteText(value As String) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Return value.Replace("'", "''")
    End Function

    Private Shared Sub AppendParameter(sb As StringBuilder, schema As String, name As String, parameter As ParameterData)
        ' The parameter with ordinal 1 opens the derived table and each later one adds a UNION
        ' row, so rows must arrive in order starting at 1, as ParseParamList numbers them.
        sb.Append(If(parameter.ORDINAL_POSITION = 1, "(SELECT" & vbCrLf, "UNION SELECT"))
        sb.AppendFormat(" '{0}' AS SPECIFIC_SCHEMA", QuoteText(schema))
        sb.AppendFormat(", '{0}' AS SPECIFIC_NAME", QuoteText(name))
        sb.AppendFormat(", {0} AS ORDINAL_POSITION", parameter.ORDINAL_POSITION)
        sb.AppendFormat(", '{0}' AS PARAMETER_MODE", QuoteText(parameter.PARAMETER_MODE))
        sb.AppendFormat(", '{0}' AS PARAMETER_NAME", QuoteText(parameter.PARAMETER_NAME))
        sb.AppendFormat(", '{0}' AS DATA_TYPE", QuoteText(parameter.DATA_TYPE))
        ' Size fields are written unquoted as numbers, or as SQL NULL when empty.
        sb.AppendFormat(", {0} AS CHARACTER_MAXIMUM_LENGTH", If(String.IsNullOrEmpty(parameter.CHARACTER_MAXIMUM_LENGTH), "NULL", parameter.CHARACTER_MAXIMUM_LENGTH))
        sb.AppendFormat(", {0} AS NUMERIC_PRECISION", If(String.IsNullOrEmpty(parameter.NUMERIC_PRECISION), "NULL", parameter.NUMERIC_PRECISION))
        sb.AppendFormat(", {0} AS NUMERIC_SCALE", If(String.IsNullOrEmpty(parameter.NUMERIC_SCALE), "NULL", parameter.NUMERIC_SCALE))
        sb.AppendLine()
    End Sub

    Friend Shared Function ParamListParser(schema As String, name As String, paramList As String) As String
        Dim parameters As IList(Of ParameterData) = ParseParamList(paramList)
        Dim sb As New StringBuilder()
        For Each pd As ParameterData In parameters
            AppendParameter(sb, schema, name, pd)
        Next pd
        ' Closes the parenthesis opened by the first row; an empty or blank parameter list yields
        ' an empty string.
        If sb.Length > 0 Then
            sb.Append(")")
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Splits on commas while tracking only the next "(" and ")" ahead, so a size like (10,2) stays
    ''' in one piece. Example: for "a INT, b DECIMAL(10,2)" the first comma comes before "(" and
    ''' splits off "a INT". The comma inside the parentheses is skipped, and the tail gives "b
    ''' DECIMAL(10,2)". Ordinals count from 1 in list order.
    ''' </summary>
    Friend Shared Function ParseParamList(paramList As String) As IList(Of ParameterData)
        Dim pdList As New List(Of ParameterData)()
        ' Line ends and tabs become spaces so declarations can be split into words on spaces.
        Dim pr As String = paramList.Trim().Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ")
        Dim posStart As Integer = 0
        Dim posP As Integer = pr.IndexOf("("c)
        Dim posCloseP As Integer = pr.IndexOf(")"c)
        Dim posComa As Integer = pr.IndexOf(","c)
        While posComa > 0
            ' The comma lies past the next "(" and ")", so it separates declarations; both markers
            ' are then searched again after the following comma.
            If posComa > posP AndAlso posComa > posCloseP Then
                pdList.Add(ParseDeclaration(pr.Substring(posStart, posComa - posStart).Trim(), pdList.Count + 1))
                posStart = posComa + 1
                posComa = pr.IndexOf(","c, posComa + 1)
                posP = pr.IndexOf("("c, posComa + 1)
                posCloseP = pr.IndexOf(")"c, posComa + 1)
            Else
                ' The comma sits inside a size, so the search jumps to the first comma after the
                ' ")".
                If posComa > posP AndAlso posComa < posCloseP Then
                    posComa = pr.IndexOf(","c, posCloseP + 1)
                Else
                    ' The comma comes before the next "(", so it separates declarations and the
                    ' markers still point ahead.
                    pdList.Add(ParseDeclaration(pr.Substring(posStart, posComa - posStart).Trim(), pdList.Count + 1))
                    posStart = posComa + 1
                    posComa = pr.IndexOf(","c, posComa + 1)
                End If
            End If
        End While
        ' Whatever follows the last splitting comma is the final declaration.
        If posStart < pr.Length Then
            pdList.Add(ParseDeclaration(pr.Substring(posStart).Trim(), pdList.Count + 1))
        End If
        Return pdList
    End Function

    ''' <summary>
    ''' Holds one parameter's values under the output column names; the size fields stay strings so
    ''' they are copied into the SQL text as written.
    ''' </summary>
    Friend Structure ParameterData
        Friend PARAMETER_NAME As String
        Friend ORDINAL_POSITION As Integer
        Friend PARAMETER_MODE As String
        Friend DATA_TYPE As String
        Friend CHARACTER_MAXIMUM_LENGTH As String
        Friend NUMERIC_PRECISION As String
        Friend NUMERIC_SCALE As String
    End Structure
#End Region 'SQL Server translation
End Class
