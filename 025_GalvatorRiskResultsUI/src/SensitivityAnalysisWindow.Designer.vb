<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SensitivityAnalysisWindow

    Private Sub InitializeComponent()
        AnalysisGrid.CreateControls(Me, DXPanelMain, DXGridMain, DXGridViewMain, DXComboOutput, DXCheckScatterMatrix, DXPanelTop)
        Me.DXComboMethod = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboMethod.Name = "DXComboMethod"
        Me.DXComboMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboMethod.SetBounds(260, 4, 220, 20)
        Me.DXPanelTop.Controls.Add(Me.DXComboMethod)
        Me.DXPanelRoot.Size = Me.ClientSize
        Me.DXPanelMain.Size = New System.Drawing.Size(Me.ClientSize.Width - 10, Me.ClientSize.Height - 40)
        Me.DXPanelBottom.SetBounds(5, Me.ClientSize.Height - 29, Me.ClientSize.Width - 10, 24)
        Me.Name = "SensitivityAnalysisWindow"
    End Sub

    Friend WithEvents DXGridMain As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewMain As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXPanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXComboOutput As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXCheckScatterMatrix As DevExpress.XtraEditors.CheckEdit
End Class
