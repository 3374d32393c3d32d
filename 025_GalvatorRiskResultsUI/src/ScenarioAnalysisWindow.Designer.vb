<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ScenarioAnalysisWindow

    Private Sub InitializeComponent()
        AnalysisGrid.CreateControls(Me, DXPanelMain, DXGridMain, DXGridViewMain, DXComboOutput, DXCheckScatterMatrix, DXPanelTop)
        Me.DXComboScenario = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboScenario.Name = "DXComboScenario"
        Me.DXComboScenario.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboScenario.SetBounds(260, 4, 220, 20)
        Me.DXPanelTop.Controls.Add(Me.DXComboScenario)
        Me.DXPanelRoot.Size = Me.ClientSize
        Me.DXPanelMain.Size = New System.Drawing.Size(Me.ClientSize.Width - 10, Me.ClientSize.Height - 40)
        Me.DXPanelBottom.SetBounds(5, Me.ClientSize.Height - 29, Me.ClientSize.Width - 10, 24)
        Me.Name = "ScenarioAnalysisWindow"
    End Sub

    Friend WithEvents DXGridMain As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewMain As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXPanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXComboOutput As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboScenario As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXCheckScatterMatrix As DevExpress.XtraEditors.CheckEdit
End Class
