<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AddOutputRangeDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The range's name and cells, the list of its outputs, and the buttons acting on them.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 35))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 65))
        Me.PalTLPLabelRangeName = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelRangeName", .Text = "Output Range &Name", .Dock = DockStyle.Fill}
        Me.PalTLPLabelRange = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelRange", .Text = "&Cells", .Dock = DockStyle.Fill}
        Me.ExcelTextRangeName = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextRangeName", .Dock = DockStyle.Fill}
        Me.ExcelTextRange = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextRange", .Dock = DockStyle.Fill}
        Me.ListViewOutputs = New System.Windows.Forms.ListView() With {.Name = "ListViewOutputs", .Dock = DockStyle.Fill, .View = View.Details,
            .FullRowSelect = True, .MultiSelect = False, .HideSelection = False, .Height = 160}
        Me.ListViewOutputs.Columns.Add("Cell", 110)
        Me.ListViewOutputs.Columns.Add("Output Name", 230)
        Me.FlowPanelButtons = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelButtons", .Dock = DockStyle.Fill, .Height = 32}
        Me.DXButtonProperties = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonProperties", .Text = "&Properties...", .Width = 120}
        Me.DXButtonRemove = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonRemove", .Text = "&Remove Output Range", .Width = 140}
        Me.FlowPanelButtons.Controls.AddRange({Me.DXButtonProperties, Me.DXButtonRemove})
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelRangeName)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextRangeName)
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelRange)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextRange)
        For Each l_Control As Control In {Me.ListViewOutputs, Me.FlowPanelButtons}
            Me.TLPanelMain.Controls.Add(l_Control)
            Me.TLPanelMain.SetColumnSpan(l_Control, 2)
        Next
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(420, 320)
        Me.Name = "AddOutputRangeDialog"
        Me.Text = "Add Output Range"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelRangeName As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRange As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextRangeName As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextRange As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ListViewOutputs As System.Windows.Forms.ListView
    Friend WithEvents FlowPanelButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXButtonProperties As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonRemove As DevExpress.XtraEditors.SimpleButton

End Class
