' Reads the settings of a named ODBC data source from the Windows registry, falling back to
' db2cli.ini in the user's profile. Each lookup strips an optional DSN= prefix and tries the
' current user's ODBC.INI entry before the machine-wide one. Several alternative property names
' are tried, and the first non-empty value wins. The ini file is read through the native
' GetPrivateProfileString, with the data source name as the section.
Imports System.Text
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices

Friend NotInheritable Class OdbcTools
    ''' <summary>
    ''' Buffer length in characters for a single ini value, passed to the native call as the buffer
    ''' size.
    ''' </summary>
    Private Const MAX_ENTRY As Integer = 32768

    Private Sub New()
    End Sub

    Friend Shared Function DsnServer(dsnName As String) As String
        ' DBAlias appears in both the server and the database lists, so when the earlier names are
        ' absent, both lookups can return the same value.
        Return DsnProperty(dsnName, {"Server",
                                     "DBAlias",
                                     "DBQ",
                                     "ServerName",
                                     "Hostname"})
    End Function

    Friend Shared Function DsnDatabase(dsnName As String) As String
        Return DsnProperty(dsnName, {"Database",
                                     "DBAlias",
                                     "Initial Catalog"})
    End Function

    Friend Shared Function DsnIntegratedSecurity(dsnName As String) As Boolean
        Dim result As String
        Dim name As String
        For Each name In {"Trusted_Connection",
                          "Integrated Security"}
            ' The first name with a non-empty value decides the result. YES, True or T in any
            ' letter case gives True, and any other value gives False without checking the
            ' remaining name.
            result = DsnRegistryProperty(dsnName, name)

            If Not String.IsNullOrEmpty(result) Then
                If String.Equals(result, "YES", StringComparison.OrdinalIgnoreCase) Or
                   String.Equals(result, "True", StringComparison.OrdinalIgnoreCase) Or
                   String.Equals(result, "T", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return False
    End Function

    Friend Shared Function DsnUserName(dsnName As String) As String
        Return DsnProperty(dsnName, {"UID",
                                     "User ID",
                                     "UserID",
                                     "UserName",
                                     "LastUser"})
    End Function

    Friend Shared Function DsnPassword(dsnName As String) As String
        Dim result As String
        Dim name As String
        For Each name In {"PWD",
                          "Password"}
            result = DsnRegistryProperty(dsnName, name)

            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        Next

        ' After both registry names, only the PWD key is tried in the ini file.
        Return DsnDB2Property(dsnName, "PWD")
    End Function

    Friend Shared Function DsnProperty(dsnName As String,
                                       propertyNames As String()) As String
        ' For example, "DSN=Sales" is looked up as "Sales".
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        Dim result As String
        Dim name As String
        ' Every name is tried in the registry before any is tried in the ini file. A registry hit
        ' on a later name therefore wins over an ini hit on an earlier one.
        For Each name In propertyNames
            result = DsnRegistryProperty(dsnName, name)

            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        Next

        Dim fileName As String = DB2IniFile()
        If String.IsNullOrEmpty(fileName) Then
            Return Nothing
        End If

        Dim value As String
        For Each name In propertyNames
            value = IniReadString(fileName, dsnName, name, Nothing)

            If Not String.IsNullOrEmpty(value) Then
                Return value
            End If
        Next

        Return Nothing
    End Function

    Friend Shared Function DsnRegistryProperty(dsnName As String,
                                               propertyName As String) As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        ' Registry.GetValue returns Nothing when the key does not exist, so a missing user entry
        ' falls through to the machine entry.
        Dim value As String = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\" & dsnName,
                                                     propertyName, Nothing))
        If String.IsNullOrEmpty(value) Then
            value = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\" & dsnName,
                                           propertyName, Nothing))
        End If

        Return value
    End Function

    Friend Shared Function DsnDB2Property(dsnName As String,
                                          propertyName As String) As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        Dim fileName As String = DB2IniFile()
        If String.IsNullOrEmpty(fileName) Then
            Return Nothing
        End If

        Return IniReadString(fileName, dsnName, propertyName, Nothing)
    End Function

    Friend Shared Function DB2IniFile() As String
        ' The ini fallback is used only when this file exists in the profile folder. Otherwise
        ' those lookups return Nothing.
        Dim value As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile) +
                              "\db2cli.ini"

        If File.Exists(value) Then
            Return value
        End If

        Return Nothing
    End Function

    Friend Shared Function DsnDriver(dsnName As String) As String
        If String.IsNullOrEmpty(dsnName) Then
            Return Nothing
        End If

        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        ' The ODBC Data Sources key maps each data source name to its driver name, and user
        ' entries are checked before machine entries.
        Dim result As String = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources",
                                                      dsnName, Nothing))
        If String.IsNullOrEmpty(result) Then
            result = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources",
                                            dsnName, Nothing))
        End If

        Return result
    End Function

    Friend Shared Function OdbcDriverFile(dsnName As String) As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        ' Reads the Driver value of the ODBCINST.INI key named by the argument, then tries the
        ' Wow6432Node copy, where 64-bit Windows keeps 32-bit registrations.
        Dim result As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\" & dsnName,
                                                      "Driver", Nothing))
        If String.IsNullOrEmpty(result) Then
            result = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ODBC\ODBCINST.INI\" & dsnName,
                                            "Driver", Nothing))
        End If

        Return result
    End Function

    Private Shared Function IniReadString(fileName As String, section As String, key As String, defVal As String) _
            As String
        Dim value As StringBuilder = New StringBuilder(MAX_ENTRY)
        ' The native call returns the number of characters copied, so zero gives an empty string
        ' instead of the buffer contents.
        If 0 = NativeMethods.GetPrivateProfileString(section, key, defVal, value, MAX_ENTRY, fileName) Then
            Return String.Empty
        End If

        Return value.ToString()
    End Function

    Private NotInheritable Class NativeMethods
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Unicode marshalling fills the StringBuilder, whose capacity is passed separately as
        ''' nSize.
        ''' </summary>
        <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
        Friend Shared Function GetPrivateProfileString(lpApplicationName As String, lpKeyName As String,
                                                       lpDefault As String, lpReturnedString As StringBuilder,
                                                       nSize As Integer, lpFileName As String) As Integer
        End Function
    End Class
End Class
