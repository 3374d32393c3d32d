<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AddOutputAdvancedDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>Label and editor rows: name, units, formats, convergence and capability settings; then the buttons.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60))
        Me.PalTLPLabelCell = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelCell", .Dock = DockStyle.Fill}
        Me.PalTLPLabelName = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelName", .Text = "&Name", .Dock = DockStyle.Fill}
        Me.PalTLPLabelUnits = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelUnits", .Text = "&Units", .Dock = DockStyle.Fill}
        Me.PalTLPLabelTolerance = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelTolerance", .Text = "&Tolerance (Percentage of the Statistic)", .Dock = DockStyle.Fill}
        Me.PalTLPLabelConfidence = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelConfidence", .Text = "Confidence &Level", .Dock = DockStyle.Fill}
        Me.PalTLPLabelLSL = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelLSL", .Text = "L&ower Specification Limit", .Dock = DockStyle.Fill}
        Me.PalTLPLabelUSL = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelUSL", .Text = "U&pper Specification Limit", .Dock = DockStyle.Fill}
        Me.PalTLPLabelTarget = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelTarget", .Text = "T&arget Value", .Dock = DockStyle.Fill}
        Me.ExcelTextName = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextName", .Dock = DockStyle.Fill}
        Me.ExcelTextUnits = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextUnits", .Dock = DockStyle.Fill}
        Me.ExcelTextTolerance = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextTolerance", .Dock = DockStyle.Fill}
        Me.ExcelTextConfidence = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextConfidence", .Dock = DockStyle.Fill}
        Me.ExcelTextLSL = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextLSL", .Dock = DockStyle.Fill}
        Me.ExcelTextUSL = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextUSL", .Dock = DockStyle.Fill}
        Me.ExcelTextTarget = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextTarget", .Dock = DockStyle.Fill}
        Me.DXComboDateFormatting = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboDateFormatting", .Dock = DockStyle.Fill}
        Me.DXComboDataType = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboDataType", .Dock = DockStyle.Fill}
        Me.DXComboDateFormatting.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboDataType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalTLPCheckConvergence = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckConvergence", .Dock = DockStyle.Fill}
        Me.PalTLPCheckConvergence.Properties.Caption = "Test This Output for &Convergence"
        Me.PalTLPCheckSixSigma = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckSixSigma", .Dock = DockStyle.Fill}
        Me.PalTLPCheckSixSigma.Properties.Caption = "Calculate Capability &Metrics"
        Me.FlowPanelButtons = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelButtons", .Dock = DockStyle.Fill, .Height = 32}
        Me.DXButtonRemove = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonRemove", .Text = "&Remove Output", .Width = 120}
        Me.DXButtonSimple = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonSimple", .Text = "&Fewer Properties", .Width = 120}
        Me.FlowPanelButtons.Controls.AddRange({Me.DXButtonSimple, Me.DXButtonRemove})
        Dim l_Rows = {Tuple.Create(CType(Me.PalTLPLabelName, Control), CType(Me.ExcelTextName, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelUnits, Control), CType(Me.ExcelTextUnits, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelDateFormatting", .Text = "&Date Formatting", .Dock = DockStyle.Fill}, Control), CType(Me.DXComboDateFormatting, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelDataType", .Text = "Data T&ype", .Dock = DockStyle.Fill}, Control), CType(Me.DXComboDataType, Control)),
                      Tuple.Create(CType(Me.PalTLPCheckConvergence, Control), CType(Nothing, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelTolerance, Control), CType(Me.ExcelTextTolerance, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelConfidence, Control), CType(Me.ExcelTextConfidence, Control)),
                      Tuple.Create(CType(Me.PalTLPCheckSixSigma, Control), CType(Nothing, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelLSL, Control), CType(Me.ExcelTextLSL, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelUSL, Control), CType(Me.ExcelTextUSL, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelTarget, Control), CType(Me.ExcelTextTarget, Control)),
                      Tuple.Create(CType(Me.FlowPanelButtons, Control), CType(Nothing, Control))}
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelCell)
        Me.TLPanelMain.SetColumnSpan(Me.PalTLPLabelCell, 2)
        For Each l_Row In l_Rows
            Me.TLPanelMain.Controls.Add(l_Row.Item1)
            If l_Row.Item2 Is Nothing Then Me.TLPanelMain.SetColumnSpan(l_Row.Item1, 2) Else Me.TLPanelMain.Controls.Add(l_Row.Item2)
        Next
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(460, 430)
        Me.Name = "AddOutputAdvancedDialog"
        Me.Text = "Output Properties"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelCell As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelName As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelUnits As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelTolerance As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelConfidence As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelLSL As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelUSL As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelTarget As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextName As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextUnits As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextTolerance As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextConfidence As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextLSL As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextUSL As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextTarget As DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXComboDateFormatting As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboDataType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTLPCheckConvergence As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckSixSigma As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents FlowPanelButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXButtonRemove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonSimple As DevExpress.XtraEditors.SimpleButton

End Class
