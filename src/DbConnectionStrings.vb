''' <summary>
''' Reads single settings out of database connection strings and builds new connection strings from
''' a provider plus server, database, file and credential values. Every reader goes through GetTerm,
''' a case-insensitive key lookup that handles quoted, brace-wrapped and semicolon-ended values;
''' several readers try synonym keys in order and take the first non-empty hit. Server and Database
''' first look for markers such as Driver=, DSN=, Provider= or an Oracle descriptor, matching the
''' layouts MakeConnectionString writes per provider type. MakeConnectionString picks a security
''' fragment, writes provider-specific keys, then appends extended text; ExcelConnectionString adds
''' an OLEDB, ODBC or provider prefix.
''' </summary>
Friend NotInheritable Class DbConnectionStrings

#Region " Constructors "

    ''' <summary>
    ''' Private so the class cannot be created; every member is Shared and used through the class
    ''' name.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Base Functions "

    ''' <summary>
    ''' Returns the value that follows the first case-insensitive occurrence of name, or an empty
    ''' string when the key is absent or nothing follows it. Because plain IndexOf is used, the key
    ''' also matches inside a longer key, and only the first occurrence counts.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Shared Function GetTerm(ByVal s As String, ByVal name As String) As String

        'Find the term
        Dim p As Integer = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
        ' A missing key gives String.Empty rather than Nothing, so callers can test with
        ' String.IsNullOrEmpty and fall through to the next synonym.
        If (p < 0) Then Return String.Empty

        'Remove everything before the term
        s = s.Substring(p + name.Length).Trim()
        If String.IsNullOrEmpty(s) Then Return String.Empty

        'Check for quotations
        If s.Substring(0, 1) = """" Then
            ' An opening quote with no closing quote gives an empty result instead of returning
            ' the rest of the string.
            If (s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0) Then Return String.Empty
            s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
        ElseIf (s.Substring(0, 1) = "{") Then
            If (s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0) Then Return String.Empty
            s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
        ElseIf (s.IndexOf(";"c) >= 0) Then
            s = s.Substring(0, s.IndexOf(";"c)).Trim()
        End If

        'Remove a trailing quote
        If (s.EndsWith("""", StringComparison.Ordinal)) Then s = s.Substring(0, s.Length - 1).Trim()

        Return s

    End Function

#End Region

#Region " Connection Strings "

    ''' <summary>
    ''' Returns the server part of a connection string, choosing the key from the string's layout;
    ''' Nothing for null or empty input, String.Empty when the chosen key is absent.
    ''' </summary>
    Friend Shared Function Server(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        ' Checked before the general Driver= branch because DB2 ODBC strings written by
        ' MakeConnectionString keep the host under Hostname= rather than Server=. The "> 0" test
        ' needs the driver text to appear after the first character.
        If (connectionString.IndexOf("IBM DB2 ODBC", StringComparison.OrdinalIgnoreCase) > 0 AndAlso connectionString.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return GetTerm(connectionString, "Hostname=")
        ElseIf (connectionString.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0 OrElse connectionString.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Dim s As String = GetTerm(connectionString, "Server=")
            ' Oracle ODBC strings carry the server under DBQ=, so it is the fallback when an ODBC
            ' or DSN string has no Server=.
            If String.IsNullOrEmpty(s) Then s = GetTerm(connectionString, "DBQ=")
            Return s
        ElseIf (connectionString.IndexOf("IBMDADB2", StringComparison.OrdinalIgnoreCase) > 0 AndAlso connectionString.IndexOf("Provider=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            ' IBM DB2 OLE DB strings keep the host under Location= and the database under Data
            ' Source=, the reverse of most providers; Database reads them the same way.
            Return GetTerm(connectionString, "Location=")
        ElseIf (connectionString.IndexOf("(DESCRIPTION=(ADDRESS_LIST=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            ' A full Oracle descriptor has no simple server key, so it is reduced to host, port
            ' and service name.
            Return OracleServer(connectionString)
        ElseIf (connectionString.IndexOf("Server=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return GetTerm(connectionString, "Server=")
        End If

        ' Data Source= is the default server key, used by SqlClient, OLE DB and most managed
        ' providers.
        Return GetTerm(connectionString, "Data Source=")

    End Function

    ''' <summary>
    ''' Like GetTerm, but also cuts the value at the first ")" so values inside Oracle descriptors
    ''' stop at their closing parenthesis.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Shared Function GetOracleTerm(ByVal s As String, ByVal name As String) As String

        ' GetTerm only stops at a semicolon, so for "(HOST=db1)(PORT=1522)..." it returns
        ' "db1)(PORT=1522)..." and the cut below leaves "db1".
        Dim result As String = GetTerm(s, name)
        If (result.IndexOf(")"c) >= 0) Then Return result.Substring(0, result.IndexOf(")"c))
        Return result

    End Function

    ''' <summary>
    ''' Turns an Oracle descriptor into host[:port]/service. Example: HOST=db1, PORT=1522,
    ''' SERVICE_NAME=orcl gives "db1:1522/orcl"; with PORT=1521 it gives "db1/orcl". Missing parts
    ''' become empty strings in the result.
    ''' </summary>
    Private Shared Function OracleServer(ByVal connectionString As String) As String

        Dim s As String = GetOracleTerm(connectionString, "HOST=")
        Dim p As String = GetOracleTerm(connectionString, "PORT=")
        Dim d As String = GetOracleTerm(connectionString, "SERVICE_NAME=")

        'Not going to return the port if it is the default port
        If String.Equals(p, "1521") Then Return s + "/" + d

        'Return the server, port and the database
        Return s + ":" + p + "/" + d

    End Function

    ''' <summary>
    ''' Returns the database name using the key that matches the string's layout; Nothing for null
    ''' or empty input.
    ''' </summary>
    Friend Shared Function Database(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        If (connectionString.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0 OrElse connectionString.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return GetTerm(connectionString, "Database=")
        ElseIf (connectionString.IndexOf("IBMDADB2", StringComparison.OrdinalIgnoreCase) > 0) Then
            Return GetTerm(connectionString, "Data Source=")
        ElseIf (connectionString.IndexOf("Database=", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return GetTerm(connectionString, "Database=")
        End If

        ' SqlClient and OLE DB strings name the database with Initial Catalog=, used when no other
        ' layout marker is found.
        Return GetTerm(connectionString, "Initial Catalog=")

    End Function

    ''' <summary>
    ''' Returns the first non-empty file name among the OLE DB and SqlClient attach keys, or Nothing
    ''' when neither is present.
    ''' </summary>
    Friend Shared Function FileName(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        For Each s As String In New String() {"Initial File Name=", "AttachDbFileName="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then Return result
        Next s

        Return Nothing

    End Function

    ''' <summary>
    ''' Synonyms are tried in order and the first non-empty value wins, so UID= takes precedence
    ''' over USER ID=, USERID= and USER=. All lookups are case-insensitive.
    ''' </summary>
    Friend Shared Function UserName(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        For Each s As String In New String() {"UID=", "USER ID=", "USERID=", "USER="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then Return result
        Next s

        Return Nothing

    End Function

    ''' <summary>
    ''' Same first-hit-wins search as UserName, with PWD= tried before PASSWORD=.
    ''' </summary>
    Friend Shared Function Password(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        For Each s As String In New String() {"PWD=", "PASSWORD="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then Return result
        Next s

        Return Nothing

    End Function

    ''' <summary>
    ''' True for a null or empty string. Otherwise the first key that has a value decides: TRUE,
    ''' SSPI or YES in any case give True, any other value gives False, and the second key is not
    ''' consulted. With neither key present the result is False.
    ''' </summary>
    Friend Shared Function IntergatedSecurity(ByVal connectionString As String) As Boolean

        'Empty connection string uses integrated security
        If String.IsNullOrEmpty(connectionString) Then Return True

        For Each s As String In New String() {"Integrated Security=", "Trusted_Connection="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then
                Select Case UCase(result)
                    Case "TRUE", "SSPI", "YES"
                        Return True
                    Case Else
                        Return False
                End Select
            End If
        Next s

        Return False

    End Function

    ''' <summary>
    ''' Only Encrypt= is read; TRUE or YES in any case give True, anything else, a missing key or an
    ''' empty string give False.
    ''' </summary>
    Friend Shared Function Encrypt(ByVal connectionString As String) As Boolean

        'Empty connection string result in a fail
        If String.IsNullOrEmpty(connectionString) Then Return False

        For Each s As String In New String() {"Encrypt="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then
                Select Case UCase(result)
                    Case "TRUE", "YES"
                        Return True
                    Case Else
                        Return False
                End Select
            End If
        Next s

        Return False

    End Function

    ''' <summary>
    ''' Reads TrustServerCertificate= with the same TRUE/YES rule as Encrypt.
    ''' </summary>
    Friend Shared Function Trust(ByVal connectionString As String) As Boolean

        'Empty connection string result in a fail
        If String.IsNullOrEmpty(connectionString) Then Return False

        For Each s As String In New String() {"TrustServerCertificate="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then
                Select Case UCase(result)
                    Case "TRUE", "YES"
                        Return True
                    Case Else
                        Return False
                End Select
            End If
        Next s

        Return False

    End Function

    ''' <summary>
    ''' The key includes its leading semicolon, so a CodePage setting at the very start of the
    ''' string is not found. Returns Nothing when absent.
    ''' </summary>
    Friend Shared Function CodePage(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        For Each s As String In New String() {";CodePage="}
            Dim result As String = GetTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then Return result
        Next s

        Return Nothing

    End Function

    ''' <summary>
    ''' Resolves a host name through DNS and prefers an address whose text contains a dot (an IPv4
    ''' address); otherwise the first address, or Nothing.
    ''' </summary>
    Private Shared Function HostIP(ByVal hostNameOrAddress As String) As String

        If (hostNameOrAddress Is Nothing) Then Return Nothing

        Try
            Dim ia As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses(hostNameOrAddress)
            For n As Integer = 0 To ia.Length - 1
                If ia(n).ToString().Contains(".") Then Return ia(n).ToString
            Next
            ' An empty address list returns Nothing rather than indexing ia(0).
            If ia.Length = 0 Then Return Nothing
            Return ia(0).ToString
        Catch ex As ArgumentException
            Return Nothing
        Catch ex As System.Net.Sockets.SocketException
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses GetOracleTerm so a PORT= inside an Oracle descriptor stops at ")". Because matching is
    ''' by substring, "Network Port=" also satisfies the "Port=" key.
    ''' </summary>
    Friend Shared Function Port(ByVal connectionString As String) As String

        If String.IsNullOrEmpty(connectionString) Then Return Nothing

        For Each s As String In New String() {"Port="}
            Dim result As String = GetOracleTerm(connectionString, s)
            If Not String.IsNullOrEmpty(result) Then Return result
        Next s

        Return Nothing

    End Function

    ''' <summary>
    ''' Puts port on the server name, keeping any "/" or "\" suffix. Example:
    ''' AddPort("db1:1522/orcl", "1600", ":") splits off "/orcl", drops ":1522" and returns
    ''' "db1:1600/orcl".
    ''' </summary>
    Friend Shared Function AddPort(ByVal server As String, ByVal port As String, ByVal delimiter As String) As String

        ' With no server the result is the delimiter and port alone, e.g. ":1600".
        If String.IsNullOrEmpty(server) Then Return delimiter + port

        Dim d As String
        ' Only a separator after the first character counts, and "/" is checked before "\", so a
        ' value with both is split at the "/".
        If (server.IndexOf("/"c) > 0) Then
            d = server.Substring(server.IndexOf("/"c))
            server = server.Substring(0, server.IndexOf("/"c))
        ElseIf (server.IndexOf("\"c) > 0) Then
            d = server.Substring(server.IndexOf("\"c))
            server = server.Substring(0, server.IndexOf("\"c))
        Else
            d = String.Empty
        End If

        'Remove possible port
        If (server.IndexOf(delimiter, StringComparison.Ordinal) > 0) Then server = server.Substring(0, server.IndexOf(delimiter, StringComparison.Ordinal))

        Return server + delimiter + port + d

    End Function

    ''' <summary>
    ''' Null-checked entry point for building a plain connection string; all layout work happens in
    ''' MakeConnectionString.
    ''' </summary>
    Friend Shared Function DatabaseConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String

        If provider Is Nothing Then Return Nothing
        Return DbConnectionStrings.MakeConnectionString(provider, server, database, fileName, userName, password, extended, encrypt, trust)

    End Function

    ''' <summary>
    ''' Builds a connection string and tags it with its access method: OLE DB strings get an OLEDB;
    ''' prefix and Persist Security Info=True, ODBC or DSN strings get ODBC;, and all others get the
    ''' provider ID unless they already start with it.
    ''' </summary>
    Friend Shared Function ExcelConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String

        If provider Is Nothing Then Return Nothing

        Dim result As String = DbConnectionStrings.MakeConnectionString(provider, server, database, fileName, userName, password, extended, encrypt, trust)
        If (result Is Nothing) Then Return Nothing

        If result.IndexOf("Provider=", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "OLEDB;" + result + ";Persist Security Info=True"
        If (result.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0 OrElse result.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0) Then Return "ODBC;" + result
        ' Web and Text strings already begin with ProviderID plus ";", so they are returned
        ' without a second prefix.
        If (result.StartsWith(provider.ProviderID + ";", StringComparison.Ordinal)) Then Return result

        Return provider.ProviderID + ";" + result

    End Function

    ''' <summary>
    ''' Builds a connection string in three steps: choose the security fragment from the class type
    ''' and provider type, write provider-specific keys in each driver's expected order, then append
    ''' extended text. Returns Nothing for a missing, not-initialized or unknown class type.
    ''' </summary>
    Private Shared Function MakeConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String

        If provider Is Nothing Then Return Nothing
        If provider.ProviderClassType = DbProviderClassType.NotInitialized Then Return Nothing
        If provider.ProviderClassType = DbProviderClassType.Unknown Then Return Nothing

        Dim securityString As String
        Dim output As Text.StringBuilder
        ' Web sources take the server value as both Data Source and Service Document Url and skip
        ' credentials.
        If provider.ProviderClassType = DbProviderClassType.Web Then Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0};Data Source={1};Service Document Url={1}", provider.ProviderID, server)

        'Text files
        If provider.ProviderClassType = DbProviderClassType.Text Then
            ' Text sources use only fileName and extended; a leading semicolon is added so
            ' extended joins the string as a separate pair.
            If Not String.IsNullOrEmpty(extended) AndAlso Not extended.StartsWith(";", StringComparison.Ordinal) Then extended = ";" + extended
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0};Data Source={1}{2}", provider.ProviderID, fileName, extended)
        End If

        'Find which group of providers the connection uses
        Select Case provider.ProviderClassType
            ' ODBC and DSN strings use UID/Pwd, or Trusted_Connection=Yes when no user name is
            ' given.
            Case DbProviderClassType.Dsn, DbProviderClassType.Odbc
                If Not String.IsNullOrEmpty(userName) Then
                    securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";Pwd={1};UID={0}", userName, password)
                Else
                    securityString = ";Trusted_Connection=Yes"
                End If
            Case Else
                Select Case provider.ProviderType
                    Case DbProviderType.SqlServerCeNet
                        If Not String.IsNullOrEmpty(password) Then
                            Dim passwordPair As New Text.StringBuilder()
                            ' AppendKeyValuePair writes the pair with connection-string quoting
                            ' and escaping, so a password containing ";" or quotes stays one
                            ' value.
                            Common.DbConnectionStringBuilder.AppendKeyValuePair(passwordPair, "Password", password)
                            securityString = ";" & passwordPair.ToString()
                        Else
                            securityString = ""
                        End If
                    Case DbProviderType.SqlServerCeOleDb
                        If Not String.IsNullOrEmpty(password) Then
                            ' The SQL Server CE OLE DB provider needs its SSCE: prefixed key; a
                            ' user name is not used.
                            securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";SSCE:Database Password={0}", password)
                        Else
                            securityString = ""
                        End If
                    Case DbProviderType.DB2Net
                        If Not String.IsNullOrEmpty(userName) Then
                            securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";UserID={0};Password={1}", userName, password)
                        Else
                            securityString = ";Integrated Security=SSPI"
                        End If
                    Case DbProviderType.NuoDbNet
                        If Not String.IsNullOrEmpty(userName) Then
                            securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";User={0};Password={1}", userName, password)
                        Else
                            securityString = ";Integrated Security=SSPI"
                        End If
                    ' Default fragment for remaining providers. The OracleNet, OracleOleDb and
                    ' DB2OleDb branches below may replace or rewrite it.
                    Case Else
                        If Not String.IsNullOrEmpty(userName) Then
                            securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";Password={1};User ID={0}", userName, password)
                        Else
                            securityString = ";Integrated Security=SSPI"
                        End If
                End Select
        End Select

        'Build the full connection string
        output = New Text.StringBuilder
        ' A DSN may already define the server or database, so these keys are added only when the
        ' provider's DsnServer or DsnDatabase is empty.
        If (provider.ProviderClassType = DbProviderClassType.Dsn) Then
            output.Append(provider.ProviderID)
            If String.IsNullOrEmpty(provider.DsnServer) AndAlso Not String.IsNullOrEmpty(server) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Server={0}", server)
            If String.IsNullOrEmpty(provider.DsnDatabase) AndAlso Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
            output.Append(securityString)
        Else
            Select Case provider.ProviderType
                Case DbProviderType.SqlServerNet
                    ' The managed SqlClient string has no provider prefix, and Data Source is
                    ' written even when server is empty.
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, "Data Source={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Initial Catalog={0}", database)
                    If Not String.IsNullOrEmpty(fileName) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";AttachDbFileName={0}", fileName)
                    output.Append(securityString)
                    If encrypt Then output.Append(";Encrypt=True")
                    If trust Then output.Append(";TrustServerCertificate=True")
                ' All three SQL Server OLE DB types share one layout and differ only in the
                ' ProviderID text.
                Case DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11
                    output.Append(provider.ProviderID)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Data Source={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Initial Catalog={0}", database)
                    If Not String.IsNullOrEmpty(fileName) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Initial File Name={0}", fileName)
                    output.Append(securityString)
                    If encrypt Then output.Append(";Encrypt=True")
                    If trust Then output.Append(";TrustServerCertificate=True")
                Case DbProviderType.SqlServerOdbc, DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
                    output.Append(provider.ProviderID)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Server={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                    If Not String.IsNullOrEmpty(fileName) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";AttachDbFileName={0}", fileName)
                    output.Append(securityString)
                    ' SQL Server ODBC drivers expect Encrypt=Yes, unlike the True used by
                    ' SqlClient and OLE DB.
                    If encrypt Then output.Append(";Encrypt=Yes")
                    If trust Then output.Append(";TrustServerCertificate=True")
                Case DbProviderType.SqlServerCeNet
                    ' SQL Server CE opens a file, so fileName is preferred and database is used
                    ' when no file name is given.
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, "Data Source={0}", If(String.IsNullOrEmpty(fileName), database, fileName))
                    output.Append(securityString)
                    ' Database encryption is requested only when a password is present, because
                    ' the password is what encrypts the file.
                    If encrypt AndAlso Not String.IsNullOrEmpty(password) Then output.Append(";Encrypt Database=True")
                Case DbProviderType.SqlServerCeOleDb
                    output.Append(provider.ProviderID)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Data Source={0}", If(String.IsNullOrEmpty(fileName), database, fileName))
                    output.Append(securityString)
                    If encrypt AndAlso Not String.IsNullOrEmpty(password) Then output.Append(";SSCE:Encrypt Database=True")
                Case DbProviderType.OracleNet
                    ' A user name of "/" with no password replaces the User ID/Password pair with
                    ' integrated security.
                    If (userName = "/" AndAlso String.IsNullOrEmpty(password)) Then securityString = ";Integrated Security=SSPI"
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, "Data Source={0}", server)
                    output.Append(securityString)
                Case DbProviderType.OracleOleDb
                    ' With no user name, OS authentication replaces the Integrated Security
                    ' fragment; "/" with no password keeps only User ID=/.
                    If (String.IsNullOrEmpty(userName)) Then
                        securityString = ";OSAuthent=1"
                    ElseIf (userName = "/" AndAlso String.IsNullOrEmpty(password)) Then
                        securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";User ID={0}", userName)
                    End If
                    output.Append(provider.ProviderID)
                    output.Append(securityString)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Data Source={0}", server)
                    ' PLSQLRSet=True is added unless extended already names PLSQLRSet, so the
                    ' later extended append does not repeat the key.
                    If String.IsNullOrEmpty(extended) OrElse extended.IndexOf("PLSQLRSet", StringComparison.OrdinalIgnoreCase) < 0 Then output.Append(";PLSQLRSet=True")
                Case DbProviderType.OracleOleDbMS
                    If (String.IsNullOrEmpty(userName)) Then
                        securityString = ";OSAuthent=1"
                    ElseIf (userName = "/" And String.IsNullOrEmpty(password)) Then
                        securityString = String.Format(Globalization.CultureInfo.InvariantCulture, ";User ID={0}", userName)
                    End If
                    output.Append(provider.ProviderID)
                    output.Append(securityString)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Data Source={0}", server)
                Case DbProviderType.OracleOdbc
                    output.Append(provider.ProviderID)
                    ' This Oracle ODBC layout keeps the server under DBQ=, which Server reads back
                    ' as its fallback.
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";DBQ={0}", server)
                    output.Append(securityString)
                Case DbProviderType.OracleOdbcMS
                    output.Append(provider.ProviderID)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Server={0}", server)
                    output.Append(securityString)
                Case DbProviderType.DB2OleDbMS
                    output.Append(provider.ProviderID)
                    output.Append(securityString)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Data Source={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Initial Catalog={0}", database)
                    ' server is "host", "host:port" or ":port". Example: "db2srv:446" resolves
                    ' "db2srv" through HostIP and sets port 446; with no colon the port defaults
                    ' to 50000; ":446" writes an empty address because CStr(Nothing) formats as
                    ' empty.
                    If String.IsNullOrEmpty(server) OrElse Not server.Contains(":") Then
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Network Address={0}", DbConnectionStrings.HostIP(server))
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Network Port={0}", "50000")
                    ElseIf server.IndexOf(":"c) = 0 Then
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Network Address={0}", CStr(Nothing))
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Network Port={0}", server.Substring(server.IndexOf(":"c) + 1))
                    Else
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Network Address={0}", DbConnectionStrings.HostIP(server.Substring(0, server.IndexOf(":"c))))
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Network Port={0}", server.Substring(server.IndexOf(":"c) + 1))
                    End If
                    ' The database name is also written as the package collection.
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Package Collection={0}", database)
                Case DbProviderType.DB2Net
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, "Server={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                    output.Append(securityString)
                Case DbProviderType.DB2OleDb
                    ' This OLE DB provider expects Pwd=, so the default fragment's Password= is
                    ' renamed; User ID= is kept.
                    securityString = securityString.Replace(";Password=", ";Pwd=")
                    output.Append(provider.ProviderID)
                    output.Append(securityString)
                    ' Database goes to Data Source and server to Location, the layout Server and
                    ' Database read back for IBMDADB2 strings.
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Data Source={0}", database)
                    output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Location={0}", server)
                    output.Append(";Mode=ReadWrite")
                Case DbProviderType.DB2Odbc
                    output.Append(provider.ProviderID)
                    ' Same host:port split as DB2OleDbMS, but the host name is written unresolved
                    ' and Protocol=TCPIP follows the port.
                    If String.IsNullOrEmpty(server) OrElse Not server.Contains(":") Then
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Hostname={0}", server)
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Port={0};Protocol=TCPIP", "50000")
                    ElseIf server.IndexOf(":"c) = 0 Then
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Hostname={0}", CStr(Nothing))
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Port={0};Protocol=TCPIP", server.Substring(server.IndexOf(":"c) + 1))
                    Else
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Hostname={0}", server.Substring(0, server.IndexOf(":"c)))
                        output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Port={0};Protocol=TCPIP", server.Substring(server.IndexOf(":"c) + 1))
                    End If
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                    output.Append(securityString)
                    ' LONGDATACOMPAT=1 is added unless extended already sets it, so the key is not
                    ' written twice.
                    If String.IsNullOrEmpty(extended) OrElse extended.IndexOf("LONGDATACOMPAT=", StringComparison.OrdinalIgnoreCase) < 0 Then output.Append(";LONGDATACOMPAT=1")
                Case DbProviderType.MySqlOdbc
                    output.Append(provider.ProviderID)
                    If Not String.IsNullOrEmpty(server) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Server={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                    output.Append(securityString)
                Case DbProviderType.MySqlNet
                    ' Managed MySQL and NuoDB strings place the security fragment before Database,
                    ' and Server is written only when given.
                    If Not String.IsNullOrEmpty(server) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, "Server={0}", server)
                    output.Append(securityString)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                Case DbProviderType.NuoDbOdbc
                    output.Append(provider.ProviderID)
                    If Not String.IsNullOrEmpty(server) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Server={0}", server)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                    output.Append(securityString)
                Case DbProviderType.NuoDbNet
                    If Not String.IsNullOrEmpty(server) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, "Server={0}", server)
                    output.Append(securityString)
                    If Not String.IsNullOrEmpty(database) Then output.AppendFormat(Globalization.CultureInfo.InvariantCulture, ";Database={0}", database)
                ' Not-initialized or unknown provider types write no keys, so the result holds
                ' only extended text, or is empty.
                Case DbProviderType.NotInitialized, DbProviderType.Unknown
                Case Else
                    ' Any provider type without a layout here raises
                    ' UnsupportedDbFeaturesException instead of returning a partial string.
                    Throw New UnsupportedDbFeaturesException(provider.ProviderType)
            End Select
        End If

        ' Extended text is always last, so its keys come after, and do not replace, the generated
        ' ones.
        If Not String.IsNullOrEmpty(extended) Then output.Append(";" + extended)
        Return output.ToString

    End Function

#End Region

End Class
