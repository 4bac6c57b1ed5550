' Loads connection strings from any .config file into a DataTable and writes the table's edits
' back to that file. Enabled entries live in the standard connectionStrings section and disabled
' ones in a custom disabledConnectionStrings section, and the Enabled column tells them apart.
' SaveConfiguration relies on the row states and Original values that OpenConfiguration leaves
' behind, so a table must be opened before it is saved. After saving, the file is reopened, which
' rebuilds the table and resets its row states. The protection provider name is passed ByRef
' through both calls so a file's encryption is kept across a save.
Imports System.Configuration
Imports System.Globalization

Public NotInheritable Class ConnectionConfiguration
    ''' <summary>
    ''' Title shown on the message boxes raised while loading.
    ''' </summary>
    Friend Shared Property AppTitle() As String = "gConnectionManager"
    Private Const ConnectionStringsSectionName As String = "connectionStrings"
    Private Const DisableConnectionStringsSectionName As String = "disabledConnectionStrings"
    Friend Const DataProtectionConfigurationProvider As String = "DataProtectionConfigurationProvider"
    ''' <summary>
    ''' Name under which AddUserProtectProvider registers a per-user DPAPI provider in the edited
    ''' file.
    ''' </summary>
    Friend Const UserProtectionConfigurationProvider As String = "UserDataProtectionConfigurationProvider"

    Private Sub New()
    End Sub

    Friend Shared Sub OpenConfiguration(ByVal fileName As String, ByVal dt As DataTable, ByRef protectionProviderName As String)
        ' Rows are cleared before the name check, so an empty file name gives an empty table and
        ' leaves protectionProviderName with its incoming value.
        InitializeTable(dt)
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        ' Reset so that AddConnections takes the provider of the first protected section it meets;
        ' the main section is read first, so its provider wins.
        protectionProviderName = Nothing
        Try
            Dim exeFile As New ExeConfigurationFileMap()
            exeFile.ExeConfigFilename = fileName
            Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(exeFile, ConfigurationUserLevel.None)
            Dim mainSection As ConnectionStringsSection = config.ConnectionStrings
            Dim disabledSection As ConnectionStringsSection = FindDisableConnectionStringsSection(config, DisableConnectionStringsSectionName)
            AddConnections(dt, mainSection, True, protectionProviderName)
            AddConnections(dt, disabledSection, False, protectionProviderName)
            ' Marks loaded rows Unchanged so that SaveConfiguration can read their Original Name
            ' and Enabled values to find each row's entry in the file. If reading throws, this is
            ' skipped and rows already added stay Added.
            dt.AcceptChanges()
        Catch ex As ConfigurationErrorsException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, AppTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the table's edits in two passes: the first walks the existing entries of both
    ''' sections and deletes, moves or rewrites those matched to rows, and the second adds each
    ''' remaining row to the section its Enabled value picks.
    ''' </summary>
    Friend Shared Sub SaveConfiguration(ByVal fileName As String, ByVal dt As DataTable, ByRef protectionProviderName As String)
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        ' copy changed rows
        Dim changedRows As New Dictionary(Of String, DataRow)()
        For Each dr As DataRow In dt.Rows
            Select Case dr.RowState
                Case DataRowState.Unchanged, DataRowState.Deleted, DataRowState.Modified
                    ' Each loaded row is keyed by where it came from: section name, "+", original
                    ' name, so an enabled row loaded as "Main" gets "connectionStrings+Main".
                    ' Added rows are left out, since they have no Original version and no entry in
                    ' the file yet.
                    changedRows((If(CBool(dr("Enabled", DataRowVersion.Original)), ConnectionStringsSectionName, DisableConnectionStringsSectionName)) + "+" & dr("Name", DataRowVersion.Original).ToString()) = dr
                    Exit Select
            End Select
        Next

        Try
            Dim exeFile As New ExeConfigurationFileMap()
            exeFile.ExeConfigFilename = fileName
            Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(exeFile, ConfigurationUserLevel.None)
            ' add protect provider to configuration
            If String.IsNullOrEmpty(protectionProviderName) Then
            ElseIf String.Equals(protectionProviderName, DataProtectionConfigurationProvider) Then
            ElseIf String.Equals(protectionProviderName, UserProtectionConfigurationProvider) Then
                ' The per-user provider has to exist in the file's configProtectedData before
                ' ProtectSection below can use its name.
                AddUserProtectProvider(config)
            End If
            Dim mainSection As ConnectionStringsSection = config.ConnectionStrings
            Dim disabledSection As ConnectionStringsSection = FindDisableConnectionStringsSection(config, DisableConnectionStringsSectionName)
            ' Nothing comes back when the section is missing, unreadable or of another type; a
            ' fresh section gives disabled rows a place, and it is removed again before saving if
            ' it stays empty.
            If disabledSection Is Nothing Then
                ' create a section to disable connections
                disabledSection = New ConnectionStringsSection()
                config.Sections.Add(DisableConnectionStringsSectionName, disabledSection)
            End If
            ' remove and/or update modified connections. Store list of existing connections
            Dim updatedList As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each section As ConnectionStringsSection In New ConnectionStringsSection() {mainSection, disabledSection}
                Dim sectionName As String = section.SectionInformation.SectionName
                ' Both sections get the same protection: a provider name encrypts them, and an
                ' empty one decrypts any section already protected.
                If Not String.IsNullOrEmpty(protectionProviderName) Then
                    section.SectionInformation.ProtectSection(protectionProviderName)
                ElseIf section.SectionInformation.IsProtected Then
                    section.SectionInformation.UnprotectSection()
                End If
                ' Walks from the end because RemoveAt shifts later entries down; walking forward
                ' would skip the entry after each removal.
                For index As Integer = section.ConnectionStrings.Count - 1 To 0 Step -1
                    Dim connection As ConnectionStringSettings = section.ConnectionStrings(index)
                    ' Entries with no source file are never loaded into the table, so they are
                    ' skipped here too. Mono gives no source for any entry; there an entry counts
                    ' when it is present in the opened file.
                    If String.IsNullOrEmpty(connection.ElementInformation.Source) AndAlso Not connection.ElementInformation.IsPresent Then
                        Continue For
                    End If
                    ' Mono writes back only the sections whose entries changed and drops the others;
                    ' touching each entry of the file keeps its section.
                    connection.ConnectionString = connection.ConnectionString
                    ' if connection is not in the source list then typed in ConfigEditor manually, untouch it
                    Dim changedDataRow As DataRow = Nothing
                    ' An entry with no matching row is kept as it is and recorded.
                    If Not changedRows.TryGetValue(sectionName + "+" & connection.Name, changedDataRow) Then
                        updatedList.Add(sectionName + "+" & connection.Name)
                        Continue For
                    End If
                    If changedDataRow.RowState = DataRowState.Deleted Then
                        section.ConnectionStrings.RemoveAt(index)
                        Continue For
                    End If
                    ' it may be changed, while enabled/disabled state is not
                    If Not String.Equals(If(CBool(changedDataRow("Enabled", DataRowVersion.Current)), ConnectionStringsSectionName, DisableConnectionStringsSectionName), sectionName, StringComparison.OrdinalIgnoreCase) Then
                        section.ConnectionStrings.RemoveAt(index)
                        Continue For
                    End If
                    If changedDataRow.RowState = DataRowState.Modified Then
                        Try
                            connection.Name = CStr(changedDataRow("Name"))
                            connection.ProviderName = CStr(changedDataRow("ProviderName"))
                            connection.ConnectionString = CStr(changedDataRow("ConnectionString"))
                            ' The entry is renamed in place; recording its new key stops the add
                            ' pass from adding it again.
                            updatedList.Add(sectionName + "+" & connection.Name)
                        Catch ex As ConfigurationErrorsException
                            MsgBox(ex.Message)
                        End Try
                        Continue For
                    End If
                    updatedList.Add(sectionName + "+" & connection.Name)
                Next
            Next

            ' add all new connections
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Deleted Then
                    Continue For
                End If
                ' find section
                Dim section As ConnectionStringsSection = (If(CBool(dr("Enabled")), mainSection, disabledSection))
                ' find a connection
                If updatedList.Contains(section.SectionInformation.SectionName + "+" & CStr(dr("Name"))) Then
                    Continue For
                End If
                ' add to list
                If dr.RowState <> DataRowState.Deleted Then
                    ' it is Added or Modified
                    Dim cs As New ConnectionStringSettings(CStr(dr("Name")), CStr(dr("ConnectionString")), CStr(dr("ProviderName")))
                    section.ConnectionStrings.Add(cs)
                    updatedList.Add(section.SectionInformation.SectionName + "+" & cs.Name)
                End If
            Next
            ' clear all connections node
            If disabledSection.ConnectionStrings.Count = 0 Then
                config.Sections.Remove(DisableConnectionStringsSectionName)
            End If

            config.Save()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

        ' Reloading runs even when saving failed, so the table and protectionProviderName always
        ' match what the file holds.
        OpenConfiguration(fileName, dt, protectionProviderName)
    End Sub

    ''' <summary>
    ''' Registers a DPAPI provider under the per-user name with machine protection off, so
    ''' encryption is tied to the current user. An existing provider of that name is removed first,
    ''' so repeated saves replace it; configuration errors here are caught and ignored.
    ''' </summary>
    Friend Shared Sub AddUserProtectProvider(ByVal config As Configuration)
        Try
            Dim configProtectedData As ProtectedConfigurationSection = DirectCast(config.GetSection("configProtectedData"), ProtectedConfigurationSection)
            Dim myProviderSettings As New ProviderSettings(UserProtectionConfigurationProvider, "System.Configuration.DpapiProtectedConfigurationProvider")
            myProviderSettings.Parameters("description") = "Uses CryptProtectData and CryptUnProtectData Windows APIs to encrypt and decrypt"
            myProviderSettings.Parameters("useMachineProtection") = "false"
            myProviderSettings.Parameters("keyEntropy") = ""
            configProtectedData.Providers.Remove(UserProtectionConfigurationProvider)
            configProtectedData.Providers.Add(myProviderSettings)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    ''' <summary>
    ''' Gives the named section only when it reads without error and is a ConnectionStringsSection;
    ''' a read error is shown to the user and, like a missing or differently typed section, yields
    ''' Nothing.
    ''' </summary>
    Private Shared Function FindDisableConnectionStringsSection(ByVal config As Configuration, ByVal sectionName As String) As ConnectionStringsSection
        Dim connSection As Object
        Try
            connSection = config.GetSection(sectionName)
        Catch ex As ConfigurationErrorsException
            MsgBox(LocalizationManager.GetString("The configuration file has the error in the {0} section:", sectionName) + ControlChars.CrLf & ControlChars.CrLf & ex.Message, MsgBoxStyle.Exclamation, AppTitle)
            Return Nothing
        End Try
        Return If(connSection IsNot Nothing AndAlso TypeOf connSection Is ConnectionStringsSection, DirectCast(connSection, ConnectionStringsSection), Nothing)
    End Function

    ''' <summary>
    ''' Adds one row per entry of the section, all with the given Enabled value; a Nothing section
    ''' adds nothing.
    ''' </summary>
    Private Shared Sub AddConnections(ByVal dt As DataTable, ByVal section As ConnectionStringsSection, ByVal isEnabled As Boolean, ByRef protectionProviderName As String)
        If section Is Nothing Then
            Return
        End If

        ' Only the first protected section seen sets the name; a name already held is kept.
        If section.SectionInformation.IsProtected AndAlso String.IsNullOrEmpty(protectionProviderName) Then
            protectionProviderName = section.SectionInformation.ProtectionProvider.Name
        End If

        If section.ConnectionStrings Is Nothing Then
            Return
        End If

        For Each connection As ConnectionStringSettings In section.ConnectionStrings
            ' skip all user strings (under Mono, those not present in the opened file)
            If String.IsNullOrEmpty(connection.ElementInformation.Source) AndAlso Not connection.ElementInformation.IsPresent Then
                Continue For
            End If

            Dim dr As DataRow = dt.NewRow()
            dr("Enabled") = isEnabled
            dr("Name") = connection.Name
            dr("ProviderName") = connection.ProviderName
            dr("ConnectionString") = connection.ConnectionString

            ' A row that breaks the table's constraints, such as a missing value in a column that
            ' disallows nulls, is dropped and loading goes on.
            Try
                dt.Rows.Add(dr)
            Catch ex As ConstraintException
            Catch ex As NoNullAllowedException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns baseName plus the smallest number from 1 to 10000 not used in the column by a
    ''' non-deleted row: with "Connection1" and "Connection2" taken and base "Connection", it gives
    ''' "Connection3". Matching is case-sensitive, and when all 10000 are taken the bare baseName
    ''' comes back even if it is in use.
    ''' </summary>
    Friend Shared Function GetNewName(ByVal dt As DataTable, ByVal columnName As String, ByVal baseName As String) As String
        Dim existingNames As New HashSet(Of String)()
        For Each dr As DataRow In dt.Rows
            If dr.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(dr(columnName)) Then
                existingNames.Add(CStr(dr(columnName)))
            End If
        Next

        Dim i As Integer = 1
        Do While i <= 10000
            If Not existingNames.Contains(baseName + i.ToString("G", CultureInfo.InvariantCulture)) Then
                Return baseName + i.ToString("G", CultureInfo.InvariantCulture)
            End If
            i += 1
        Loop
        Return baseName
    End Function

    ''' <summary>
    ''' Rows are cleared on every call, but the schema is built only for a table with no columns
    ''' yet; a table that already has columns keeps them.
    ''' </summary>
    Private Shared Sub InitializeTable(ByVal dt As DataTable)
        dt.Clear()
        If dt.Columns.Count > 0 Then
            Return
        End If

        dt.Columns.AddRange(New DataColumn() {New DataColumn("ID", Type.[GetType]("System.Int32")), New DataColumn("Enabled", Type.[GetType]("System.Boolean")), New DataColumn("Name", Type.[GetType]("System.String")), New DataColumn("ProviderName", Type.[GetType]("System.String")), New DataColumn("ConnectionString", Type.[GetType]("System.String"))})
        ' ID is an auto-numbered primary key, so equal names are allowed; Enabled defaults to
        ' False, and no column accepts nulls, so the other values must be set before a row is
        ' added.
        dt.Columns(0).AutoIncrement = True
        dt.Columns(1).DefaultValue = False
        For Each dc As DataColumn In dt.Columns
            dc.AllowDBNull = False
        Next
        dt.PrimaryKey = New DataColumn() {dt.Columns(0)}
    End Sub
End Class
