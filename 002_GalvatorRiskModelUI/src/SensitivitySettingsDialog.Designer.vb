<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SensitivitySettingsDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>Label and editor rows for the calculation, then the graph options and the defaults button.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 55))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 45))
        Me.DXComboMethod = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboMethod", .Dock = DockStyle.Fill}
        Me.DXComboStatistic = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboStatistic", .Dock = DockStyle.Fill}
        Me.DXComboMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalTextNumDivisions = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextNumDivisions", .Dock = DockStyle.Fill}
        Me.PalTextPercentile = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextPercentile", .Dock = DockStyle.Fill}
        Me.PalTextMaxTornadoBars = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextMaxTornadoBars", .Dock = DockStyle.Fill}
        Me.PalTextMaxSpiderLines = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextMaxSpiderLines", .Dock = DockStyle.Fill}
        Me.PalTextThreshold = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextThreshold", .Dock = DockStyle.Fill}
        Me.PalTLPLabelNumDivisions = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelNumDivisions", .Text = "Number of &Divisions", .Dock = DockStyle.Fill}
        Me.PalTLPLabelPercentile = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelPercentile", .Text = "&Percentile", .Dock = DockStyle.Fill}
        Me.PalTLPLabelMaxTornadoBars = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMaxTornadoBars", .Text = "Maximum Number of &Bars", .Dock = DockStyle.Fill}
        Me.PalTLPLabelMaxSpiderLines = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMaxSpiderLines", .Text = "Maximum Number of &Lines", .Dock = DockStyle.Fill}
        Me.PalTLPCheckThreshold = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckThreshold", .Dock = DockStyle.Fill}
        Me.PalTLPCheckThreshold.Properties.Caption = "Show Only Inputs Changing the Output by &More Than"
        Me.PalTLPCheckThresholdIsPercentage = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckThresholdIsPercentage", .Dock = DockStyle.Fill}
        Me.PalTLPCheckThresholdIsPercentage.Properties.Caption = "Threshold Is a P&ercentage of the Base Value"
        Me.PalTLPCheckSplitBars = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckSplitBars", .Dock = DockStyle.Fill}
        Me.PalTLPCheckSplitBars.Properties.Caption = "&Split Bars by Input Direction"
        Me.PalTLPCheckUseDirection = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckUseDirection", .Dock = DockStyle.Fill}
        Me.PalTLPCheckUseDirection.Properties.Caption = "Sign Contributions to Variance by &Direction"
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton() With {.Name = "DXDropDownButtonDefaults"}
        Dim l_Rows = {Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMethod", .Text = "Calculation &Method", .Dock = DockStyle.Fill}, Control), CType(Me.DXComboMethod, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelNumDivisions, Control), CType(Me.PalTextNumDivisions, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelStatistic", .Text = "Output S&tatistic", .Dock = DockStyle.Fill}, Control), CType(Me.DXComboStatistic, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelPercentile, Control), CType(Me.PalTextPercentile, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelMaxTornadoBars, Control), CType(Me.PalTextMaxTornadoBars, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelMaxSpiderLines, Control), CType(Me.PalTextMaxSpiderLines, Control)),
                      Tuple.Create(CType(Me.PalTLPCheckThreshold, Control), CType(Me.PalTextThreshold, Control))}
        For Each l_Row In l_Rows
            Me.TLPanelMain.Controls.Add(l_Row.Item1)
            Me.TLPanelMain.Controls.Add(l_Row.Item2)
        Next
        For Each l_Check In {Me.PalTLPCheckThresholdIsPercentage, Me.PalTLPCheckSplitBars, Me.PalTLPCheckUseDirection}
            Me.TLPanelMain.Controls.Add(l_Check)
            Me.TLPanelMain.SetColumnSpan(l_Check, 2)
        Next
        Me.TLPanelMain.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(460, 340)
        Me.Name = "SensitivitySettingsDialog"
        Me.Text = "Sensitivity Settings"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXComboMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboStatistic As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTextNumDivisions As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextPercentile As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextMaxTornadoBars As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextMaxSpiderLines As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextThreshold As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPLabelNumDivisions As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelPercentile As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMaxTornadoBars As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMaxSpiderLines As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckThreshold As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckThresholdIsPercentage As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckSplitBars As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckUseDirection As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton

End Class
