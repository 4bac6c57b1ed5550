<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageProvider
    Inherits PageBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TextBoxProviderComment = New System.Windows.Forms.TextBox
        Me.TableProviders = New System.Windows.Forms.DataGridView
        Me.ColumnProviderServer = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnProviderType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnProviderDescription = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panel1.SuspendLayout()
        CType(Me.TableProviders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TextBoxProviderComment)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 226)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Panel1.Size = New System.Drawing.Size(509, 54)
        Me.Panel1.TabIndex = 2
        '
        'TextBoxProviderComment
        '
        Me.TextBoxProviderComment.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxProviderComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxProviderComment.Location = New System.Drawing.Point(0, 3)
        Me.TextBoxProviderComment.Multiline = True
        Me.TextBoxProviderComment.Name = "TextBoxProviderComment"
        Me.TextBoxProviderComment.ReadOnly = True
        Me.TextBoxProviderComment.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxProviderComment.Size = New System.Drawing.Size(509, 51)
        Me.TextBoxProviderComment.TabIndex = 3
        '
        'TableProviders
        '
        Me.TableProviders.AllowUserToAddRows = False
        Me.TableProviders.AllowUserToDeleteRows = False
        Me.TableProviders.AllowUserToResizeRows = False
        Me.TableProviders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableProviders.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableProviders.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.TableProviders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableProviders.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnProviderServer, Me.ColumnProviderType, Me.ColumnProviderDescription})
        Me.TableProviders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableProviders.GridColor = System.Drawing.SystemColors.Control
        Me.TableProviders.Location = New System.Drawing.Point(0, 0)
        Me.TableProviders.MultiSelect = False
        Me.TableProviders.Name = "TableProviders"
        Me.TableProviders.ReadOnly = True
        Me.TableProviders.RowHeadersVisible = False
        Me.TableProviders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TableProviders.Size = New System.Drawing.Size(509, 226)
        Me.TableProviders.StandardTab = True
        Me.TableProviders.TabIndex = 4
        '
        'ColumnProviderServer
        '
        Me.ColumnProviderServer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnProviderServer.DataPropertyName = "ServerTypeName"
        Me.ColumnProviderServer.HeaderText = "Server"
        Me.ColumnProviderServer.Name = "ColumnProviderServer"
        Me.ColumnProviderServer.ReadOnly = True
        Me.ColumnProviderServer.Width = 63
        '
        'ColumnProviderType
        '
        Me.ColumnProviderType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnProviderType.DataPropertyName = "ProviderClassTypeName"
        Me.ColumnProviderType.HeaderText = "Type"
        Me.ColumnProviderType.Name = "ColumnProviderType"
        Me.ColumnProviderType.ReadOnly = True
        Me.ColumnProviderType.Width = 56
        '
        'ColumnProviderDescription
        '
        Me.ColumnProviderDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnProviderDescription.DataPropertyName = "Description"
        Me.ColumnProviderDescription.HeaderText = "Description"
        Me.ColumnProviderDescription.Name = "ColumnProviderDescription"
        Me.ColumnProviderDescription.ReadOnly = True
        '
        'PageProvider
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableProviders)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PageProvider"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.TableProviders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextBoxProviderComment As System.Windows.Forms.TextBox
    Friend WithEvents TableProviders As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnProviderServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnProviderType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnProviderDescription As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
