' Splits SQL script text into executable commands, and also provides helpers for elevation checks
' and for reading .config settings. DbSqlScriptBatchParser walks the raw text and returns one
' batch per call, cutting where a line ends with the terminator and skipping bare "GO" lines.
' DbSqlScriptParser drains it until it returns Nothing, then reshapes the batches into
' DbExecuteCommand objects, handling message lines, delimiter directives and Oracle PL/SQL blocks
' closed by "/". AdminHelper checks whether the process is elevated or a file can be opened for
' writing, and relaunches the executable with the "runas" verb. ConfigurationHelper opens
' configuration files and turns appSettings strings into typed values, falling back to a
' caller-supplied default.
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports System.Security.Principal

#Region "Load SQL script tools"

''' <summary>
''' Internal class to parse SQL script into separate batch based on "GO" or terminator
''' </summary>
''' <remarks></remarks>
Friend Class DbSqlScriptBatchParser

    ''' <summary>
    ''' The script and terminator are fixed for the parser's life; sLength and tLength cache their
    ''' lengths, taken with Len so a Nothing argument yields 0.
    ''' </summary>
    Private ScriptText As String, TerminatorText As String
    Private ComparisonType As StringComparison
    Private sLength As Integer, tLength As Integer
    ''' <summary>
    ''' Only these characters need attention while scanning: a quote toggles string mode, CR or LF
    ''' ends a line where a terminator may sit, and a hyphen may open a "--" comment; IndexOfAny
    ''' jumps over every other character.
    ''' </summary>
    Private SearchChars As Char() = {"'"c, vbCr.Chars(0), vbLf.Chars(0), "-"c}
    Private LineEndChars As Char() = {vbCr.Chars(0), vbLf.Chars(0)}
    ''' <summary>
    ''' Start of the next unread batch. It moves only when a batch is returned or the tail is
    ''' consumed, so repeated calls walk the script once.
    ''' </summary>
    Private Current As Integer = 0

    Public Sub New(script As String, terminator As String)
        Me.ScriptText = script
        Me.TerminatorText = terminator
        ' Only a ";" terminator is matched case-sensitively; word terminators such as "GO" match
        ' in any case.
        ComparisonType = If(terminator = ";", StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        sLength = Len(script)
        tLength = Len(terminator)
    End Sub

    ''' <summary>
    ''' Returns the next batch without its terminator, or Nothing once the script is used up; the
    ''' text is returned untrimmed, so callers trim it. A terminator counts only when it is the last
    ''' tLength characters before a CR or LF. Example with ";": for "SELECT 1;\r\nSELECT 2;\r\n" the
    ''' CR at 9 is preceded by ";" at 8, so the call returns "SELECT 1" (length 9 - 1 - 0 = 8) and
    ''' leaves Current at 11, past the LF.
    ''' </summary>
    Public Function GetNextCommand() As String

        If Current >= sLength Then
            Return Nothing
        End If

        Dim ChrInScript As Char

        ' BeginIndex is where the returned batch will start; it is pushed past blank lines and
        ' skipped "GO" lines as they are met. FindingQuote is true between a quote and the next
        ' one, so a doubled quote '' toggles twice and leaves the state unchanged.
        Dim BeginIndex As Integer = Current, FoundIndex As Integer = ScriptText.IndexOfAny(SearchChars, Current), FindingQuote As Boolean = False
        Do While FoundIndex >= 0
            ChrInScript = ScriptText.Substring(FoundIndex, 1)

            If ChrInScript = "'"c Then ' Finding SQL string

                FindingQuote = Not FindingQuote
            Else

                If FindingQuote Then

                    ' Skip characters inside a SQL string

                ElseIf ChrInScript = "-"c Then ' Finding SQL comment
                    ' Just skip this "--" comment line, for it might has an incomplete string (Eg. "'")
                    If FoundIndex < sLength - 1 AndAlso ScriptText.Substring(FoundIndex + 1, 1) = "-" Then

                        ' Jump to the end of the comment line so quotes or hyphens inside the
                        ' comment cannot change string state. The line end found here is consumed
                        ' rather than tested for a terminator, so a terminator followed by a
                        ' comment on the same line does not end the batch.
                        FoundIndex = ScriptText.IndexOfAny(LineEndChars, FoundIndex + 1)

                        If FoundIndex < 0 Then

                            ' A comment on the last line with no line end: stop scanning and let
                            ' the tail handling below decide what remains.
                            Exit Do

                        ElseIf FoundIndex < sLength - 1 AndAlso ScriptText.Substring(FoundIndex + 1, 1) = vbLf Then

                            ' For CRLF, step onto the LF so the search at the bottom resumes after
                            ' the whole line break.
                            FoundIndex += 1

                        End If

                    End If
                Else

                    ' A line end at the very start of the batch means an empty line. Moving
                    ' BeginIndex keeps leading blank lines out of the result; for CRLF this runs
                    ' twice, once for each character.
                    If FoundIndex = BeginIndex Then

                        BeginIndex = FoundIndex + 1

                    ElseIf FoundIndex - tLength >= BeginIndex Then
                        ' Find terminator
                        If String.Equals(ScriptText.Substring(FoundIndex - tLength, tLength), TerminatorText, ComparisonType) Then

                            ' Place Current after the line break, treating CRLF as one unit so the
                            ' next batch does not start with a stray LF.
                            If FoundIndex < sLength - 1 AndAlso ScriptText.Substring(FoundIndex + 1, 1) = vbLf Then ' vbCrLf

                                Current = FoundIndex + 2

                            Else

                                Current = FoundIndex + 1

                            End If

                            Return ScriptText.Substring(BeginIndex, FoundIndex - tLength - BeginIndex)

                        ElseIf FoundIndex - BeginIndex <= 5 AndAlso String.Equals(ScriptText.Substring(BeginIndex, FoundIndex - BeginIndex).Trim(), "GO", StringComparison.OrdinalIgnoreCase) Then
                            ' Reach the end of previous command (since MySQL and OraSQL batch has no terminator)

                            BeginIndex = FoundIndex + 1

                        End If

                    End If
                End If
            End If
            ' Resume after the character just handled; inside a string this walks from quote to
            ' quote, ignoring line ends and hyphens.
            FoundIndex = ScriptText.IndexOfAny(SearchChars, FoundIndex + 1)

        Loop

        ' Reached when no terminator closed a batch. Current still holds this call's starting
        ' point, so a start at or past the last character leaves nothing to return.
        If Current >= sLength - 1 Then ' EOF

            Return Nothing

        Else ' End with no terminator

            ' Mark the whole script as consumed so the next call returns Nothing.
            Current = sLength

            ' Take care of error message of the unterminated batch with last line!
            If sLength - 1 - tLength >= BeginIndex AndAlso String.Equals(ScriptText.Substring(sLength - 1 - tLength, tLength), TerminatorText, ComparisonType) Then

                ' Handles a terminator sitting just before one final character. A terminator at
                ' the very end with nothing after it stays in the returned text: "SELECT 1;" comes
                ' back whole, which is why the Oracle parser appends a line break first.
                Return ScriptText.Substring(BeginIndex, sLength - 1 - tLength - BeginIndex)

            ElseIf String.Equals(ScriptText.Substring(BeginIndex).Trim(), "GO", StringComparison.OrdinalIgnoreCase) Then

                ' A trailing bare "GO" produces no batch.
                Return Nothing

            Else

                Return ScriptText.Substring(BeginIndex)

            End If

        End If

    End Function

End Class
''' <summary>
''' Most DB command to execute, all the settings come from SQL server/ODBC script files or user input.
''' </summary>
''' <remarks></remarks>
Public Class DbExecuteCommand

    ''' <summary>
    ''' Marks a message taken from a print or prompt line rather than SQL to run; the parsers set it
    ''' with the message text as CommandText.
    ''' </summary>
    Property IsInternal As Boolean
    Private _CommandText As String
    Property CommandText() As String
        Get
            Return _CommandText
        End Get
        Set(ByVal value As String)

            ' A SELECT keyword followed directly by a line break gets a space inserted, so
            ' "SELECT\r\n*" becomes "SELECT \r\n*" and prefix tests for "SELECT " still match.
            ' Values of 8 characters or fewer are stored unchanged.
            If Not String.IsNullOrEmpty(value) AndAlso value.Length > 8 AndAlso value.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) AndAlso
            (value.Substring(6, 1) = vbCr OrElse value.Substring(6, 1) = vbLf) Then
                _CommandText = value.Substring(0, 6) & " " & value.Substring(6)
            Else
                _CommandText = value
            End If

        End Set
    End Property
    ''' <summary>
    ''' True only when the text starts with INSERT, UPDATE, DELETE or DROP followed by a space, in
    ''' any case. CommandText must be set before reading this, since the prefix tests are called on
    ''' it.
    ''' </summary>
    ReadOnly Property IsNonQuery() As Boolean
        Get
            Return (CommandText.StartsWith("INSERT ", StringComparison.OrdinalIgnoreCase) OrElse
                                        CommandText.StartsWith("UPDATE ", StringComparison.OrdinalIgnoreCase) OrElse
                                        CommandText.StartsWith("DELETE ", StringComparison.OrdinalIgnoreCase) OrElse
                                        CommandText.StartsWith("DROP ", StringComparison.OrdinalIgnoreCase)) OrElse
                        ((CommandText.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) OrElse
                                          CommandText.IndexOf("SELECT ", StringComparison.OrdinalIgnoreCase) > 0) AndAlso
                                        False)
        End Get
    End Property
    Public Function IsCommentOnly() As Boolean
        Return DbExecuteCommand.IsCommentOnly(Me.CommandText)
    End Function
    ''' <summary>
    ''' Null or empty text counts as comment only. Otherwise each non-empty line must start with "--
    ''' ", including the space, after leading whitespace: "-- a\r\n  -- b" gives True, while "--a"
    ''' or a line holding only spaces gives False.
    ''' </summary>
    Public Shared Function IsCommentOnly(text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return True
        Dim lines() As String = text.Split(New String() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each Item In lines
            If Not Item.TrimStart().StartsWith("-- ", StringComparison.Ordinal) Then Return False
        Next
        Return True
    End Function
End Class
''' <summary>
''' DB SQL script parser
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class DbSqlScriptParser
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Turns a script into commands in three stages: batches from DbSqlScriptBatchParser, detection
    ''' of a delimiter directive keyword, then a loop that consumes each batch line by line. Returns
    ''' Nothing, not an empty list, for null or empty input. Lines starting with
    ''' internalMessageCommand become internal message commands. Between a delimiter directive and
    ''' its closing delimiter, batches are rejoined with ";" so routine bodies stay whole.
    ''' </summary>
    Public Shared Function ParseStandardScriptToCommands(query As String, batchTerminator As String, internalMessageCommand As String) As IList(Of DbExecuteCommand)

        If String.IsNullOrEmpty(query) Then Return Nothing

        ' The default treats a "-- print" comment line as a message to show.
        If String.IsNullOrEmpty(internalMessageCommand) Then internalMessageCommand = "-- print"

        ' Parse SQL string into SQL commands
        Dim commands As New List(Of String)
        Dim parser As New DbSqlScriptBatchParser(query, batchTerminator)
        ' Drain the parser; the Nothing that marks the end is added and then removed, so the list
        ' holds only real batches.
        Do
            commands.Add(parser.GetNextCommand())
            If commands(commands.Count - 1) Is Nothing Then
                commands.RemoveAt(commands.Count - 1)
                Exit Do
            End If
        Loop

        Dim delimiterCommand As String = Nothing
        ' Each keyword found at the start of the script or after a CRLF replaces the previous
        ' match, so when several appear the last one in this list wins. Only the chosen keyword is
        ' recognized as a directive below.
        For Each Item In {"DELIMITER", "--#SET TERMINATOR", "SET DELIMITER"}
            If query.IndexOf(vbCrLf & Item, StringComparison.OrdinalIgnoreCase) >= 0 Then
                delimiterCommand = Item
            ElseIf query.StartsWith(Item, StringComparison.OrdinalIgnoreCase) Then
                delimiterCommand = Item
            End If
        Next

        Dim customDelimiter As String = Nothing
        Dim nextNonEmptyIndex As Integer
        ' useCustomDelimiter is the live mode switch; hasDelimiterCommand only records that the
        ' script contains a directive at all.
        Dim useCustomDelimiter As Boolean = False, hasDelimiterCommand As Boolean = Not String.IsNullOrEmpty(delimiterCommand)
        Dim dbCommands As New List(Of DbExecuteCommand)

        ' Collects the body of a custom-delimited block across batches until its delimiter is
        ' reached.
        Dim sb As New System.Text.StringBuilder()

        Dim trimedLine As String
        Dim TerminatorChars As Char() = {vbCr.Chars(0), vbLf.Chars(0)}
        Dim index As Integer = 0, ind2 As Integer, oracleMessage As String
        ' commands(index) is rewritten in place as its leading line is consumed, and index
        ' advances only once a batch is used up, so one batch may pass through this loop several
        ' times.
        Do While index < commands.Count
            ' In custom-delimiter mode, batches keep their surrounding whitespace when copied into
            ' the block.
            If Not useCustomDelimiter Then commands(index) = commands(index).Trim()

            trimedLine = commands(index)
            If trimedLine.Length = 0 Then

                index += 1

            Else

                ' Position of the first CR or LF, marking the end of the first line, or -1 for a
                ' single-line batch.
                nextNonEmptyIndex = trimedLine.IndexOfAny(TerminatorChars)

                If trimedLine.StartsWith(internalMessageCommand, StringComparison.OrdinalIgnoreCase) Then

                    ' Message line followed by more text: take the text past the prefix and one
                    ' separating character, up to the line end, then keep the rest of the batch.
                    ' With "-- print", "-- print Hello\r\nSELECT 1" yields the message "Hello"
                    ' (start 9, length 14 - 8 - 1 = 5) and leaves "SELECT 1" to process.
                    If nextNonEmptyIndex >= internalMessageCommand.Length Then

                        oracleMessage = trimedLine.Substring(internalMessageCommand.Length + 1, Math.Max(0, nextNonEmptyIndex - internalMessageCommand.Length - 1))
                        dbCommands.Add(New DbExecuteCommand() With {.IsInternal = True, .CommandText = oracleMessage})
                        commands(index) = trimedLine.Substring(nextNonEmptyIndex + 1).TrimStart()
                    Else
                        ' Single-line message: everything after the prefix and one separator.
                        ' Math.Min gives an empty message when the line is just the prefix.
                        oracleMessage = commands(index).Substring(Math.Min(internalMessageCommand.Length + 1, commands(index).Length))
                        dbCommands.Add(New DbExecuteCommand() With {.IsInternal = True, .CommandText = oracleMessage})
                        index += 1
                    End If

                ElseIf hasDelimiterCommand AndAlso trimedLine.StartsWith(delimiterCommand, StringComparison.OrdinalIgnoreCase) Then

                    ' A directive with no argument, or with no space after the keyword on its
                    ' line, turns custom delimiter handling off; the lines after it are parsed.
                    If trimedLine.Length = delimiterCommand.Length OrElse trimedLine.IndexOf(" "c, delimiterCommand.Length, If(nextNonEmptyIndex < 0, trimedLine.Length, nextNonEmptyIndex) - delimiterCommand.Length) < 0 Then

                        customDelimiter = Nothing
                        useCustomDelimiter = False
                        ' With text after the directive line, keep processing that remainder;
                        ' otherwise move to the next batch.
                        If nextNonEmptyIndex > 0 Then
                            commands(index) = trimedLine.Substring(nextNonEmptyIndex + 1).TrimStart()
                        Else
                            index += 1
                        End If

                    ElseIf nextNonEmptyIndex > 0 Then
                        ' Example: "DELIMITER $$\r\nCREATE ..." sets customDelimiter to "$$" and
                        ' continues with "CREATE ...". A delimiter of ";" turns the handling
                        ' off.
                        customDelimiter = trimedLine.Substring(0, nextNonEmptyIndex).TrimEnd().Substring(trimedLine.IndexOf(" "c, delimiterCommand.Length)).TrimStart()
                        useCustomDelimiter = Not customDelimiter = ";"
                        commands(index) = trimedLine.Substring(nextNonEmptyIndex + 1).TrimStart()
                    Else
                        ' The directive is the whole remaining batch, so the delimiter is
                        ' everything after the first space following the keyword; an empty result
                        ' switches the mode off.
                        customDelimiter = trimedLine.Substring(trimedLine.IndexOf(" "c, delimiterCommand.Length)).TrimStart()
                        If String.IsNullOrEmpty(customDelimiter) Then
                            customDelimiter = Nothing
                            useCustomDelimiter = False
                        Else
                            useCustomDelimiter = True
                        End If
                        index += 1
                    End If

                Else

                    ' A line starting with the custom delimiter closes the block. Any collected
                    ' text becomes one command, and the whole delimiter line, including anything
                    ' after the delimiter on it, is dropped.
                    If useCustomDelimiter AndAlso trimedLine.StartsWith(customDelimiter, StringComparison.Ordinal) Then

                        If sb.Length > 0 Then
                            dbCommands.Add(New DbExecuteCommand() With {.CommandText = sb.ToString()})
                            sb.Clear()
                        End If

                        If nextNonEmptyIndex >= 0 Then
                            commands(index) = trimedLine.Substring(nextNonEmptyIndex + 1).TrimStart()
                        Else
                            index += 1
                        End If
                    Else
                        If hasDelimiterCommand Then
                            ' Look for the delimiter ending a line inside this batch, such as
                            ' "END$$" before a CR or LF; the match ignores case.
                            ind2 = trimedLine.IndexOf(customDelimiter & vbCr, StringComparison.OrdinalIgnoreCase)
                            If ind2 < 0 Then
                                ind2 = trimedLine.IndexOf(customDelimiter & vbLf, StringComparison.OrdinalIgnoreCase)
                            End If
                        Else
                            ' Without any directive ind2 is not used, since useCustomDelimiter
                            ' stays False.
                            ind2 = 0
                        End If
                        ' Example with "$$": for "END$$\r\nCALL p()" ind2 is 3, so "END" completes
                        ' the collected block. The remainder starts at 3 + 2 + 1 = 6, the LF,
                        ' which TrimStart removes, leaving "CALL p()".
                        If useCustomDelimiter AndAlso ind2 > 0 Then

                            sb.Append(trimedLine.Substring(0, ind2).TrimEnd())
                            dbCommands.Add(New DbExecuteCommand() With {.CommandText = sb.ToString()})
                            sb.Clear()

                            commands(index) = trimedLine.Substring(ind2 + customDelimiter.Length + 1).TrimStart()
                        ElseIf useCustomDelimiter Then
                            ' Still inside a block: the batch parser removed the ";" that ended
                            ' this statement, so it is restored with a line break before the next
                            ' piece is added.
                            sb.Append(commands(index))
                            sb.AppendLine(";")
                            index += 1
                        Else
                            ' Normal mode: each batch from the batch parser is one command.
                            dbCommands.Add(New DbExecuteCommand() With {.CommandText = commands(index)})
                            index += 1
                        End If
                    End If
                End If
                trimedLine = Nothing
            End If
        Loop
        ' Flush a block still open at the end of the script.
        If sb.Length > 0 Then
            dbCommands.Add(New DbExecuteCommand() With {.CommandText = sb.ToString()})
            sb.Clear()
        End If
        ' Only the final command is checked, and it is dropped when it holds nothing but "-- "
        ' comment lines; comment-only commands earlier in the list are kept.
        If dbCommands.Count > 0 AndAlso dbCommands(dbCommands.Count - 1).IsCommentOnly() Then
            dbCommands.RemoveAt(dbCommands.Count - 1)
        End If
        Return dbCommands
    End Function

    ''' <summary>
    ''' Oracle variant: splits on ";" line ends, skips "/", "set " and "column " client directive
    ''' lines, and turns "prompt" lines into internal message commands. It gathers PL/SQL units
    ''' (CREATE PROCEDURE, TRIGGER or FUNCTION, DECLARE, BEGIN) into single commands that run until
    ''' a "/" line. Returns an empty list, not Nothing, for empty input.
    ''' </summary>
    Public Shared Function ParseOracleScriptToCommands(query As String) As IList(Of DbExecuteCommand)

        Dim dbCommands As New List(Of DbExecuteCommand)
        If String.IsNullOrEmpty(query) Then Return dbCommands

        ' PreProcess: append a new line after a trailing termination character ";"
        If query.EndsWith(";", StringComparison.Ordinal) Then
            ' The batch parser sees a terminator only when a line end follows it; without this, a
            ' final "SELECT 1;" would come back with its ";" still attached.
            query = query & vbCrLf
        End If

        ' Parse SQL string into SQL commands
        Dim commands As New List(Of String)
        Dim parser As New DbSqlScriptBatchParser(query, ";")
        Do
            commands.Add(parser.GetNextCommand())
            If commands(commands.Count - 1) Is Nothing Then
                commands.RemoveAt(commands.Count - 1)
                Exit Do
            End If
        Loop

        Dim sb As StringBuilder, dbCommand As DbExecuteCommand, trimedLine As String
        Dim TerminatorChars As Char() = {vbCr.Chars(0), vbLf.Chars(0)}
        Dim index As Integer = 0, ind2 As Integer
        Do While index < commands.Count
            commands(index) = commands(index).Trim()
            trimedLine = commands(index)
            If trimedLine.Length = 0 Then

                index += 1

            Else
                ' ind2 marks the end of the first line; the directive branches below discard just
                ' that line and keep the rest of the batch for the next pass.
                ind2 = trimedLine.IndexOfAny(TerminatorChars)
                If trimedLine.StartsWith("/", StringComparison.OrdinalIgnoreCase) Then
                    If ind2 > 0 Then
                        commands(index) = trimedLine.Substring(ind2 + 1).TrimStart()
                    Else
                        index += 1
                    End If

                ElseIf trimedLine.StartsWith("set ", StringComparison.OrdinalIgnoreCase) Then

                    If ind2 > 0 Then
                        commands(index) = trimedLine.Substring(ind2 + 1).TrimStart()
                    Else
                        index += 1
                    End If

                ElseIf trimedLine.StartsWith("column ", StringComparison.OrdinalIgnoreCase) Then

                    If ind2 > 0 Then
                        commands(index) = trimedLine.Substring(ind2 + 1).TrimStart()
                    Else
                        index += 1
                    End If

                ElseIf trimedLine.StartsWith("prompt", StringComparison.OrdinalIgnoreCase) Then

                    If ind2 > 0 Then
                        ' Message text starts at index 7, after "prompt" and one separator:
                        ' "prompt Hi\r\n..." gives "Hi" (Substring(7, 9 - 7)). A line end before
                        ' index 8 leaves no text, so the message is empty.
                        If ind2 < 8 Then
                            dbCommands.Add(New DbExecuteCommand() With {.IsInternal = True, .CommandText = String.Empty})
                        Else
                            dbCommands.Add(New DbExecuteCommand() With {.IsInternal = True, .CommandText = commands(index).Substring(7, ind2 - 7)})
                        End If
                        commands(index) = trimedLine.Substring(ind2 + 1).TrimStart()
                    Else
                        ' Single-line prompt: same offset, and the message is empty when nothing
                        ' follows "prompt ".
                        If trimedLine.Length < 8 Then
                            dbCommands.Add(New DbExecuteCommand() With {.IsInternal = True, .CommandText = String.Empty})
                            index += 1
                        Else
                            dbCommands.Add(New DbExecuteCommand() With {.IsInternal = True, .CommandText = commands(index).Substring(7)})
                            index += 1
                        End If
                    End If

                Else

                    ' Block start: the PROCEDURE, TRIGGER or FUNCTION keyword must lie on the
                    ' first line (before ind2), so a single-line CREATE, where ind2 is -1, is not
                    ' treated as a block. A batch starting with DECLARE or BEGIN always qualifies.
                    If trimedLine.StartsWith("CREATE ", StringComparison.OrdinalIgnoreCase) AndAlso
                        ((trimedLine.IndexOf(" PROCEDURE ", StringComparison.OrdinalIgnoreCase) > 0 AndAlso trimedLine.IndexOf(" PROCEDURE ", StringComparison.OrdinalIgnoreCase) < ind2) OrElse
                        (trimedLine.IndexOf(" TRIGGER ", StringComparison.OrdinalIgnoreCase) > 0 AndAlso trimedLine.IndexOf(" TRIGGER ", StringComparison.OrdinalIgnoreCase) < ind2) OrElse
                        (trimedLine.IndexOf(" FUNCTION ", StringComparison.OrdinalIgnoreCase) > 0 AndAlso trimedLine.IndexOf(" FUNCTION ", StringComparison.OrdinalIgnoreCase) < ind2)) OrElse
                        trimedLine.StartsWith("DECLARE", StringComparison.OrdinalIgnoreCase) OrElse trimedLine.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) Then

                        ' The batch parser cut the block at every statement-ending ";", so each
                        ' piece is rejoined with ";" and a line break.
                        sb = New StringBuilder()
                        sb.Append(commands(index))
                        sb.AppendLine(";")
                        index += 1

                        Do While index < commands.Count

                            ' A following batch that begins with "/" ends the block. index is left
                            ' on it so the outer loop drops the "/" line.
                            If commands(index).StartsWith("/", StringComparison.Ordinal) Then

                                Exit Do
                            Else
                                ' A "/" at the start of a later line inside the batch also ends
                                ' the block: the text before it is added, and whatever follows the
                                ' "/" becomes the batch processed next.
                                ind2 = commands(index).IndexOf(vbCrLf & "/", StringComparison.Ordinal)
                                If ind2 < 0 Then ind2 = commands(index).IndexOf(vbCr & "/", StringComparison.Ordinal)
                                If ind2 < 0 Then ind2 = commands(index).IndexOf(vbLf & "/", StringComparison.Ordinal)
                                If ind2 >= 0 Then
                                    sb.Append(commands(index).Substring(0, ind2).TrimEnd())
                                    commands(index) = commands(index).Substring(commands(index).IndexOf("/", ind2 + 1, StringComparison.Ordinal) + 1)
                                    Exit Do
                                Else
                                    sb.Append(commands(index))
                                    sb.AppendLine(";")
                                End If
                            End If

                            index += 1
                        Loop
                        dbCommands.Add(New DbExecuteCommand() With {.CommandText = sb.ToString()})
                    Else
                        ' Any other statement is one command.
                        dbCommands.Add(New DbExecuteCommand() With {.CommandText = commands(index)})
                        index += 1
                    End If

                End If
                trimedLine = Nothing
            End If

        Loop
        ' Final pass over non-internal commands: a block starting with BEGIN whose trimmed text
        ' ends with "END" (case-sensitive) gets ";" and a "/" line appended. For example, "BEGIN
        ' NULL; END" becomes "BEGIN NULL; END;" followed by CRLF and "/".
        For Each dbCommand In dbCommands
            If dbCommand.IsInternal Then Continue For
            If dbCommand.CommandText.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) Then
                If dbCommand.CommandText.TrimEnd().EndsWith("END", StringComparison.Ordinal) Then
                    dbCommand.CommandText = dbCommand.CommandText & ";" & vbCrLf & "/"
                End If
            End If
        Next
        Return dbCommands
    End Function

End Class

#End Region

''' <summary>
''' Administrator Helper
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class AdminHelper

    Private Sub New()

    End Sub
    ''' <summary>
    ''' Check whether current process is running as administrator
    ''' </summary>
    ''' <returns>
    ''' True: is running as administrator. False: not running as administrator
    ''' </returns>
    Friend Shared Function IsRunAsAdmin() As Boolean
        ' Checks the role against the current process token, so an account in the Administrators
        ' group that runs without elevation under UAC reports False.
        Dim wp As New WindowsPrincipal(WindowsIdentity.GetCurrent())
        Return wp.IsInRole(WindowsBuiltInRole.Administrator)
    End Function
    ''' <summary>
    ''' Check whether the file operation requires administrator access
    ''' </summary>
    ''' <param name="fileName">
    ''' The file to be check
    ''' </param>
    ''' <returns></returns>
    Friend Shared Function IsAdminRequired(fileName As String) As Boolean
        ' A missing file needs no elevation to check, so the answer is False; otherwise it comes
        ' from trying to open the file for reading and writing.
        If Not File.Exists(fileName) Then Return False
        Dim Stream As FileStream = Nothing

        Try
            ' Opening read-write is the check itself: success means no elevation is needed, and
            ' Finally closes the handle.
            Stream = File.Open(fileName, FileMode.Open, FileAccess.ReadWrite)
            Return False
        Catch ex As ArgumentException ' fileName is null, has a trailing slash, or has an invalid format
            ' Each listed failure, including a sharing conflict reported as IOException, is
            ' answered with True; exceptions of other types propagate to the caller.
            Return True
        Catch ex As IO.IOException ' The file is already open
            Return True
        Catch ex As UnauthorizedAccessException ' access is denied or the file is read-only
            Return True
        Catch ex As NotSupportedException ' The file stream format is invalid
            Return True
        Finally
            If Stream IsNot Nothing Then Stream.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Restart current process as administrator
    ''' </summary>
    ''' <param name="arguments">
    ''' The arguments of main function
    ''' </param>
    ''' <returns>
    ''' True: successfully restart as administrator. False: failed to restart as administrator.
    ''' </returns>
    Friend Shared Function RestartAsAdmin(arguments As String) As Boolean
        Dim processInfo As New ProcessStartInfo()

        ' Shell execution is required for the "runas" verb, which brings up the elevation prompt.
        ' The new instance reuses the current working directory and the given arguments.
        processInfo.UseShellExecute = True
        processInfo.WorkingDirectory = Environment.CurrentDirectory
        processInfo.FileName = Application.ExecutablePath
        processInfo.Arguments = arguments
        processInfo.Verb = "runas"

        Try

            ' A Win32Exception here includes the user declining the elevation prompt; any listed
            ' failure returns False and leaves this instance running.
            Process.Start(processInfo)
        Catch ex As Win32Exception
            Return False
        Catch ex As ObjectDisposedException
            Return False
        Catch ex As FileNotFoundException
            Return False
        End Try
        ' Exit is requested only after the elevated copy has started. It asks the message loops to
        ' close and then returns here, so callers should stop their own work when True comes back.
        Application.[Exit]()
        Return True
    End Function

End Class
''' <summary>
''' Configuration Helper
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class ConfigurationHelper

    Private Sub New()

    End Sub
    ''' <summary>
    ''' Opens the .config file beside the assembly containing this code: CodeBase is a file URI, and
    ''' LocalPath turns it into a file system path to which ".config" is appended. The file is
    ''' opened on every call; nothing is cached here.
    ''' </summary>
    Friend Shared Function GetAssemblyConfiguration() As System.Configuration.Configuration
        Dim CodeBase As Uri = New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        Dim MapFile As New ExeConfigurationFileMap()
        MapFile.ExeConfigFilename = CodeBase.LocalPath & ".config"
        Return ConfigurationManager.OpenMappedExeConfiguration(MapFile, ConfigurationUserLevel.None)
    End Function
    ''' <summary>
    ''' Get the string version of appSetting of a .Net Assembly configuration 
    ''' </summary>
    ''' <param name="name">
    ''' The key name
    ''' </param>
    ''' <param name="defaultValue">
    ''' Default value to be used
    ''' </param>
    ''' <returns></returns>
    Friend Shared Function GetAssemblySettingsString(name As String, defaultValue As String) As String

        Dim Config As System.Configuration.Configuration = GetAssemblyConfiguration()

        Return GetAppSettingsString(Config, name, defaultValue)
    End Function

    ''' <summary>
    ''' Get the integer version of appSetting of a .Net Assembly configuration
    ''' </summary>
    ''' <param name="name">
    ''' The key name
    ''' </param>
    ''' <param name="defaultValue">
    ''' Default value to be used
    ''' </param>
    ''' <returns></returns>
    Friend Shared Function GetAssemblySettingsInteger(name As String, defaultValue As Integer) As Integer
        ' Nothing is passed as the default so a missing key reaches ParseInteger as Nothing and
        ' the caller's defaultValue is used.
        Dim I As String = GetAssemblySettingsString(name, Nothing)
        Return ParseInteger(I, defaultValue)
    End Function
    ''' <summary>
    ''' Get the boolean version of appSetting of a .Net Assembly configuration
    ''' </summary>
    ''' <param name="name">
    ''' The key name
    ''' </param>
    ''' <param name="defaultValue">
    ''' Default value to be used
    ''' </param>
    ''' <returns></returns>
    Friend Shared Function GetAssemblySettingsBoolean(name As String, defaultValue As Boolean) As Boolean
        Dim I As String = GetAssemblySettingsString(name, Nothing)
        Return ParseBoolean(I, defaultValue)
    End Function

    ''' <summary>
    ''' Uses Integer.TryParse with the current culture; unparsable or out-of-range text such as
    ''' "abc" or "99999999999" yields defaultValue.
    ''' </summary>
    Private Shared Function ParseInteger(s As String, defaultValue As Integer) As Integer
        If s Is Nothing Then Return defaultValue
        Dim Value As Integer

        If Integer.TryParse(s, Value) Then

            Return Value

        Else

            Return defaultValue
        End If

    End Function
    ''' <summary>
    ''' Accepts "True" or "False" in any case first, then any integer: positive numbers mean True,
    ''' so "1" gives True while "0" and "-1" give False. Other text, such as "yes", returns
    ''' defaultValue.
    ''' </summary>
    Friend Shared Function ParseBoolean(s As String, defaultValue As Boolean) As Boolean
        If s Is Nothing Then Return defaultValue
        Dim boolValue As Boolean

        If [Boolean].TryParse(s, boolValue) Then

            Return boolValue
        Else
            Dim intValue As Integer

            If Integer.TryParse(s, intValue) Then
                Return intValue > 0
            End If
            Return defaultValue
        End If

    End Function
    Friend Shared Function GetAppSettingsString(config As System.Configuration.Configuration, name As String, defaultValue As String) As String

        ' A missing key and a key whose value is Nothing both fall back to defaultValue; an empty
        ' string value is returned as is.
        Dim appSettings As System.Configuration.AppSettingsSection = config.AppSettings
        Dim element As KeyValueConfigurationElement = appSettings.Settings(name)

        If element Is Nothing OrElse element.Value Is Nothing Then

            Return defaultValue
        Else
            Return element.Value
        End If
    End Function
    Friend Shared Function GetAppSettingsString(name As String, defaultValue As String) As String

        ' This overload reads the running executable's own configuration file, not the file beside
        ' this assembly that the GetAssemblySettings methods use.
        Dim Config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        Return GetAppSettingsString(Config, name, defaultValue)
    End Function
    Friend Shared Function GetAppSettingsInteger(config As System.Configuration.Configuration, name As String, defaultValue As Integer) As Integer
        Dim I As String = GetAppSettingsString(config, name, Nothing)
        Return ParseInteger(I, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsInteger(name As String, defaultValue As Integer) As Integer
        Dim I As String = GetAppSettingsString(name, Nothing)
        Return ParseInteger(I, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsBoolean(config As System.Configuration.Configuration, name As String, defaultValue As Boolean) As Boolean
        Dim I As String = GetAppSettingsString(config, name, Nothing)
        Return ParseBoolean(I, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsBoolean(name As String, defaultValue As Boolean) As Boolean
        Dim I As String = GetAppSettingsString(name, Nothing)
        Return ParseBoolean(I, defaultValue)
    End Function


    ''' <summary>
    ''' These Get methods read from a collection the caller already holds; only FormatException is
    ''' turned into defaultValue.
    ''' </summary>
    Friend Shared Function GetString(settings As KeyValueConfigurationCollection, name As String, defaultValue As String) As String

        Try

            Dim element As KeyValueConfigurationElement = settings(name)

            If element Is Nothing Then
                Return defaultValue
            Else
                Return element.Value
            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetInteger(settings As KeyValueConfigurationCollection, name As String, defaultValue As Integer) As Integer

        Try

            Dim element As KeyValueConfigurationElement = settings(name)

            If element Is Nothing Then
                Return defaultValue
            Else
                ' Convert.ToInt32 returns 0 for a Nothing value, and a number beyond the Int32
                ' range raises OverflowException, which is not caught here.
                Return Convert.ToInt32(element.Value, CultureInfo.InvariantCulture)

            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetBoolean(settings As KeyValueConfigurationCollection, name As String, defaultValue As Boolean) As Boolean

        Try

            Dim element As KeyValueConfigurationElement = settings(name)

            If element Is Nothing Then
                Return defaultValue
            Else
                ' Only "True" or "False" text converts: a Nothing value gives False, and "1"
                ' raises FormatException, so defaultValue is returned.
                Return Convert.ToBoolean(element.Value, CultureInfo.InvariantCulture)

            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetTimeSpan(settings As KeyValueConfigurationCollection, name As String, defaultValue As TimeSpan) As TimeSpan

        Dim element As KeyValueConfigurationElement = Nothing

        Try

            element = settings(name)
            If element Is Nothing OrElse element.Value Is Nothing Then

                Return defaultValue
            Else
                Dim dateTimeValue As DateTime
                Dim timeSpanValue As TimeSpan

                ' Duration text is tried first with the invariant culture, so "01:30:00" gives 1.5
                ' hours. Failing that, a date or time string supplies its time of day, so "2:30
                ' PM" gives 14:30:00.
                If TimeSpan.TryParse(element.Value, CultureInfo.InvariantCulture, timeSpanValue) Then

                    Return timeSpanValue
                ElseIf DateTime.TryParse(element.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, dateTimeValue) Then

                    Return dateTimeValue.TimeOfDay
                Else
                    Return defaultValue
                End If

            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetAppCulture() As System.Globalization.CultureInfo
        ' An empty or missing appCulture setting, or a name that matches no culture, falls back to
        ' the current culture.
        Dim CultureName As String = GetAppSettingsString("appCulture", Nothing)
        If String.IsNullOrEmpty(CultureName) Then
            Return CultureInfo.CurrentCulture
        End If
        Try
            Return CultureInfo.GetCultureInfo(CultureName)
        Catch ex As CultureNotFoundException
            Return CultureInfo.CurrentCulture
        End Try
    End Function

    Friend Shared Function GetLocalConfigurationFileName() As String
        ' Built from the current working directory rather than the assembly's folder, so the
        ' result changes when the process changes directory.
        Return Path.Combine(Environment.CurrentDirectory, Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location) & ".config")
    End Function

    Friend Shared Function GetConfigurationFileName() As String
        ' The full assembly path with ".config" appended; an assembly file Tool.exe gives
        ' Tool.exe.config in the same folder.
        Return System.Reflection.Assembly.GetExecutingAssembly().Location & ".config"
    End Function

    Friend Shared Function GetUserConfigurationFileName(appRoot As String) As String
        ' appRoot is joined without a separator, so it must end with "\" to name a subfolder:
        ' appRoot "AppRoot\" gives LocalApplicationData\AppRoot\Tool.exe.config.
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & appRoot & Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location) & ".config"
    End Function

End Class
