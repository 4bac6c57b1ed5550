' Pulls facts out of raw SQL command text with keyword and character searches instead of a
' grammar. It finds the object a command targets, its kind (procedure, function or view), whether
' it is plain DML or SELECT, the literal arguments it passes and its SELECT column list, and it
' rewrites "= NULL" comparisons. ExtractQueryValues picks one of the private argument parsers by
' the command's leading keyword; these share the ParseState enum, handle doubled quotes inside
' literals and add entries to a dictionary the caller owns. ExtractParameters and
' ExtractParameterValues work as a pair on a template whose placeholders are found by a
' caller-supplied regex with the name in group 1: the first lists names and defaults, the second
' aligns a concrete command against the template to recover each placeholder's value.
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class DbSqlParser
	' **********************************************************************
	'   Private section    
	' **********************************************************************
	Private Enum ParseState
		''' <summary>
		''' Parser states: Name while reading a parameter name, Value while reading its value, Comma
		''' just after a separator in a positional list, EndValue after a quoted value has been
		''' stored and until the next comma.
		''' </summary>
		Name = 1
		Value = 2
		Comma = 3
		EndValue = 4
	End Enum

	''' <summary>
	''' Characters CalculateBrackets looks for; the closing ")" and "]" are listed so it also sees
	''' where groups end.
	''' </summary>
	Private Shared BracketChars As Char() = New Char() {""""c, "'"c, "`"c, "("c, ")"c, "["c, "]"c}

	''' <summary>
	''' Private so the class is only used through its shared members.
	''' </summary>
	Private Sub New()
	End Sub

	' **********************************************************************
	'   Public section    
	' **********************************************************************
	Public Shared Function GetQueryObjectFromCommandText(ByVal commandText As String) As String
		' Null or empty text has no object name.
		If String.IsNullOrEmpty(commandText) Then
			Return Nothing
		End If

		' nettoyer le sqlcommand
		Dim result As String = commandText.Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ").Trim()

		' A single token is taken as the object name itself, cut before a "/" that is not its
		' first character, so "orders/2" gives "orders".
		If result.IndexOf(" ", StringComparison.Ordinal) < 0 Then
			If result.IndexOf("/", StringComparison.Ordinal) > 0 Then
				Return result.Substring(0, result.IndexOf("/", StringComparison.Ordinal))
			Else
				Return result
			End If
		End If

		result = result.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbCr, " ")

		' tester les cas particulier
		If result.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) _
				AndAlso result.IndexOf(" SYS.DUAL", StringComparison.OrdinalIgnoreCase) < 0 _
				AndAlso result.IndexOf(" DUAL", StringComparison.OrdinalIgnoreCase) < 0 _
				AndAlso result.IndexOf(" SYSIBM.SYSDUMMY1", StringComparison.OrdinalIgnoreCase) < 0 Then
			' extraire le nom de la view à partir du select
			If result.IndexOf(" GROUP BY ", StringComparison.OrdinalIgnoreCase) > 0 _
					OrElse result.IndexOf(" JOIN ", StringComparison.OrdinalIgnoreCase) > 0 _
					OrElse result.IndexOf(" UNION ", StringComparison.OrdinalIgnoreCase) > 0 _
					OrElse result.IndexOf(" DISTINCT ", StringComparison.OrdinalIgnoreCase) > 0 Then
				' gestion des cas particuliers plus loin
				Return Nothing
			End If
			' la view est dans la partie FROM
			If result.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) > 0 Then
				' The 6 skips " FROM ": "SELECT * FROM dbo.Orders o WHERE id = 1" leaves
				' "dbo.Orders o WHERE id = 1", then "dbo.Orders o" after the WHERE cut.
				result = result.Substring(result.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) + 6).TrimStart()
				' WHERE is checked first, so a command with both loses everything from WHERE on,
				' ORDER BY included.
				If result.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase) > 0 Then
					result = result.Substring(0, result.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase)).TrimEnd()
				ElseIf result.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase) > 0 Then
					result = result.Substring(0, result.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase)).TrimEnd()
				End If
				' la virgule dans les objets from n'est pas courante
				If result.IndexOf(","c) > 0 Then
					' A comma left here means several FROM sources, so no single object is named.
					Return Nothing
				End If
			Else
				' retour en erreur  
				Return Nothing
			End If

			' traiter le cas des alias
			If result.IndexOf(" AS ", StringComparison.OrdinalIgnoreCase) > 0 Then
				' Drops everything from the first " AS " in any case, so "Orders AS o" becomes
				' "Orders".
				result = result.Substring(0, result.IndexOf(" AS ", StringComparison.OrdinalIgnoreCase)).TrimEnd()
			End If

			' This drops an alias written without AS, as long as the last space is not inside
			' brackets or quotes. "dbo.Orders o" becomes "dbo.Orders".
			If result.LastIndexOf(" "c) > result.LastIndexOfAny({"]"c, """"c, "`"c}) Then
				result = result.Substring(0, result.LastIndexOf(" "c)).TrimEnd()
			End If
			' Traiter le cas au niveau des ; en fin de select  
			If result.IndexOf(";"c) > 0 Then
				' Runs after the alias steps, so "SELECT * FROM t;" gives "t" here.
				result = result.Substring(0, result.IndexOf(";"c)).TrimEnd()
			End If
		ElseIf result.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase) Then
			' Drops the EXEC or EXECUTE keyword; what follows starts with the procedure name.
			result = result.Substring(result.IndexOf(" "c) + 1).TrimStart()
			Dim idx As Integer = result.IndexOf(" "c)
			' A first space inside square brackets does not end the name: "[My Proc] 1" is cut at
			' the space after "]", giving "[My Proc]", which ends as "My Proc" once brackets are
			' removed below.
			If result.IndexOf("["c) < idx AndAlso result.IndexOf("]"c) > idx Then
				idx = result.IndexOf(" "c, result.IndexOf("]"c))
			End If

			If idx > 0 Then
				result = result.Substring(0, idx)
			End If
			' traitement du bloc d'instruction anonyme en pur PL/SQL    
		ElseIf result.StartsWith("BEGIN ", StringComparison.OrdinalIgnoreCase) Then
			' Anonymous block: "BEGIN pkg.run(:a); END;" gives "pkg.run"; without a "(" the text
			' is cut before the first "END" found anywhere, in any case.
			result = result.Substring(result.IndexOf(" "c) + 1).TrimStart()
			If result.IndexOf("("c) > 0 Then
				result = result.Substring(0, result.IndexOf("("c)).TrimEnd()
			ElseIf result.IndexOf("END", StringComparison.OrdinalIgnoreCase) >= 0 Then
				result = result.Substring(0, result.IndexOf("END", StringComparison.OrdinalIgnoreCase)).TrimEnd()
			End If
		ElseIf result.StartsWith("CALL", StringComparison.OrdinalIgnoreCase) Then
			' "CALL proc(1)" gives "proc"; without parentheses a trailing ";" is cut instead.
			result = result.Substring(result.IndexOf(" "c) + 1).TrimStart()
			If result.IndexOf("("c) > 0 Then
				result = result.Substring(0, result.IndexOf("("c)).TrimEnd()
			ElseIf result.IndexOf(";"c) > 0 Then
				result = result.Substring(0, result.IndexOf(";"c)).TrimEnd()
			End If
		ElseIf result.StartsWith("{CALL", StringComparison.OrdinalIgnoreCase) Then
			' appel de SP ODBC                                                                        
			result = result.Substring(result.IndexOf(" "c) + 1).TrimStart()
			' ODBC escape syntax: "{CALL sch.proc(?, ?)}" gives "sch.proc"; without parentheses
			' the closing "}" is cut.
			If result.IndexOf("("c) > 0 Then
				result = result.Substring(0, result.IndexOf("("c)).TrimEnd()
			ElseIf result.IndexOf("}"c) > 0 Then
				result = result.Substring(0, result.IndexOf("}"c)).TrimEnd()
			End If
			' gestion des select from DUAL
		ElseIf result.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) _
				AndAlso (result.IndexOf(" SYS.DUAL", StringComparison.OrdinalIgnoreCase) > 0 OrElse _
						 result.IndexOf(" DUAL", StringComparison.OrdinalIgnoreCase) > 0 OrElse _
						 result.IndexOf(" SYSIBM.SYSDUMMY1", StringComparison.OrdinalIgnoreCase) > 0) Then
			' tester que le select ne retourne pas un nom de table ou de view mais est bien un select de function
			If result.IndexOf(" GROUP BY ", StringComparison.OrdinalIgnoreCase) > 0 _
					OrElse result.IndexOf(" JOIN ", StringComparison.OrdinalIgnoreCase) > 0 _
					OrElse result.IndexOf(" DISTINCT ", StringComparison.OrdinalIgnoreCase) > 0 _
					OrElse result.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) < 0 Then
				' valeur retournée invalide
				Return Nothing
			Else
				result = result.Substring(result.IndexOf(" "c) + 1).TrimStart()
				result = result.Substring(0, result.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase)).TrimEnd()
				' The select list must be a single call ending in ")", such as "pkg.fn(1, 2)".
				If result.IndexOf("("c) < 0 OrElse Not result.EndsWith(")", StringComparison.Ordinal) Then
					Return Nothing
				End If
				' c'est forcement une fonction            
				result = result.Substring(0, result.IndexOf("("c)).TrimEnd()
				' Returned at once, so "SELECT pkg.fn(1) FROM DUAL" gives "pkg.fn" with its
				' qualifier and any brackets left in place.
				Return result
			End If
		End If

		' The first part is dropped only when there are two or more dots: "db.dbo.Orders" gives
		' "dbo.Orders", while "dbo.Orders" and "Orders" (both searches -1) stay whole.
		If result.IndexOf("."c) <> result.LastIndexOf("."c) Then
			'  table qualifiée par owner                                                              
			result = result.Substring(result.IndexOf("."c) + 1)
		End If
		' Quote and bracket characters are removed everywhere and spaces kept, so "[dbo].[Order
		' Lines]" gives "dbo.Order Lines".
		Return result.Replace("[", "").Replace("]", "").Replace("""", "").Replace("`", "")
		' supprimer les caractères tableau. l'objet peut contenir un espace    
	End Function

	''' <summary>
	''' Classifies command text by its leading keyword, returning Nothing for null or empty text and
	''' "VIEW" for anything not matched, INSERT and UPDATE included.
	''' </summary>
	Public Shared Function GetObjectTypeFromCommandText(ByVal commandText As String) As String
		If String.IsNullOrEmpty(commandText) Then
			Return Nothing
		End If

		' nettoyer le sqlcommand
		Dim result As String = commandText.Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ").Trim()
		' These prefixes need no following space, so EXEC also covers EXECUTE.
		If result.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase) Then
			Return "PROCEDURE"
		ElseIf result.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) Then
			Return "PROCEDURE"
		ElseIf result.StartsWith("CALL", StringComparison.OrdinalIgnoreCase) Then
			Return "PROCEDURE"
		ElseIf result.StartsWith("{CALL", StringComparison.OrdinalIgnoreCase) Then
			Return "PROCEDURE"
		ElseIf result.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) _
						AndAlso (result.IndexOf(" SYS.DUAL", StringComparison.OrdinalIgnoreCase) > 0 OrElse _
								 result.IndexOf(" DUAL", StringComparison.OrdinalIgnoreCase) > 0 OrElse _
								 result.IndexOf(" SYSIBM.SYSDUMMY1", StringComparison.OrdinalIgnoreCase) > 0) _
						AndAlso result.IndexOf("("c) > 0 AndAlso result.IndexOf(")"c) > 0 Then
			' A SELECT against a dummy table counts as a function call only when the text holds
			' both "(" and ")", anywhere.
			Return "FUNCTION"
		End If
		Return "VIEW"
	End Function

	' detect if command code is classic SQL
	Public Shared Function IsSqlCode(ByVal commandText As String) As Boolean
		If String.IsNullOrEmpty(commandText) Then
			Return False
		End If

		' Padding with spaces lets the " keyword " searches match at the very start or end;
		' keywords must be bounded by spaces, so "values(" or "select*" do not count.
		Dim cm As String = " " & commandText.Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ") & " "
		' Each statement kind needs its companion keyword, in any case: INSERT with VALUES, UPDATE
		' with SET and WHERE, DELETE with WHERE, SELECT with FROM; "INSERT INTO t SELECT a FROM b"
		' passes through the SELECT test.
		If cm.IndexOf(" insert ", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso cm.IndexOf(" values ", StringComparison.OrdinalIgnoreCase) >= 0 Then
			Return True
		ElseIf cm.IndexOf(" update ", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso cm.IndexOf(" set ", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso cm.IndexOf(" where ", StringComparison.OrdinalIgnoreCase) >= 0 Then
			Return True
		ElseIf cm.IndexOf(" delete ", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso cm.IndexOf(" where ", StringComparison.OrdinalIgnoreCase) >= 0 Then
			Return True
		ElseIf cm.IndexOf(" select ", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso cm.IndexOf(" from ", StringComparison.OrdinalIgnoreCase) >= 0 Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Rewrites "= NULL" comparisons as "IS NULL" while keeping assignments after SET; text without
	''' a match is returned as given, null and empty included.
	''' </summary>
	Friend Shared Function ReplaceSqlIsNull(ByVal command As String) As String
		If String.IsNullOrEmpty(command) Then
			Return command
		End If

		' Ordinal search, so only uppercase "= NULL" with exactly one space matches; "=NULL" or "=
		' null" are left alone.
		Dim index As Integer = command.IndexOf("= NULL", StringComparison.Ordinal)
		If index < 0 Then
			Return command
		End If

		Dim startIndex As Integer = 0
		Dim sb As New StringBuilder()
		Dim replace As Boolean
		While index >= 0
			sb.Append(command.Substring(startIndex, index - startIndex))
			' The searches go backwards from the match. "= NULL" is kept only when the word SET
			' comes before it with no WHERE, FROM or SELECT in between, which is an assignment.
			' "UPDATE t SET a = NULL WHERE b = NULL" becomes "UPDATE t SET a = NULL WHERE b IS
			' NULL".
			Dim setMatch As Match = Regex.Match(command.Substring(0, index), "\bSET\b", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
			Dim i As Integer = If(setMatch.Success, setMatch.Index, -1)
			replace = (i >= 0)
			If replace Then
				For Each keyword As String In New String() {"WHERE", "FROM", "SELECT"}
					' LastIndexOf searches backwards from the match as a plain substring in any
					' case, so one of these words anywhere after the SET makes the match a
					' comparison.
					If command.LastIndexOf(keyword, index, StringComparison.OrdinalIgnoreCase) > i Then
						replace = False
						Exit For
					End If
				Next
			End If
			If replace Then
				sb.Append("= NULL")
			Else
				sb.Append("IS NULL")
			End If
			' Resumes right after the six-character match.
			startIndex = index + "= NULL".Length
			index = command.IndexOf("= NULL", startIndex, StringComparison.Ordinal)
		End While

		If startIndex < command.Length Then
			sb.Append(command.Substring(startIndex))
		End If
		Return sb.ToString()
	End Function

	' ******************************************************************** 
	'  ExtractQueryValues                                                  
	' *********************************************************************
	Private Shared Sub ParsePositionParameters(ByVal s As String, ByVal values As IDictionary(Of String, String))
		' Positional arguments get keys "1", "2", ... in order, so "1, 'a,b', 3" yields 1="1",
		' 2="'a,b'", 3="3"; quoted values keep their quotes.
		Dim count As Integer = 1
		Dim start As Integer = 0
		Dim state As ParseState = ParseState.Comma
		Dim string_flag As Boolean = False
		' The extra comma ends the last value and gives the lookahead s(i + 1) after a closing
		' quote a character to read.
		s += ","
		For i As Integer = 0 To s.Length - 1
			Select Case s(i)
				Case "'"c
					If Not string_flag Then
						string_flag = True
						' Commas inside a quoted value are ignored because state stays Value until
						' the closing quote.
						state = ParseState.Value
					Else
						' peux etre un doubleon dans la chaine; 
						If s((i + 1)) = "'"c Then
							' le i + 1 sera ou est à ' quitter la boucle for
							i += 1
						Else
							' recuperer la valeur 
							Dim Value As String = s.Substring(start, i - start + 1).TrimStart()
							' Add is used rather than the indexer, so with a standard Dictionary a
							' key already present makes it throw ArgumentException.
							values.Add(count.ToString("G", CultureInfo.InvariantCulture), Value)
							count += 1
							state = ParseState.EndValue
							string_flag = False
						End If
					End If
				Case ","c
					' After a quoted value the comma only moves start past itself; the value was
					' already stored.
					If state = ParseState.EndValue Then
						start = i + 1
						state = ParseState.Comma
					ElseIf state = ParseState.Comma Then
						' An unquoted value is the trimmed text since the last comma; an empty
						' slot such as ",," stores an empty string.
						Dim Value As String = s.Substring(start, i - start).Trim
						values.Add(count.ToString("G", CultureInfo.InvariantCulture), Value)
						count += 1
						start = i + 1
						state = ParseState.Comma
						string_flag = False
					End If
			End Select
		Next i
	End Sub

	Private Shared Sub ParseSqlServerNamedParameters(ByVal s As String, ByVal values As IDictionary(Of String, String))
		Dim name As String = Nothing
		Dim start As Integer = 0
		Dim state As ParseState = ParseState.Name
		Dim string_flag As Boolean = False
		s += ","
		For i As Integer = 1 To s.Length - 1
			Select Case s(i)
				Case "'"c
					If Not string_flag Then
						string_flag = True
					Else
						' peux etre un doubleon dans la chaine; 
						If s((i + 1)) = "'"c Then
							i += 1
						Else
							' recuperer la valeur 
							Dim Value As String = s.Substring(start, i - start + 1).TrimStart()
							values.Add(name, Value)
							state = ParseState.EndValue
							string_flag = False
						End If
					End If
				Case ","c
					If state = ParseState.EndValue Then
						state = ParseState.Name
						start = i + 1
					ElseIf Not string_flag Then
						If state = ParseState.Value Then
							Dim Value As String = s.Substring(start, i - start).Trim
							values.Add(name, Value)
							state = ParseState.Name
							start = i + 1
							string_flag = False
						End If
					End If
				Case "="c
					If state = ParseState.Name Then
						' The name is the trimmed text since the last separator, without "@";
						' later "=" signs inside the value are ignored because state is no longer
						' Name.
						name = s.Substring(start, i - start).Trim.Replace("@", "")
						state = ParseState.Value
						string_flag = False
						start = i + 1
					End If
			End Select
		Next
	End Sub

	''' <summary>
	''' Handles EXEC commands: skips the keyword and the procedure name, then reads named arguments
	''' when the first starts with "@", positional ones otherwise.
	''' </summary>
	Private Shared Sub ParseSqlServerCommandText(ByVal s As String, ByVal values As IDictionary(Of String, String))
		' A trailing ";" would otherwise become part of the last value.
		If s.EndsWith(";", StringComparison.Ordinal) Then
			s = s.Substring(0, s.Length - 1).TrimEnd()
		End If

		Dim i As Integer = s.IndexOf(" "c)
		If i < 0 Then
			' cas ou seul le nom de la procedure est present sans parametre
			Return
		End If
		s = s.Substring(i + 1).TrimStart()

		i = s.IndexOf(" "c)
		If i < 0 Then
			' cas ou seul le nom de la procedure est present sans parametre
			Return
		End If
		' A space inside square brackets does not end the procedure name: for "[My Proc] 1, 2" the
		' arguments start at "1, 2".
		If s.IndexOf("["c) < i AndAlso s.IndexOf("]"c) > i Then
			i = s.IndexOf(" "c, s.IndexOf("]"c))
		End If
		s = s.Substring(i + 1).TrimStart()

		' cas ou seul le nom de la procedure est présent sans paramètre
		If s.Length = 0 Then
			Return

		ElseIf s(0) = "@"c Then
			' gérer le mode parametre nommé  
			ParseSqlServerNamedParameters(s, values)

		Else
			' parametres en position
			ParsePositionParameters(s, values)
		End If
	End Sub

	''' <summary>
	''' Parses "a =&gt; 1, b =&gt; 'x'" into a="1", b="'x'"; names are kept as written apart from
	''' trimming.
	''' </summary>
	Private Shared Sub ParseOracleNamedParameters(ByVal s As String, ByVal values As IDictionary(Of String, String))
		Dim name As String = Nothing
		Dim start As Integer = 0
		Dim state As ParseState = ParseState.Name
		Dim string_flag As Boolean = False
		s += ","
		For i As Integer = 1 To s.Length - 1
			Select Case s(i)
				Case "'"c
					If Not string_flag Then
						string_flag = True
					Else
						' peux etre un doubleon dans la chaine; 
						If s((i + 1)) = "'"c Then
							i += 1
						Else
							' recuperer la valeur      
							Dim Value As String = s.Substring(start, i - start + 1).TrimStart()
							values.Add(name, Value)
							state = ParseState.EndValue
							string_flag = False
						End If
					End If
				Case ","c
					If state = ParseState.EndValue Then
						state = ParseState.Name
						start = i + 1
					ElseIf Not string_flag Then
						If state = ParseState.Value Then
							Dim Value As String = s.Substring(start, i - start).Trim
							values.Add(name, Value)
							state = ParseState.Name
							start = i + 1
							string_flag = False
						End If
					End If
				Case "="c
					' Only "=>" starts a value, and a lone "=" stays in the name text; s(i + 1)
					' always exists because of the appended comma.
					If state = ParseState.Name AndAlso s((i + 1)) = ">"c Then
						' parametre nommé detecter   
						name = s.Substring(start, i - start).Trim
						state = ParseState.Value
						string_flag = False
						' Skips the ">" so the value starts after "=>".
						i += 1
						start = i + 1
					End If
			End Select
		Next
	End Sub

	''' <summary>
	''' Reads the argument list between the first "(" and the last ")"; without both, nothing is
	''' added.
	''' </summary>
	Private Shared Sub ParseOracleCommandText(ByVal s As String, ByVal values As IDictionary(Of String, String))
		Dim i As Integer = s.IndexOf("("c)
		Dim e As Integer = s.LastIndexOf(")"c)
		If i >= 0 AndAlso e >= 0 Then
			' recuperer le remplissage des parametres de la procedure
			s = s.Substring((i + 1), (e - i - 1)).Trim()

			i = s.IndexOf("=>", StringComparison.Ordinal)
			e = s.IndexOf("'"c)
			' Named mode needs "=>" before any quote, so "('a=>b', 2)" still parses positionally.
			If i > 0 AndAlso (e < 0 OrElse i < e) Then
				' premier parametre nomme par le nom voila nous sommes en mode NamedParameters
				ParseOracleNamedParameters(s, values)

			Else
				ParsePositionParameters(s, values)
			End If
		End If
	End Sub

	''' <summary>
	''' Collects "column = value" pairs from the WHERE clause of a SELECT; nothing is added without
	''' a WHERE or when BETWEEN is present.
	''' </summary>
	Private Shared Sub ParseSelectCommandText(ByVal s As String, ByVal values As IDictionary(Of String, String))
		Dim i As Integer = s.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase)
		If i < 0 Then
			' aucun parametre dans le select
			Return
		End If

		s = s.Substring(i + " WHERE ".Length).TrimStart()

		' traitement des requete values 
		If s.IndexOf(" BETWEEN ", StringComparison.OrdinalIgnoreCase) > 0 Then
			' traitement du between necessite la construction du code object 
			' le traitement se fera dans  ExtractParameterValues en mettant la commande
			' dans le format adequate
			Return
		End If

		' ajout du suppprt des GROUPE BY dans le select
		If s.IndexOf(" GROUP BY ", StringComparison.OrdinalIgnoreCase) > 0 Then
			' GROUP BY is checked first, so anything after it, ORDER BY included, is dropped.
			s = s.Substring(0, s.IndexOf(" GROUP BY ", StringComparison.OrdinalIgnoreCase))
		ElseIf s.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase) > 0 Then
			s = s.Substring(0, s.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase))
		End If

		' String.Split with string separators compares ordinally, so only uppercase " AND " and "
		' OR " split conditions.
		Dim Wheres As String() = s.Split(New String() {" AND ", " OR "}, StringSplitOptions.None)
		For j As Integer = 0 To Wheres.Length - 1
			Dim where As String = Wheres(j)
			' The name ends at the first "=", else at " IS ", whose four characters decal skips:
			' "[Id] = 5" gives Id="5" and "b IS NULL" gives b="NULL".
			i = where.IndexOf("="c)
			Dim decal As Integer = 1
			If i < 0 Then
				i = where.IndexOf(" IS ", StringComparison.OrdinalIgnoreCase)
				decal = 4
			End If
			If i > 0 Then
				Dim Name As String = where.Substring(0, i).Trim

				If Name.StartsWith("[", StringComparison.Ordinal) OrElse _
						Name.StartsWith(Chr(34), StringComparison.Ordinal) OrElse _
						Name.StartsWith("`", StringComparison.Ordinal) Then
					' Drops the first and last character, taking the closing bracket or quote to
					' match the opening one.
					Name = Name.Substring(1, Name.Length - 2)
					' supprime les brackets 
				End If
				' With a standard Dictionary, a column tested twice makes Add throw
				' ArgumentException.
				values.Add(Name, where.Substring(i + decal).Trim)
			End If
		Next j
	End Sub

	''' <summary>
	''' Fills values from the literals in commandText; null values throws, while null text or an
	''' unrecognised statement adds nothing.
	''' </summary>
	Public Shared Sub ExtractQueryValues(ByVal commandText As String, ByVal values As IDictionary(Of String, String))
		If values Is Nothing Then
			Throw New ArgumentNullException("values")
		End If

		If commandText Is Nothing Then
			Return
		End If
		Dim s As String = commandText.Replace(ControlChars.Lf, " "c).Replace(ControlChars.Cr, " "c).Trim()

		' Order matters: EXEC is tested first, and a SELECT on DUAL or SYSIBM.SYSDUMMY1 with "=>"
		' arguments goes to the call parser before the plain SELECT test.
		If s.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase) Then
			ParseSqlServerCommandText(s, values)

		ElseIf s.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) OrElse _
			s.StartsWith("CALL ", StringComparison.OrdinalIgnoreCase) OrElse _
			s.StartsWith("{CALL", StringComparison.OrdinalIgnoreCase) OrElse _
			(s.IndexOf(" DUAL", StringComparison.OrdinalIgnoreCase) > 0 AndAlso s.IndexOf("=>", StringComparison.Ordinal) > 0) OrElse _
			(s.IndexOf(" SYSIBM.SYSDUMMY1", StringComparison.OrdinalIgnoreCase) > 0 AndAlso s.IndexOf("=>", StringComparison.Ordinal) > 0) Then
			ParseOracleCommandText(s, values)

		ElseIf s.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
			' extraire les parametre depuis des commandes type SELECT   
			ParseSelectCommandText(s, values)
		End If
	End Sub

	' ********************************************************************
	'  ParseSelectFields
	' ********************************************************************
	Public Shared Sub ParseSelectFields(ByVal commandText As String, ByVal fields As ICollection(Of String))
		' Adds each top-level item of a SELECT list to fields, keeping commas inside parentheses,
		' brackets and quotes; empty text returns before fields is checked.
		If String.IsNullOrEmpty(commandText) Then
			Return
		End If
		If fields Is Nothing Then
			Throw New ArgumentNullException("fields")
		End If
		' Line breaks and tabs become spaces so the "SELECT " and " FROM " searches find keywords
		' separated by them.
		Dim s As String = commandText.Trim().Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(Chr(10), " ").Replace(ControlChars.Tab, " "c)
		If Not s.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) Then
			Return
		End If

		If s.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) < 0 Then
			Return
		End If

		s = s.Substring(0, s.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase)).TrimEnd()
		s = s.Substring("SELECT ".Length).TrimStart()

		If s.StartsWith("DISTINCT ", StringComparison.OrdinalIgnoreCase) Then
			s = s.Substring("DISTINCT ".Length)
		End If
		' A bare "*" yields no fields.
		If s = "*" Then
			Return
		End If

		' Splits on every comma, then rejoins pieces while a group is open: "a, fn(b, c), d" gives
		' "a", "fn(b, c)" and "d".
		Dim items As String() = s.Split(","c)
		' The counters and bracket_cpt carry across pieces, so a group opened in one piece can
		' close in a later one.
		Dim bracket_dictionary As New Dictionary(Of Char, Integer)()
		bracket_dictionary.Add(""""c, 0)
		bracket_dictionary.Add("'"c, 0)
		bracket_dictionary.Add("`"c, 0)
		bracket_dictionary.Add("("c, 0)
		bracket_dictionary.Add("["c, 0)
		Dim bracket_cpt As Integer = 0

		Dim field As String = String.Empty
		For Each item As String In items
			If Not String.IsNullOrEmpty(field) Then
				field = field & "," & item
			Else
				field = item
			End If
			CalculateBrackets(item, bracket_dictionary, bracket_cpt)
			If bracket_cpt <= 0 Then
				fields.Add(field.Trim())
				field = String.Empty
			End If
		Next item

		' Text left when the list ends inside an open group is added as one field, untrimmed.
		If (Not String.IsNullOrEmpty(field)) Then
			fields.Add(field)
		End If
	End Sub

	''' <summary>
	''' Updates the per-kind counts and bracketCount, the number of groups open across all kinds,
	''' for one piece; state carries between calls through the dictionary and ByRef argument.
	''' </summary>
	Private Shared Sub CalculateBrackets(ByVal s As String, ByVal brackets As IDictionary(Of Char, Integer), ByRef bracketCount As Integer)
		Dim i As Integer = s.IndexOfAny(BracketChars)
		Dim bracketChar As Char
		While i >= 0
			bracketChar = CChar(s.Substring(i, 1))
			' The next search position is taken before any Continue While, so skipped characters
			' cannot stall the loop.
			i = s.IndexOfAny(BracketChars, i + 1)
			' Inside an open single or double quote only the same quote counts, so "'a(b'" opens
			' no parenthesis; a backtick does not hide other characters.
			If brackets("'"c) > 0 AndAlso bracketChar <> "'"c Then
				Continue While
			End If
			If brackets(""""c) > 0 AndAlso bracketChar <> """"c Then
				Continue While
			End If
			Select Case bracketChar
				' Quotes and backticks toggle between open and closed.
				Case """"c
					If brackets(""""c) > 0 Then
						brackets(""""c) -= 1
						bracketCount -= 1
					Else
						brackets(""""c) += 1
						bracketCount += 1
					End If
					Exit Select
				Case "'"c
					If brackets("'"c) > 0 Then
						brackets("'"c) -= 1
						bracketCount -= 1
					Else
						brackets("'"c) += 1
						bracketCount += 1
					End If
					Exit Select
				Case "`"c
					If brackets("`"c) > 0 Then
						brackets("`"c) -= 1
						bracketCount -= 1
					Else
						brackets("`"c) += 1
						bracketCount += 1
					End If
					Exit Select
				' Parentheses and square brackets nest: only the outermost opener and its matching
				' closer change bracketCount, and a closer with none open is ignored; "(a(b))"
				' raises it to 1 and back to 0.
				Case "("c
					If brackets("("c) > 0 Then
						brackets("("c) += 1
					Else
						brackets("("c) = 1
						bracketCount += 1
					End If
					Exit Select
				Case ")"c
					If brackets("("c) > 0 Then
						brackets("("c) -= 1
						If brackets("("c) = 0 Then
							bracketCount -= 1
						End If
					End If
					Exit Select
				Case "["c
					If brackets("["c) > 0 Then
						brackets("["c) += 1
					Else
						brackets("["c) = 1
						bracketCount += 1
					End If
					Exit Select
				Case "]"c
					If brackets("["c) > 0 Then
						brackets("["c) -= 1
						If brackets("["c) = 0 Then
							bracketCount -= 1
						End If
					End If
					Exit Select
			End Select
		End While
	End Sub

	' ********************************************************************
	'  ExtractParameterNames
	' ********************************************************************
	Public Shared Sub ExtractParameterNames(ByVal commandFormat As String, ByVal parameterPattern As String, ByVal parameterNames As IList(Of String))
		' Same as ExtractParameters without collecting default values.
		ExtractParameters(commandFormat, parameterPattern, parameterNames, Nothing)
	End Sub

	' ********************************************************************
	'  ExtractParameters
	' ********************************************************************
	Public Shared Sub ExtractParameters(ByVal commandFormat As String, ByVal parameterPattern As String, ByVal parameterNames As IList(Of String), ByVal defaultValues As IDictionary(Of String, String))
		' Lists placeholder names in commandFormat in order of first appearance, taking group 1 of
		' parameterPattern as the name and leaving out variables declared with DECLARE.
		If commandFormat Is Nothing Then
			Throw New ArgumentNullException("commandFormat")
		End If
		If parameterPattern Is Nothing Then
			Throw New ArgumentNullException("parameterPattern")
		End If
		If parameterNames Is Nothing Then
			Throw New ArgumentNullException("parameterNames")
		End If

		' Names seen after DECLARE; later matches of them are skipped, case-insensitively.
		Dim declaredParameters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

		Dim regex As New Regex(parameterPattern)
		Dim found As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
		Dim paramName As String
		Dim paramValue As String
		Dim keyName As String
		' The added space lets a pattern that needs a character after the name also match a name
		' at the very end.
		For Each match As Match In regex.Matches(commandFormat & " ")
			' le nom du parametre est nettoyé des caracteres @ : { }
			paramName = match.Groups(1).Value.Replace("@", "").Replace(":", "").Replace("{", "").Replace("}", "")
			If declaredParameters.Contains(paramName) Then
				Continue For
			End If
			' A match is a declaration when the text before it, minus the one character just
			' before group 1, ends with DECLARE; Index > 7 leaves room for the seven letters and
			' that character.
			If (match.Groups(1).Index > 7) AndAlso commandFormat.Substring(0, match.Groups(1).Index - 1).TrimEnd.EndsWith("DECLARE", StringComparison.OrdinalIgnoreCase) Then
				declaredParameters.Add(paramName)

			ElseIf Not found.Contains(paramName) Then
				' ajouter un controle pour eviter les doublons
				found.Add(paramName)
				If paramName.IndexOf("="c) < 0 Then
					keyName = paramName
				Else
					' "id=" gives key "id" with no default; "id=5" gives key "id" and, when
					' defaultValues is given, stores "5" under it, replacing any earlier entry.
					If paramName.IndexOf("="c) = paramName.Length - 1 Then
						keyName = paramName.Substring(0, paramName.Length - 1)
					Else
						keyName = paramName.Substring(0, paramName.IndexOf("="c))

						' valeur par defaut en SQLxp
						If defaultValues IsNot Nothing Then
							paramValue = paramName.Substring(paramName.IndexOf("="c) + 1)
							defaultValues(keyName) = paramValue
						End If
					End If
				End If
				parameterNames.Add(keyName)
			End If
		Next match
	End Sub

	' ********************************************************************
	'  ExtractParameterValues
	' ********************************************************************
	Public Shared Sub ExtractParameterValues(ByVal commandFormat As String, ByVal parameterPattern As String, ByVal commandText As String, ByVal values As IDictionary(Of String, String))
		' Recovers values by cutting commandFormat into the literal pieces around each regex match
		' and finding those pieces in turn in commandText; each value is the text between
		' consecutive pieces, stored under its placeholder name.
		If values Is Nothing Then
			Throw New ArgumentNullException("values")
		End If

		If commandFormat Is Nothing Then
			Throw New ArgumentNullException("commandFormat")
		End If

		' recuperer les different Parameter de la commandFormat
		Dim listParam As New System.Collections.Generic.List(Of String)()

		' prepare les commandes pour supprimer les \r 
		commandFormat = commandFormat.Replace(ControlChars.Cr, " "c).Replace(Chr(10), " "c).Replace(ControlChars.Tab, " "c) & " //"
		' Line breaks and tabs become spaces in both, and the same " //" end marker gives the last
		' literal piece something to match after the final value.
		commandText = commandText.Replace(ControlChars.Cr, " "c).Replace(Chr(10), " "c).Replace(ControlChars.Tab, " "c) & " //"
		' temporaire
		Dim tps_CommandFormat As String = System.Text.RegularExpressions.Regex.Replace(commandFormat, " {2,}", " ")
		Dim tps_commandText As String = System.Text.RegularExpressions.Regex.Replace(commandText, " {2,}", " ")

		Dim regex As New Regex(parameterPattern)
		Dim [rem] As Integer = 0
		For Each match As Match In regex.Matches(tps_CommandFormat)
			' When any full match is wider than group 1, rem = 1 treats one character at each end
			' of every match as literal text present in both strings, such as quotes around a
			' placeholder.
			If Not String.Equals(match.Groups(0).Value, match.Groups(1).Value) Then
				[rem] = 1
			End If
			listParam.Add(match.Groups(0).Value)
		Next match

		If listParam.Count = 0 Then
			Return
		End If

		' voila on coupe maintenant la chaine du resultat 
		Dim cpart As New System.Collections.Generic.List(Of String)()
		For Each change As String In listParam
			' Each piece runs up to the match plus rem characters, and the template resumes after
			' it minus rem: "id = @id AND n = @n //" with pattern "(@\w+)" gives "id = ", " AND n
			' = " and " //".
			Dim idx As Integer = tps_CommandFormat.IndexOf(change, StringComparison.Ordinal)
			cpart.Add(tps_CommandFormat.Substring(0, idx + [rem]))

			tps_CommandFormat = tps_CommandFormat.Substring(idx + change.Length - [rem])
		Next
		cpart.Add(tps_CommandFormat)

		' Nothing is extracted unless the command starts with the template's first piece exactly.
		If tps_commandText.StartsWith(cpart(0), StringComparison.Ordinal) Then
			Dim comp As String = Nothing
			' The first piece is consumed from the working copy here and from commandText just
			' below, keeping both heads aligned.
			tps_commandText = tps_commandText.Substring(cpart(0).Length)
			' unescape
			UncodeCommandTextFragment(commandText, cpart(0), comp)

			Dim name As String
			Dim idx As Integer
			For i As Integer = 1 To cpart.Count - 1
				' The value is what lies before the next piece: with commandText "id = 5 AND n =
				' 'x'", id gets "5" and n gets "'x'".
				idx = tps_commandText.IndexOf(cpart(i), StringComparison.Ordinal)
				' A missing piece stops extraction; values found so far stay in the dictionary.
				If idx < 0 Then
					Exit For
					' erreur de comprehension
				End If
				' The name is the match without rem characters at each end, without "@", ":", "{",
				' "}", and then without any "=default" part.
				name = listParam(i - 1).Substring([rem], listParam(i - 1).Length - 2 * [rem]).Replace("@", "").Replace(":", "").Replace("{", "").Replace("}", "")
				If name.IndexOf("="c) > 0 Then
					name = name.Substring(0, name.IndexOf("="c))
				End If
				' suppression des valeurs par defaut en SQLxp
				UncodeCommandTextFragment(commandText, tps_commandText.Substring(0, idx), comp)
				' The indexer is used, so a placeholder appearing twice keeps its last value.
				values(name) = comp
				tps_commandText = tps_commandText.Substring(idx + cpart(i).Length)
				' The piece is also consumed from commandText so the next value starts in the
				' right place.
				UncodeCommandTextFragment(commandText, cpart(i), comp)
			Next
		End If
	End Sub

	'
	' les lignes de commandes sont incomplete dans les commandes
	'   --  on ne peux donc pas associer les commandes line par line
	'
	Private Shared Sub UncodeCommandTextFragment(ByRef commandText As String, ByVal fragmentN As String, ByRef fragment As String)
		' Consumes from commandText the text that the space-collapsed fragmentN stands for and
		' returns it with its original spacing: "a b" over "a   b c" gives "a   b" and leaves "
		' c".
		Dim cur As Integer = 0
		For Each ch As Char In fragmentN.ToCharArray()
			If ch = " "c Then
				' Each space in fragmentN absorbs a whole run of spaces, or none if there is none
				' there; every other character advances one position.
				While cur < commandText.Length AndAlso commandText.Substring(cur, 1) = " "
					cur += 1
				End While
			Else
				cur += 1
			End If
		Next
		fragment = commandText.Substring(0, cur)
		commandText = commandText.Substring(cur)
	End Sub

End Class
