<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetworkConnectionManagerDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelDescription = New DevExpress.XtraEditors.LabelControl()
        Me.DXButtonDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonEdit = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.DXListServers = New DevExpress.XtraEditors.ListBoxControl()
        Me.DXButtonImportClientINI = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelSeparator = New DevExpress.XtraEditors.PanelControl()
        Me.PalTabMain = New Galvator.DT.CoreUI.PalTabControl()
        Me.DXTabConnections = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelDescription1 = New DevExpress.XtraEditors.LabelControl()
        Me.DXButtonDelete1 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonEdit1 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonAdd1 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXListServers1 = New DevExpress.XtraEditors.ListBoxControl()
        Me.DXTabLegacyConnections = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXListServers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalTabMain.SuspendLayout()
        Me.DXTabConnections.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXListServers1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabLegacyConnections.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonImportClientINI)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 219)
        Me.DXPanelBottom.Size = New System.Drawing.Size(488, 24)
        Me.DXPanelBottom.TabIndex = 20
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonImportClientINI, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalTabMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(488, 209)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(498, 248)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.29958!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.70042!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelDescription, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonDelete, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonEdit, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonAdd, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXListServers, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(486, 184)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'DXLabelDescription
        '
        Me.DXLabelDescription.Appearance.Options.UseTextOptions = True
        Me.DXLabelDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelDescription, 2)
        Me.DXLabelDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelDescription.Location = New System.Drawing.Point(8, 8)
        Me.DXLabelDescription.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.DXLabelDescription.Name = "DXLabelDescription"
        Me.DXLabelDescription.Size = New System.Drawing.Size(470, 26)
        Me.DXLabelDescription.TabIndex = 14
        Me.DXLabelDescription.Text = "Specify the list of servers that should be queried for concurrent network license" &
    "s of Galvator software."
        '
        'DXButtonDelete
        '
        Me.DXButtonDelete.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonDelete.Location = New System.Drawing.Point(328, 107)
        Me.DXButtonDelete.Name = "DXButtonDelete"
        Me.DXButtonDelete.Size = New System.Drawing.Size(150, 24)
        Me.DXButtonDelete.TabIndex = 18
        Me.DXButtonDelete.Text = "&Delete"
        '
        'DXButtonEdit
        '
        Me.DXButtonEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonEdit.Location = New System.Drawing.Point(328, 77)
        Me.DXButtonEdit.Name = "DXButtonEdit"
        Me.DXButtonEdit.Size = New System.Drawing.Size(150, 24)
        Me.DXButtonEdit.TabIndex = 17
        Me.DXButtonEdit.Text = "&Edit..."
        '
        'DXButtonAdd
        '
        Me.DXButtonAdd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonAdd.Location = New System.Drawing.Point(328, 47)
        Me.DXButtonAdd.Name = "DXButtonAdd"
        Me.DXButtonAdd.Size = New System.Drawing.Size(150, 24)
        Me.DXButtonAdd.TabIndex = 16
        Me.DXButtonAdd.Text = "&Add..."
        '
        'DXListServers
        '
        Me.DXListServers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXListServers.Location = New System.Drawing.Point(8, 47)
        Me.DXListServers.Name = "DXListServers"
        Me.TableLayoutPanel1.SetRowSpan(Me.DXListServers, 4)
        Me.DXListServers.Size = New System.Drawing.Size(314, 108)
        Me.DXListServers.TabIndex = 15
        '
        'DXButtonImportClientINI
        '
        Me.DXButtonImportClientINI.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonImportClientINI.Location = New System.Drawing.Point(28, 0)
        Me.DXButtonImportClientINI.Name = "DXButtonImportClientINI"
        Me.DXButtonImportClientINI.Size = New System.Drawing.Size(120, 24)
        Me.DXButtonImportClientINI.TabIndex = 22
        Me.DXButtonImportClientINI.Text = "&Import Client.ini..."
        '
        'DXPanelSeparator
        '
        Me.DXPanelSeparator.AutoSize = True
        Me.DXPanelSeparator.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator.Name = "DXPanelSeparator"
        Me.DXPanelSeparator.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator.TabIndex = 25
        '
        'PalTabMain
        '
        Me.PalTabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTabMain.Location = New System.Drawing.Point(0, 0)
        Me.PalTabMain.Name = "PalTabMain"
        Me.PalTabMain.SelectedTabPage = Me.DXTabConnections
        Me.PalTabMain.Size = New System.Drawing.Size(488, 209)
        Me.PalTabMain.TabIndex = 3
        Me.PalTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabConnections, Me.DXTabLegacyConnections})
        '
        'DXTabConnections
        '
        Me.DXTabConnections.Controls.Add(Me.TableLayoutPanel2)
        Me.DXTabConnections.Name = "DXTabConnections"
        Me.DXTabConnections.Size = New System.Drawing.Size(486, 184)
        Me.DXTabConnections.Text = "Connections"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.29958!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.70042!))
        Me.TableLayoutPanel2.Controls.Add(Me.DXLabelDescription1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.DXButtonDelete1, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.DXButtonEdit1, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.DXButtonAdd1, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DXListServers1, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel2.RowCount = 6
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(486, 184)
        Me.TableLayoutPanel2.TabIndex = 5
        '
        'DXLabelDescription1
        '
        Me.DXLabelDescription1.Appearance.Options.UseTextOptions = True
        Me.DXLabelDescription1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelDescription1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel2.SetColumnSpan(Me.DXLabelDescription1, 2)
        Me.DXLabelDescription1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelDescription1.Location = New System.Drawing.Point(8, 8)
        Me.DXLabelDescription1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.DXLabelDescription1.Name = "DXLabelDescription1"
        Me.DXLabelDescription1.Size = New System.Drawing.Size(470, 26)
        Me.DXLabelDescription1.TabIndex = 6
        Me.DXLabelDescription1.Text = "Specify the list of servers that should be queried for concurrent network license" &
    "s of Galvator software."
        '
        'DXButtonDelete1
        '
        Me.DXButtonDelete1.Location = New System.Drawing.Point(328, 107)
        Me.DXButtonDelete1.Name = "DXButtonDelete1"
        Me.DXButtonDelete1.Size = New System.Drawing.Size(150, 24)
        Me.DXButtonDelete1.TabIndex = 10
        Me.DXButtonDelete1.Text = "&Delete"
        '
        'DXButtonEdit1
        '
        Me.DXButtonEdit1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonEdit1.Location = New System.Drawing.Point(328, 77)
        Me.DXButtonEdit1.Name = "DXButtonEdit1"
        Me.DXButtonEdit1.Size = New System.Drawing.Size(150, 24)
        Me.DXButtonEdit1.TabIndex = 9
        Me.DXButtonEdit1.Text = "&Edit..."
        '
        'DXButtonAdd1
        '
        Me.DXButtonAdd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonAdd1.Location = New System.Drawing.Point(328, 47)
        Me.DXButtonAdd1.Name = "DXButtonAdd1"
        Me.DXButtonAdd1.Size = New System.Drawing.Size(150, 24)
        Me.DXButtonAdd1.TabIndex = 8
        Me.DXButtonAdd1.Text = "&Add..."
        '
        'DXListServers1
        '
        Me.DXListServers1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXListServers1.Location = New System.Drawing.Point(8, 47)
        Me.DXListServers1.Name = "DXListServers1"
        Me.TableLayoutPanel2.SetRowSpan(Me.DXListServers1, 4)
        Me.DXListServers1.Size = New System.Drawing.Size(314, 108)
        Me.DXListServers1.TabIndex = 7
        '
        'DXTabLegacyConnections
        '
        Me.DXTabLegacyConnections.Controls.Add(Me.TableLayoutPanel1)
        Me.DXTabLegacyConnections.Name = "DXTabLegacyConnections"
        Me.DXTabLegacyConnections.Size = New System.Drawing.Size(486, 184)
        Me.DXTabLegacyConnections.Text = "Legacy Connections"
        '
        'NetworkConnectionManagerDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(498, 248)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "NetworkConnectionManagerDialog"
        Me.Text = "Network Connection Manager"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXListServers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalTabMain.ResumeLayout(False)
        Me.DXTabConnections.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.DXListServers1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabLegacyConnections.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXListServers As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents DXButtonDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonImportClientINI As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXLabelDescription As DevExpress.XtraEditors.LabelControl
    Private WithEvents DXPanelSeparator As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalTabMain As CoreUI.PalTabControl
    Friend WithEvents DXTabConnections As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents DXLabelDescription1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXButtonDelete1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonEdit1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAdd1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXListServers1 As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents DXTabLegacyConnections As DevExpress.XtraTab.XtraTabPage
End Class
