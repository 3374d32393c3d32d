<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BrowseResultWindow

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DXGraphControl = New Galvator.DT.Graphing.GraphControl()
        Me.DXPanelChoices = New DevExpress.XtraEditors.PanelControl()
        Me.DXComboDisplayMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboFormat = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboOverlay = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboSensitivity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboScenario = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXComboScenarioMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXButtonFit = New DevExpress.XtraEditors.SimpleButton()
        Me.DXTimer = New System.Windows.Forms.Timer(Me.components) With {.Interval = 1000, .Enabled = True}
        Me.DXGraphControl.Name = "DXGraphControl"
        Me.DXGraphControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPanelChoices.Name = "DXPanelChoices"
        Me.DXPanelChoices.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXPanelChoices.Height = 30
        Dim l_Left As Integer = 4
        For Each l_Combo In {Me.DXComboDisplayMode, Me.DXComboFormat, Me.DXComboOverlay, Me.DXComboSensitivity, Me.DXComboScenario, Me.DXComboScenarioMode}
            l_Combo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            l_Combo.SetBounds(l_Left, 4, 130, 20)
            l_Left += 134
            Me.DXPanelChoices.Controls.Add(l_Combo)
        Next
        Me.DXComboDisplayMode.Name = "DXComboDisplayMode"
        Me.DXComboFormat.Name = "DXComboFormat"
        Me.DXComboOverlay.Name = "DXComboOverlay"
        Me.DXComboSensitivity.Name = "DXComboSensitivity"
        Me.DXComboSensitivity.Left = Me.DXComboFormat.Left
        Me.DXComboScenario.Name = "DXComboScenario"
        Me.DXComboScenario.Left = Me.DXComboFormat.Left
        Me.DXComboScenarioMode.Name = "DXComboScenarioMode"
        Me.DXComboScenarioMode.Left = Me.DXComboOverlay.Left
        Me.DXButtonFit.Name = "DXButtonFit"
        Me.DXButtonFit.Text = "Fit"
        Me.DXButtonFit.SetBounds(l_Left, 4, 60, 22)
        Me.DXPanelChoices.Controls.Add(Me.DXButtonFit)
        Me.DXPanelMain.Controls.Add(Me.DXGraphControl)
        Me.DXPanelMain.Controls.Add(Me.DXPanelChoices)
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.DXPanelRoot.Size = Me.ClientSize
        Me.DXPanelMain.Size = New System.Drawing.Size(Me.ClientSize.Width - 10, Me.ClientSize.Height - 40)
        Me.DXPanelBottom.SetBounds(5, Me.ClientSize.Height - 29, Me.ClientSize.Width - 10, 24)
        Me.Name = "BrowseResultWindow"
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents DXGraphControl As Galvator.DT.Graphing.GraphControl
    Friend WithEvents DXPanelChoices As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXComboDisplayMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboFormat As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboOverlay As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboSensitivity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboScenario As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboScenarioMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXButtonFit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXTimer As System.Windows.Forms.Timer
End Class
