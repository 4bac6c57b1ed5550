Imports System.ComponentModel

''' <summary>
''' Connection wizard: the provider page, then the connection page. The caller sets the
''' connection through ConnectionData before it shows the form and reads it back after OK.
''' </summary>
Public Class FormConnect
    Private ReadOnly _ConnectionData As New DbConnectionData()
    Private ReadOnly Pages As New List(Of PageBase)
    Private PageIndex As Integer = -1

    Public Sub New()
        InitializeComponent()
        ' The wizard hides the .NET SQL Server provider, so a SQL Server OLE DB connection is
        ' handed back through SqlClient.
        DbObjectConnection.ChangeSqlOleDbToNet = True

        ' The first ProviderList call clears the provider cache, so the list is filled before the
        ' caller sets its connection string.
        Dim providers As New List(Of DbProvider)
        For Each provider As DbProvider In DbProviders.ProviderList()
            If provider.ShowInConnectionWizard AndAlso provider.Installed Then providers.Add(provider)
        Next
        providers.Sort(New DbProviderComparer())
        Dim pageProvider As New PageProvider()
        For Each provider As DbProvider In providers
            pageProvider.ProviderList.Add(New DbProviderInfo(provider))
        Next

        For Each page As PageBase In New PageBase() {pageProvider, New PageConnectDB()}
            page.ConnectionData = _ConnectionData
            page.UpdateButtons = AddressOf UpdateButtons
            page.ShowHelp = AddressOf ShowHelp
            page.Dock = DockStyle.Fill
            page.Visible = False
            PanelPages.Controls.Add(page)
            Pages.Add(page)
        Next
    End Sub

    Public ReadOnly Property ConnectionData() As DbConnectionData
        Get
            Return _ConnectionData
        End Get
    End Property

    Private Sub FormConnect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.MinimumSize = Me.Size
        ShowPage(0)
        LocalizationManager.Load(Me)
    End Sub

    Private Sub ShowPage(ByVal index As Integer)
        If PageIndex >= 0 Then Pages(PageIndex).Visible = False
        PageIndex = index
        Pages(index).Reload()
        Pages(index).Visible = True
        Pages(index).AutoResize()
        UpdateButtons()
    End Sub

    Private Sub UpdateButtons()
        If PageIndex < 0 Then Return
        Dim page As PageBase = Pages(PageIndex)
        Dim isLast As Boolean = PageIndex = Pages.Count - 1
        ButtonBack.Enabled = PageIndex > 0
        ButtonNext.Enabled = Not isLast AndAlso page.StepComplete AndAlso page.HasNextStep
        ButtonOK.Enabled = isLast AndAlso page.StepComplete
        Me.AcceptButton = If(isLast, ButtonOK, ButtonNext)
    End Sub

    Private Sub ShowHelp()
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
    End Sub

    Private Sub ButtonBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBack.Click
        If PageIndex > 0 Then ShowPage(PageIndex - 1)
    End Sub

    Private Sub ButtonNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNext.Click
        Dim page As PageBase = Pages(PageIndex)
        If PageIndex < Pages.Count - 1 AndAlso page.StepComplete AndAlso page.HasNextStep AndAlso page.Confirm() Then ShowPage(PageIndex + 1)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' Text bindings write to the connection on validation.
        Me.ValidateChildren()
        If PageIndex = Pages.Count - 1 AndAlso Pages(PageIndex).Confirm() Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.HelpButtonClicked
        ShowHelp()
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ShowHelp()
        hlpevent.Handled = True
    End Sub
End Class
