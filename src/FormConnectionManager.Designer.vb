<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConnectionManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConnectionManager))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ButtonFileNew = New System.Windows.Forms.ToolStripButton()
        Me.ButtonFileOpen = New System.Windows.Forms.ToolStripButton()
        Me.ButtonFileSave = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ButtonEditCut = New System.Windows.Forms.ToolStripButton()
        Me.ButtonEditCopy = New System.Windows.Forms.ToolStripButton()
        Me.ButtonEditPaste = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripComboBoxProtection = New System.Windows.Forms.ToolStripComboBox()
        Me.TableConnections = New System.Windows.Forms.DataGridView()
        Me.ColumnEnable = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnProviderName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnConnectionString = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnChange = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.PanelTopLine = New System.Windows.Forms.Panel()
        Me.MenuItemFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileReopen = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemEditCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemEditCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemEditPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.TableConnections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 420)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(624, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(101, 17)
        Me.ToolStripStatusLabel1.Text = "Opened file name"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ButtonFileNew, Me.ButtonFileOpen, Me.ButtonFileSave, Me.toolStripSeparator6, Me.ButtonEditCut, Me.ButtonEditCopy, Me.ButtonEditPaste, Me.ToolStripSeparator2, Me.ToolStripComboBoxProtection})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(624, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.TabStop = True
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ButtonFileNew
        '
        Me.ButtonFileNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonFileNew.Image = CType(resources.GetObject("ButtonFileNew.Image"), System.Drawing.Image)
        Me.ButtonFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonFileNew.Name = "ButtonFileNew"
        Me.ButtonFileNew.Size = New System.Drawing.Size(23, 22)
        Me.ButtonFileNew.Text = "&New"
        '
        'ButtonFileOpen
        '
        Me.ButtonFileOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonFileOpen.Image = CType(resources.GetObject("ButtonFileOpen.Image"), System.Drawing.Image)
        Me.ButtonFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonFileOpen.Name = "ButtonFileOpen"
        Me.ButtonFileOpen.Size = New System.Drawing.Size(23, 22)
        Me.ButtonFileOpen.Text = "&Open"
        '
        'ButtonFileSave
        '
        Me.ButtonFileSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonFileSave.Image = CType(resources.GetObject("ButtonFileSave.Image"), System.Drawing.Image)
        Me.ButtonFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonFileSave.Name = "ButtonFileSave"
        Me.ButtonFileSave.Size = New System.Drawing.Size(23, 22)
        Me.ButtonFileSave.Text = "&Save"
        '
        'toolStripSeparator6
        '
        Me.toolStripSeparator6.Name = "toolStripSeparator6"
        Me.toolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonEditCut
        '
        Me.ButtonEditCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonEditCut.Image = CType(resources.GetObject("ButtonEditCut.Image"), System.Drawing.Image)
        Me.ButtonEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonEditCut.Name = "ButtonEditCut"
        Me.ButtonEditCut.Size = New System.Drawing.Size(23, 22)
        Me.ButtonEditCut.Text = "C&ut"
        '
        'ButtonEditCopy
        '
        Me.ButtonEditCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonEditCopy.Image = CType(resources.GetObject("ButtonEditCopy.Image"), System.Drawing.Image)
        Me.ButtonEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonEditCopy.Name = "ButtonEditCopy"
        Me.ButtonEditCopy.Size = New System.Drawing.Size(23, 22)
        Me.ButtonEditCopy.Text = "&Copy"
        '
        'ButtonEditPaste
        '
        Me.ButtonEditPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonEditPaste.Image = CType(resources.GetObject("ButtonEditPaste.Image"), System.Drawing.Image)
        Me.ButtonEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonEditPaste.Name = "ButtonEditPaste"
        Me.ButtonEditPaste.Size = New System.Drawing.Size(23, 22)
        Me.ButtonEditPaste.Text = "&Paste"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripComboBoxProtection
        '
        Me.ToolStripComboBoxProtection.AutoToolTip = True
        Me.ToolStripComboBoxProtection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxProtection.DropDownWidth = 250
        Me.ToolStripComboBoxProtection.Items.AddRange(New Object() {"Unprotected", "User protected", "Machine protected"})
        Me.ToolStripComboBoxProtection.Name = "ToolStripComboBoxProtection"
        Me.ToolStripComboBoxProtection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripComboBoxProtection.Size = New System.Drawing.Size(150, 25)
        '
        'TableConnections
        '
        Me.TableConnections.AllowUserToResizeRows = False
        Me.TableConnections.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableConnections.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TableConnections.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.TableConnections.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.TableConnections.ColumnHeadersHeight = 24
        Me.TableConnections.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableConnections.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnEnable, Me.ColumnName, Me.ColumnProviderName, Me.ColumnConnectionString, Me.ColumnChange})
        Me.TableConnections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableConnections.GridColor = System.Drawing.SystemColors.ControlLight
        Me.TableConnections.Location = New System.Drawing.Point(0, 49)
        Me.TableConnections.Name = "TableConnections"
        Me.TableConnections.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.TableConnections.RowHeadersWidth = 22
        Me.TableConnections.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.TableConnections.Size = New System.Drawing.Size(624, 371)
        Me.TableConnections.TabIndex = 3
        '
        'ColumnEnable
        '
        Me.ColumnEnable.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ColumnEnable.DataPropertyName = "Enabled"
        Me.ColumnEnable.Frozen = True
        Me.ColumnEnable.HeaderText = ""
        Me.ColumnEnable.Name = "ColumnEnable"
        Me.ColumnEnable.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ColumnEnable.ToolTipText = "Enable or disable ConnectionString"
        Me.ColumnEnable.Width = 20
        '
        'ColumnName
        '
        Me.ColumnName.DataPropertyName = "Name"
        Me.ColumnName.Frozen = True
        Me.ColumnName.HeaderText = "Name"
        Me.ColumnName.Name = "ColumnName"
        '
        'ColumnProviderName
        '
        Me.ColumnProviderName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnProviderName.DataPropertyName = "ProviderName"
        Me.ColumnProviderName.HeaderText = "Provider Name"
        Me.ColumnProviderName.Name = "ColumnProviderName"
        Me.ColumnProviderName.Width = 102
        '
        'ColumnConnectionString
        '
        Me.ColumnConnectionString.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnConnectionString.DataPropertyName = "ConnectionString"
        Me.ColumnConnectionString.HeaderText = "ConnectionString"
        Me.ColumnConnectionString.Name = "ColumnConnectionString"
        '
        'ColumnChange
        '
        Me.ColumnChange.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.Padding = New System.Windows.Forms.Padding(3, 1, 2, 1)
        Me.ColumnChange.DefaultCellStyle = DataGridViewCellStyle1
        Me.ColumnChange.HeaderText = ""
        Me.ColumnChange.MinimumWidth = 23
        Me.ColumnChange.Name = "ColumnChange"
        Me.ColumnChange.Text = "..."
        Me.ColumnChange.ToolTipText = "Change ConnectionString"
        Me.ColumnChange.UseColumnTextForButtonValue = True
        Me.ColumnChange.Width = 23
        '
        'PanelTopLine
        '
        Me.PanelTopLine.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PanelTopLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTopLine.Location = New System.Drawing.Point(0, 49)
        Me.PanelTopLine.Name = "PanelTopLine"
        Me.PanelTopLine.Size = New System.Drawing.Size(624, 1)
        Me.PanelTopLine.TabIndex = 4
        '
        'MenuItemFile
        '
        Me.MenuItemFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemFileNew, Me.MenuItemFileOpen, Me.MenuItemFileReopen, Me.toolStripSeparator, Me.MenuItemFileSave, Me.MenuItemFileSaveAs, Me.toolStripSeparator1, Me.MenuItemFileExit})
        Me.MenuItemFile.Name = "MenuItemFile"
        Me.MenuItemFile.Size = New System.Drawing.Size(37, 20)
        Me.MenuItemFile.Text = "&File"
        '
        'MenuItemFileNew
        '
        Me.MenuItemFileNew.Image = CType(resources.GetObject("MenuItemFileNew.Image"), System.Drawing.Image)
        Me.MenuItemFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuItemFileNew.Name = "MenuItemFileNew"
        Me.MenuItemFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.MenuItemFileNew.Size = New System.Drawing.Size(146, 22)
        Me.MenuItemFileNew.Text = "&New"
        '
        'MenuItemFileOpen
        '
        Me.MenuItemFileOpen.Image = CType(resources.GetObject("MenuItemFileOpen.Image"), System.Drawing.Image)
        Me.MenuItemFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuItemFileOpen.Name = "MenuItemFileOpen"
        Me.MenuItemFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.MenuItemFileOpen.Size = New System.Drawing.Size(146, 22)
        Me.MenuItemFileOpen.Text = "&Open"
        '
        'MenuItemFileReopen
        '
        Me.MenuItemFileReopen.Name = "MenuItemFileReopen"
        Me.MenuItemFileReopen.Size = New System.Drawing.Size(146, 22)
        Me.MenuItemFileReopen.Text = "&Reopen"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(143, 6)
        '
        'MenuItemFileSave
        '
        Me.MenuItemFileSave.Image = CType(resources.GetObject("MenuItemFileSave.Image"), System.Drawing.Image)
        Me.MenuItemFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuItemFileSave.Name = "MenuItemFileSave"
        Me.MenuItemFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuItemFileSave.Size = New System.Drawing.Size(146, 22)
        Me.MenuItemFileSave.Text = "&Save"
        '
        'MenuItemFileSaveAs
        '
        Me.MenuItemFileSaveAs.Name = "MenuItemFileSaveAs"
        Me.MenuItemFileSaveAs.Size = New System.Drawing.Size(146, 22)
        Me.MenuItemFileSaveAs.Text = "Save &As"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        '
        'MenuItemFileExit
        '
        Me.MenuItemFileExit.Name = "MenuItemFileExit"
        Me.MenuItemFileExit.Size = New System.Drawing.Size(146, 22)
        Me.MenuItemFileExit.Text = "E&xit"
        '
        'MenuItemEdit
        '
        Me.MenuItemEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemEditCut, Me.MenuItemEditCopy, Me.MenuItemEditPaste, Me.toolStripSeparator4, Me.MenuItemSelectAll})
        Me.MenuItemEdit.Name = "MenuItemEdit"
        Me.MenuItemEdit.Size = New System.Drawing.Size(39, 20)
        Me.MenuItemEdit.Text = "&Edit"
        '
        'MenuItemEditCut
        '
        Me.MenuItemEditCut.Image = CType(resources.GetObject("MenuItemEditCut.Image"), System.Drawing.Image)
        Me.MenuItemEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuItemEditCut.Name = "MenuItemEditCut"
        Me.MenuItemEditCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.MenuItemEditCut.Size = New System.Drawing.Size(144, 22)
        Me.MenuItemEditCut.Text = "Cu&t"
        '
        'MenuItemEditCopy
        '
        Me.MenuItemEditCopy.Image = CType(resources.GetObject("MenuItemEditCopy.Image"), System.Drawing.Image)
        Me.MenuItemEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuItemEditCopy.Name = "MenuItemEditCopy"
        Me.MenuItemEditCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.MenuItemEditCopy.Size = New System.Drawing.Size(144, 22)
        Me.MenuItemEditCopy.Text = "&Copy"
        '
        'MenuItemEditPaste
        '
        Me.MenuItemEditPaste.Image = CType(resources.GetObject("MenuItemEditPaste.Image"), System.Drawing.Image)
        Me.MenuItemEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuItemEditPaste.Name = "MenuItemEditPaste"
        Me.MenuItemEditPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.MenuItemEditPaste.Size = New System.Drawing.Size(144, 22)
        Me.MenuItemEditPaste.Text = "&Paste"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(141, 6)
        '
        'MenuItemSelectAll
        '
        Me.MenuItemSelectAll.Name = "MenuItemSelectAll"
        Me.MenuItemSelectAll.Size = New System.Drawing.Size(144, 22)
        Me.MenuItemSelectAll.Text = "Select &All"
        '
        'MenuItemHelp
        '
        Me.MenuItemHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemHelpContents, Me.toolStripSeparator5, Me.MenuItemHelpAbout})
        Me.MenuItemHelp.Name = "MenuItemHelp"
        Me.MenuItemHelp.Size = New System.Drawing.Size(44, 20)
        Me.MenuItemHelp.Text = "&Help"
        '
        'MenuItemHelpContents
        '
        Me.MenuItemHelpContents.Image = My.Resources.Resources.help
        Me.MenuItemHelpContents.Name = "MenuItemHelpContents"
        Me.MenuItemHelpContents.Size = New System.Drawing.Size(116, 22)
        Me.MenuItemHelpContents.Text = "&Help"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(113, 6)
        '
        'MenuItemHelpAbout
        '
        Me.MenuItemHelpAbout.Name = "MenuItemHelpAbout"
        Me.MenuItemHelpAbout.Size = New System.Drawing.Size(116, 22)
        Me.MenuItemHelpAbout.Text = "&About..."
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemFile, Me.MenuItemEdit, Me.MenuItemHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(624, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "config"
        Me.OpenFileDialog1.Filter = "Configuration files|*.config|All files|*.*"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Configuration files|*.config|All files|*.*"
        '
        'FormConnectionManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 442)
        Me.Controls.Add(Me.PanelTopLine)
        Me.Controls.Add(Me.TableConnections)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FormConnectionManager"
        Me.Text = "gConnectionManager"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.TableConnections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents TableConnections As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonFileNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonFileOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonFileSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonEditCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonEditCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonEditPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents PanelTopLine As System.Windows.Forms.Panel
    Friend WithEvents MenuItemFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileReopen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItemFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItemFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEditCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEditCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEditPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItemSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItemHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ColumnEnable As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnProviderName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnConnectionString As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnChange As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripComboBoxProtection As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel

End Class
