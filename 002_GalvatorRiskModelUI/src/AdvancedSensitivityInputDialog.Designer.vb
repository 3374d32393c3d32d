<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AdvancedSensitivityInputDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>Input type and cells, then one label and entry row per variation setting.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60))
        Me.PalRadioGroupInputType = New DT.CoreUI.PalRadioGroup() With {.Name = "PalRadioGroupInputType", .Dock = DockStyle.Fill, .Height = 50}
        Me.PalTLPLabelRanges = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelRanges", .Text = "Input &Cells", .Dock = DockStyle.Fill}
        Me.ExcelTextRanges = New Galvator.DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextRanges", .Dock = DockStyle.Fill, .TextEditingAllowed = True}
        Me.PalTextBaseValue = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextBaseValue", .Dock = DockStyle.Fill}
        Me.DXComboMethod = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboMethod", .Dock = DockStyle.Fill}
        Me.DXComboMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalTextMinimum = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextMinimum", .Dock = DockStyle.Fill}
        Me.PalTextMaximum = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextMaximum", .Dock = DockStyle.Fill}
        Me.PalTextSteps = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextSteps", .Dock = DockStyle.Fill}
        Me.PalTextValues = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextValues", .Dock = DockStyle.Fill}
        Me.PalTLPLabelValuesRange = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelValuesRange", .Text = "Values in &Range", .Dock = DockStyle.Fill}
        Me.ExcelTextValuesRange = New Galvator.DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextValuesRange", .Dock = DockStyle.Fill, .TextEditingAllowed = True}
        Me.PalTLPCheckFixDistributions = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckFixDistributions", .Dock = DockStyle.Fill}
        Me.PalTLPCheckFixDistributions.Properties.Caption = "&Fix Distributions Not Being Stepped"
        Me.TLPanelMain.Controls.Add(Me.PalRadioGroupInputType)
        Me.TLPanelMain.SetColumnSpan(Me.PalRadioGroupInputType, 2)
        Dim l_Rows = {Tuple.Create(CType(Me.PalTLPLabelRanges, Control), CType(Me.ExcelTextRanges, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelBaseValue", .Text = "&Base Value", .Dock = DockStyle.Fill}, Control), CType(Me.PalTextBaseValue, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMethod", .Text = "Variation &Method", .Dock = DockStyle.Fill}, Control), CType(Me.DXComboMethod, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMinimum", .Text = "M&inimum", .Dock = DockStyle.Fill}, Control), CType(Me.PalTextMinimum, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMaximum", .Text = "M&aximum", .Dock = DockStyle.Fill}, Control), CType(Me.PalTextMaximum, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelSteps", .Text = "Number of &Steps", .Dock = DockStyle.Fill}, Control), CType(Me.PalTextSteps, Control)),
                      Tuple.Create(CType(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelValues", .Text = "&Values (separated by ;)", .Dock = DockStyle.Fill}, Control), CType(Me.PalTextValues, Control)),
                      Tuple.Create(CType(Me.PalTLPLabelValuesRange, Control), CType(Me.ExcelTextValuesRange, Control))}
        For Each l_Row In l_Rows
            Me.TLPanelMain.Controls.Add(l_Row.Item1)
            Me.TLPanelMain.Controls.Add(l_Row.Item2)
        Next
        Me.TLPanelMain.Controls.Add(Me.PalTLPCheckFixDistributions)
        Me.TLPanelMain.SetColumnSpan(Me.PalTLPCheckFixDistributions, 2)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(460, 380)
        Me.Name = "AdvancedSensitivityInputDialog"
        Me.Text = "Advanced Sensitivity Analysis - Input Definition"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalRadioGroupInputType As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalTLPLabelRanges As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextRanges As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalTextBaseValue As DT.CoreUI.PalTextEdit
    Friend WithEvents DXComboMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTextMinimum As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextMaximum As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextSteps As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextValues As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPLabelValuesRange As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextValuesRange As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalTLPCheckFixDistributions As DT.CoreUI.PalTLPCheckEdit

End Class
