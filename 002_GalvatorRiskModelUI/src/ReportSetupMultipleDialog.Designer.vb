<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportSetupMultipleDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>One row per report type (include check box, range text, options button), then the destination rows.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 3, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Dim l_Count = ReportTypes.Length
        ReDim Me.PalTLPCheckReports(l_Count - 1)
        ReDim Me.PalTLPLabelRanges(l_Count - 1)
        ReDim Me.DXButtonOptions(l_Count - 1)
        For l_Index = 0 To l_Count - 1
            Me.PalTLPCheckReports(l_Index) = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckReport" & ReportTypes(l_Index).ToString(), .Dock = DockStyle.Fill}
            Me.PalTLPLabelRanges(l_Index) = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelRange" & ReportTypes(l_Index).ToString(), .Dock = DockStyle.Fill}
            Me.DXButtonOptions(l_Index) = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonOptions" & ReportTypes(l_Index).ToString(), .Text = "Options..."}
            Me.TLPanelMain.Controls.Add(Me.PalTLPCheckReports(l_Index))
            Me.TLPanelMain.Controls.Add(Me.PalTLPLabelRanges(l_Index))
            Me.TLPanelMain.Controls.Add(Me.DXButtonOptions(l_Index))
        Next
        Me.DXComboDestination = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboDestination", .Dock = DockStyle.Fill}
        Me.DXComboWorkbook = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboWorkbook", .Dock = DockStyle.Fill}
        Me.DXComboDestination.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboWorkbook.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton() With {.Name = "DXDropDownButtonDefaults"}
        Me.TLPanelMain.Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelDestination", .Text = "Report &Destination", .Dock = DockStyle.Fill})
        Me.TLPanelMain.Controls.Add(Me.DXComboDestination)
        Me.TLPanelMain.SetColumnSpan(Me.DXComboDestination, 2)
        Me.TLPanelMain.Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelWorkbook", .Text = "Excel &Workbook", .Dock = DockStyle.Fill})
        Me.TLPanelMain.Controls.Add(Me.DXComboWorkbook)
        Me.TLPanelMain.SetColumnSpan(Me.DXComboWorkbook, 2)
        Me.TLPanelMain.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(560, 380)
        Me.Name = "ReportSetupMultipleDialog"
        Me.Text = "Multiple Reports"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend PalTLPCheckReports As DT.CoreUI.PalTLPCheckEdit()
    Friend PalTLPLabelRanges As DT.CoreUI.PalTLPLabel()
    Friend DXButtonOptions As DevExpress.XtraEditors.SimpleButton()
    Friend WithEvents DXComboDestination As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboWorkbook As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton

End Class
