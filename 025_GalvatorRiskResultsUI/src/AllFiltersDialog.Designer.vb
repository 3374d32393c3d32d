<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AllFiltersDialog

    Private Sub InitializeComponent()
        Me.DXGridFilters = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewFilters = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXPanelOptions = New DevExpress.XtraEditors.PanelControl()
        Me.DXComboSimulation = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXCheckEnableFilters = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckSameForAllSims = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckOnlyWithFilters = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelNote = New DevExpress.XtraEditors.LabelControl()
        Me.DXGridFilters.MainView = Me.DXGridViewFilters
        Me.DXGridFilters.Name = "DXGridFilters"
        Me.DXGridFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridViewFilters.GridControl = Me.DXGridFilters
        Me.DXGridViewFilters.Name = "DXGridViewFilters"
        Me.DXGridViewFilters.OptionsView.ShowGroupPanel = False
        Me.DXPanelOptions.Name = "DXPanelOptions"
        Me.DXPanelOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXPanelOptions.Height = 56
        Me.DXComboSimulation.Name = "DXComboSimulation"
        Me.DXComboSimulation.SetBounds(8, 6, 140, 20)
        Me.DXComboSimulation.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXCheckEnableFilters.Name = "DXCheckEnableFilters"
        Me.DXCheckEnableFilters.Text = "Enable filters"
        Me.DXCheckEnableFilters.SetBounds(160, 6, 150, 20)
        Me.DXCheckSameForAllSims.Name = "DXCheckSameForAllSims"
        Me.DXCheckSameForAllSims.Text = "Same filter for all simulations"
        Me.DXCheckSameForAllSims.SetBounds(320, 6, 220, 20)
        Me.DXCheckOnlyWithFilters.Name = "DXCheckOnlyWithFilters"
        Me.DXCheckOnlyWithFilters.Text = "Only show items with filters"
        Me.DXCheckOnlyWithFilters.SetBounds(160, 30, 220, 20)
        Me.DXLabelNote.Name = "DXLabelNote"
        Me.DXLabelNote.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXPanelOptions.Controls.AddRange({Me.DXComboSimulation, Me.DXCheckEnableFilters, Me.DXCheckSameForAllSims, Me.DXCheckOnlyWithFilters})
        Me.DXPanelMain.Controls.Add(Me.DXGridFilters)
        Me.DXPanelMain.Controls.Add(Me.DXLabelNote)
        Me.DXPanelMain.Controls.Add(Me.DXPanelOptions)
        Me.ClientSize = New System.Drawing.Size(760, 460)
        Me.DXPanelRoot.Size = Me.ClientSize
        Me.DXPanelMain.Size = New System.Drawing.Size(Me.ClientSize.Width - 10, Me.ClientSize.Height - 39)
        Me.DXPanelBottom.SetBounds(5, Me.ClientSize.Height - 29, Me.ClientSize.Width - 10, 24)
        Me.Name = "AllFiltersDialog"
    End Sub

    Friend WithEvents DXGridFilters As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewFilters As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXPanelOptions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXComboSimulation As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXCheckEnableFilters As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckSameForAllSims As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckOnlyWithFilters As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelNote As DevExpress.XtraEditors.LabelControl
End Class
