Imports System.Text

''' <summary>
''' Reads and writes the keys of an OData connection string.
''' </summary>
Friend NotInheritable Class ODataConnectionStrings
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Finds the first case-insensitive occurrence of name anywhere in s, even inside a longer key,
    ''' and reads the value after it. A value that opens with a double quote or a brace runs to the
    ''' next matching closing mark, and any other value runs to the first semicolon. The result is
    ''' an empty string when the key is absent, nothing follows it, or a closing mark is missing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Function GetTerm(s As String, name As String) As String
        Dim index As Integer = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
        If index < 0 Then
            Return String.Empty
        End If

        ' The text after the key is trimmed, so "Key=  value" and "Key=value" read alike, and the
        ' checks below look at its first real character.
        s = s.Substring(index + name.Length).Trim()
        If String.IsNullOrEmpty(s) Then
            Return String.Empty
        End If

        If s.Substring(0, 1) = """" Then
            If s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0 Then
                Return String.Empty
            End If

            ' Example: for Accept="a;b";Scope=x the text after the key is "a;b";Scope=x. The next
            ' quote after index 0 is at 4, so Substring(1, 3) gives a;b and keeps the semicolon.
            s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
        ElseIf s.Substring(0, 1) = "{" Then
            If s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0 Then
                Return String.Empty
            End If

            s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
        Else
            ' With no semicolon the value runs to the end of the string.
            If s.IndexOf(";"c) >= 0 Then
                s = s.Substring(0, s.IndexOf(";"c)).Trim()
            End If
        End If

        ' Drops a trailing quote left on an unquoted value.
        If s.EndsWith("""", StringComparison.Ordinal) Then
            s = s.Substring(0, s.Length - 1).Trim()
        End If

        Return s
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty string, when the input is empty or neither key has a non-empty
    ''' value.
    ''' </summary>
    Friend Shared Function ServiceUrl(connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then
            Return Nothing
        End If

        Dim result As String
        Dim name As String
        ' Service Document Url takes precedence over Data Source.
        For Each name In {"Service Document Url=",
                          "Data Source="}
            ' A key that is present but empty counts as missing, so the loop goes on to Data
            ' Source.
            result = GetTerm(connectionString, name)

            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Reports False for an empty connection string or a missing or empty HasMetadata value.
    ''' </summary>
    Friend Shared Function HasMetadata(connectionString As String) As Boolean
        If String.IsNullOrEmpty(connectionString) Then
            Return False
        End If

        Dim result As String
        Dim name As String
        Dim s As String
        For Each name In {"HasMetadata="}
            result = GetTerm(connectionString, name)

            If Not String.IsNullOrEmpty(result) Then
                ' Only TRUE or YES, in any case, counts as true. Any other value returns False.
                s = UCase(result)

                If s = "TRUE" OrElse s = "YES" Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Follows the same pattern as ServiceUrl with one key and returns Nothing when that key has no
    ''' value.
    ''' </summary>
    Friend Shared Function AuthProvider(connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then
            Return Nothing
        End If

        Dim result As String
        Dim name As String
        For Each name In {"OAuth Provider="}
            result = GetTerm(connectionString, name)

            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The search for "Scope=" also matches inside any longer key that ends with that text, because
    ''' GetTerm searches the whole string.
    ''' </summary>
    Friend Shared Function Scope(connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then
            Return Nothing
        End If

        Dim result As String
        Dim name As String
        For Each name In {"Scope="}
            result = GetTerm(connectionString, name)

            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' A quoted Accept value comes back without its quotes, so the text MakeConnectionString
    ''' wrapped reads back as it was passed in.
    ''' </summary>
    Friend Shared Function Accept(connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then
            Return Nothing
        End If

        Dim result As String
        Dim name As String
        For Each name In {"Accept="}
            result = GetTerm(connectionString, name)

            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Passes its arguments unchanged to MakeConnectionString, which does all the work.
    ''' </summary>
    Friend Shared Function ConnectionString(provider As DbProvider, serviceUrl As String, hasMetadata As Boolean,
                                            authProvider As String, scope As String, accept As String) As String
        Return MakeConnectionString(provider, serviceUrl, hasMetadata, authProvider, scope, accept)
    End Function

    Private Shared Function MakeConnectionString(provider As DbProvider, serviceUrl As String, hasMetadata As Boolean,
                                                 authProvider As String, scope As String, accept As String) As String
        ' With no provider there is no leading name, so no string is built.
        If provider Is Nothing Then
            Return Nothing
        End If

        Dim builder = New StringBuilder()
        ' The provider name opens the string with no key of its own.
        builder.Append(provider.ProviderName)
        ' Both keys hold the same URL, so ServiceUrl finds it whichever key it matches.
        builder.AppendFormat(";Data Source={0}", serviceUrl)
        builder.AppendFormat(";Service Document Url={0}", serviceUrl)
        If hasMetadata Then
            ' Boolean formatting writes "True". False is left out because a missing key reads back
            ' as False.
            builder.AppendFormat(";HasMetadata={0}", hasMetadata)
        End If
        ' An empty or Nothing option adds no key, and the matching reader then returns Nothing.
        If Not String.IsNullOrEmpty(authProvider) Then
            builder.AppendFormat(";OAuth Provider={0}", authProvider)
        End If
        If Not String.IsNullOrEmpty(scope) Then
            builder.AppendFormat(";Scope={0}", scope)
        End If
        If Not String.IsNullOrEmpty(accept) Then
            ' An Accept value containing a semicolon is quoted so that GetTerm reads it back
            ' whole.
            builder.AppendFormat(";Accept={0}", (If(accept.Contains(";"), """" & accept & """", accept)))
        End If

        ' Example: provider name P, URL u and hasMetadata True give P;Data Source=u;Service
        ' Document Url=u;HasMetadata=True.
        Return builder.ToString()
    End Function
End Class
