<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ColorCellsPreferencesDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>A check box, then a table of label and editor rows: style, four colors and the cell count.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PalTLPCheckEnabled = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckEnabled", .Dock = DockStyle.Top, .Text = "&Color Risk Cells"}
        Me.PalTLPCheckEnabled.Properties.Caption = "&Color Risk Cells"
        Me.TLPanelColors = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelColors", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelColors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 55))
        Me.TLPanelColors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 45))
        Me.DXComboStyle = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboStyle", .Dock = DockStyle.Fill}
        Me.DXComboStyle.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXColorInput = New DevExpress.XtraEditors.ColorPickEdit() With {.Name = "DXColorInput", .Dock = DockStyle.Fill}
        Me.DXColorOutput = New DevExpress.XtraEditors.ColorPickEdit() With {.Name = "DXColorOutput", .Dock = DockStyle.Fill}
        Me.DXColorStatistic = New DevExpress.XtraEditors.ColorPickEdit() With {.Name = "DXColorStatistic", .Dock = DockStyle.Fill}
        Me.DXColorOptimizerVariable = New DevExpress.XtraEditors.ColorPickEdit() With {.Name = "DXColorOptimizerVariable", .Dock = DockStyle.Fill}
        Me.PalTextMaxCount = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextMaxCount", .Dock = DockStyle.Fill}
        Me.PalTLPLabelMaxCount = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelMaxCount", .Text = "&Maximum Number of Cells to Color"}
        Dim l_Rows = {Tuple.Create("PalTLPLabelStyle", "&Style", CType(Me.DXComboStyle, Control)),
                      Tuple.Create("PalTLPLabelInput", "&Inputs", CType(Me.DXColorInput, Control)),
                      Tuple.Create("PalTLPLabelOutput", "&Outputs", CType(Me.DXColorOutput, Control)),
                      Tuple.Create("PalTLPLabelStatistic", "S&tatistic Functions", CType(Me.DXColorStatistic, Control)),
                      Tuple.Create("PalTLPLabelOptimizerVariable", "Optimizer &Variables", CType(Me.DXColorOptimizerVariable, Control))}
        For Each l_Row In l_Rows
            Me.TLPanelColors.Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = l_Row.Item1, .Text = l_Row.Item2, .Dock = DockStyle.Fill})
            Me.TLPanelColors.Controls.Add(l_Row.Item3)
        Next
        Me.TLPanelColors.Controls.Add(Me.PalTLPLabelMaxCount)
        Me.TLPanelColors.Controls.Add(Me.PalTextMaxCount)
        Me.DXPanelMain.Controls.Add(Me.TLPanelColors)
        Me.DXPanelMain.Controls.Add(Me.PalTLPCheckEnabled)
        Me.ClientSize = New System.Drawing.Size(380, 280)
        Me.Name = "ColorCellsPreferencesDialog"
        Me.Text = "Color Cells"
    End Sub

    Friend WithEvents PalTLPCheckEnabled As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents TLPanelColors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXComboStyle As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXColorInput As DevExpress.XtraEditors.ColorPickEdit
    Friend WithEvents DXColorOutput As DevExpress.XtraEditors.ColorPickEdit
    Friend WithEvents DXColorStatistic As DevExpress.XtraEditors.ColorPickEdit
    Friend WithEvents DXColorOptimizerVariable As DevExpress.XtraEditors.ColorPickEdit
    Friend WithEvents PalTLPLabelMaxCount As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextMaxCount As DT.CoreUI.PalTextEdit

End Class
