<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ScenarioSettingsDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The scenario grid, the display mode row and the defaults button.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60))
        Me.TLPanelMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Me.DXGridScenarios = New DevExpress.XtraGrid.GridControl() With {.Name = "DXGridScenarios", .Dock = DockStyle.Fill}
        Me.DXGridViewScenarios = New DevExpress.XtraGrid.Views.Grid.GridView() With {.Name = "DXGridViewScenarios"}
        Me.DXGridScenarios.MainView = Me.DXGridViewScenarios
        Me.DXGridViewScenarios.GridControl = Me.DXGridScenarios
        Me.DXRepositoryValueType = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.DXRepositoryValueType.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXGridScenarios.RepositoryItems.Add(Me.DXRepositoryValueType)
        Me.DXComboDisplayMode = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboDisplayMode", .Dock = DockStyle.Fill}
        Me.DXComboDisplayMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton() With {.Name = "DXDropDownButtonDefaults"}
        Me.TLPanelMain.Controls.Add(Me.DXGridScenarios)
        Me.TLPanelMain.SetColumnSpan(Me.DXGridScenarios, 2)
        Me.TLPanelMain.Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelDisplayMode", .Text = "&Display Inputs as", .Dock = DockStyle.Fill})
        Me.TLPanelMain.Controls.Add(Me.DXComboDisplayMode)
        Me.TLPanelMain.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(480, 260)
        Me.Name = "ScenarioSettingsDialog"
        Me.Text = "Scenario Settings"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGridScenarios As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewScenarios As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXRepositoryValueType As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents DXComboDisplayMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton

End Class
