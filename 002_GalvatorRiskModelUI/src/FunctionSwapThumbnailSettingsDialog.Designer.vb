<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FunctionSwapThumbnailSettingsDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The show check box, two label and combo rows, the legend check box and the defaults button.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        Me.PalTLPCheckVisible = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckVisible", .Dock = DockStyle.Fill}
        Me.PalTLPCheckVisible.Properties.Caption = "&Show Thumbnail Graphs in Cell Comments"
        Me.DXComboFunctionType = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboFunctionType", .Dock = DockStyle.Fill}
        Me.DXComboSize = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboSize", .Dock = DockStyle.Fill}
        Me.DXComboFunctionType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboSize.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalTLPCheckLegend = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckLegend", .Dock = DockStyle.Fill}
        Me.PalTLPCheckLegend.Properties.Caption = "Include Statistics &Legend"
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton() With {.Name = "DXDropDownButtonDefaults"}
        Me.TLPanelMain.Controls.Add(Me.PalTLPCheckVisible)
        Me.TLPanelMain.SetColumnSpan(Me.PalTLPCheckVisible, 2)
        Me.TLPanelMain.Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelFunctionType", .Text = "Graph &Functions", .Dock = DockStyle.Fill})
        Me.TLPanelMain.Controls.Add(Me.DXComboFunctionType)
        Me.TLPanelMain.Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelSize", .Text = "Graph Si&ze", .Dock = DockStyle.Fill})
        Me.TLPanelMain.Controls.Add(Me.DXComboSize)
        Me.TLPanelMain.Controls.Add(Me.PalTLPCheckLegend)
        Me.TLPanelMain.SetColumnSpan(Me.PalTLPCheckLegend, 2)
        Me.TLPanelMain.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(400, 200)
        Me.Name = "FunctionSwapThumbnailSettingsDialog"
        Me.Text = "Thumbnail Settings"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckVisible As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXComboFunctionType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboSize As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTLPCheckLegend As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton

End Class
