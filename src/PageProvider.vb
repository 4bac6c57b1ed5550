' A wizard page that lets the user pick a database provider from ProviderList, shown in
' TableProviders. Reload binds the list once. When the page is shown, the row matching the current
' connection's provider is selected. Confirm passes the chosen provider to ChangeProvider, which
' swaps connection strings per server type through LastConnectionStrings and then applies DSN
' settings in LoadFromDSN.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class PageProvider
#Region " Properties "

    ''' <summary>
    ''' The same list backs the grid rows and the comment text box binding, so a grid row index is
    ''' also a list index.
    ''' </summary>
    Friend ReadOnly Property ProviderList() As BindingList(Of DbProviderInfo)
        Get
            Return m_ProviderList
        End Get
    End Property
    Private m_ProviderList As New BindingList(Of DbProviderInfo)()

#End Region

    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(Me.ParentForm, TableProviders)
    End Sub

    Friend Overrides Function Confirm() As Boolean
        ChangeProvider(SelectedProvider())
        Return True
    End Function

    ''' <summary>
    ''' An empty grid falls back to SqlServerOleDbProvider, and a grid with no selection uses the
    ''' first list entry.
    ''' </summary>
    Private Function SelectedProvider() As DbProvider
        If TableProviders.Rows.Count = 0 Then
            Return DbProviders.SqlServerOleDbProvider
        ElseIf TableProviders.SelectedRows.Count = 0 Then
            Return Me.ProviderList(0).Provider
        Else
            Return Me.ProviderList(Me.TableProviders.SelectedRows(0).Index).Provider
        End If
    End Function

    Friend Overrides Sub Reload()
        ' A set DataSource means binding already ran; adding the Text binding a second time would
        ' fail.
        If TableProviders.DataSource IsNot Nothing Then
            Return
        End If

        TableProviders.AutoGenerateColumns = False
        TableProviders.DataSource = ProviderList
        TextBoxProviderComment.DataBindings.Add("Text", ProviderList, "Message")

        ' A specific provider is replaced by its generic counterpart whenever the two IDs differ,
        ' ignoring case.
        If Not String.Equals(ConnectionData.Connection.Provider.ProviderID, ConnectionData.Connection.Provider.ProviderGenericID, StringComparison.OrdinalIgnoreCase) Then
            ConnectionData.Connection.Provider = DbProviders.GetProvider(ConnectionData.Connection.Provider.ProviderGenericID)
        End If

        Me.StepComplete = ProviderList.Count > 0 AndAlso ConnectionData.Connection.Provider.ProviderType <> DbProviderType.NotInitialized

    End Sub

#Region " Control Events "

    Private Sub PageProvider_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            If TableProviders.RowCount = 0 Then
                Return
            End If

            ' The exact provider is looked up first. If the result is index 0, the first entry
            ' with the same ProviderType is used, and index 0 stays as the fallback.
            Dim provID As Integer = 0
            For i As Integer = 0 To ProviderList.Count - 1
                If DbProvider.Equals(ProviderList(i).Provider, ConnectionData.Connection.Provider) Then
                    provID = i
                    Exit For
                End If
            Next

            If provID = 0 Then
                For i As Integer = 0 To ProviderList.Count - 1
                    If ProviderList(i).Provider.ProviderType = ConnectionData.Connection.Provider.ProviderType Then
                        provID = i
                        Exit For
                    End If
                Next
            End If

            ' Scrolling before selecting keeps the chosen row visible, and the comment box then
            ' shows that row's message.
            TableProviders.FirstDisplayedScrollingRowIndex = provID
            TableProviders.Rows(provID).Selected = True

            TextBoxProviderComment.Text = ProviderList(TableProviders.SelectedRows(0).Index).Message
            Me.StepComplete = True
        End If
    End Sub

    Private Sub TableProviders_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableProviders.SelectionChanged
    End Sub

#End Region

    ''' <summary>
    ''' This holds the last connection string used for each server type, so switching back restores
    ''' it.
    ''' </summary>
    Private LastConnectionStrings As New Dictionary(Of DbServerType, String)()

    Friend Sub ChangeProvider(ByVal provider As DbProvider)
        With ConnectionData.Connection
            ' The current string is saved under the current provider's server type before any
            ' switch.
            If Not String.IsNullOrEmpty(.ExcelConnectionString) Then
                LastConnectionStrings(.Provider.Server.ServerType) = .ExcelConnectionString
            End If

            ' The same server only swaps the provider. A different server restores a saved string
            ' or starts from the provider ID, and MySql also gets localhost and root.
            If DbServer.Equals(.Provider.Server, provider.Server) Then
                .Provider = provider
            ElseIf LastConnectionStrings.ContainsKey(provider.Server.ServerType) Then
                .ExcelConnectionString = LastConnectionStrings(provider.Server.ServerType)
            Else
                .ExcelConnectionString = provider.ProviderID
                Select Case provider.Server.ServerType
                    Case DbServerType.MySql
                        .Server = "localhost"
                        .UserName = "root"
                End Select
            End If

            LoadFromDSN()

        End With
    End Sub

    Private Sub LoadFromDSN()
        With ConnectionData
            ' Only DSN providers are affected, and only non-empty DSN values overwrite the
            ' connection.
            If Not .Connection.Provider.IsDsn Then
                Return
            End If

            Dim dsnInfo As String = .Connection.Provider.DsnServer
            If Not String.IsNullOrEmpty(dsnInfo) Then
                .Connection.Server = dsnInfo
            End If
            If .Connection.Provider.DsnIntegratedSecurity Then
                .Connection.IntegratedSecurity = True
            Else
                dsnInfo = .Connection.Provider.DsnUserName
                If Not String.IsNullOrEmpty(dsnInfo) Then
                    ' A changed user name clears the password unless the DSN supplies one just
                    ' below.
                    If .Connection.UserName <> dsnInfo Then
                        .Connection.UserName = dsnInfo
                        .Connection.Password = Nothing
                    End If
                End If

                dsnInfo = .Connection.Provider.DsnPassword
                If Not String.IsNullOrEmpty(dsnInfo) Then
                    .Connection.Password = dsnInfo
                End If
            End If

            dsnInfo = .Connection.Provider.DsnDatabase
            If Not String.IsNullOrEmpty(dsnInfo) Then
                .Connection.Database = dsnInfo
            End If
        End With
    End Sub

End Class
