<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AddOutputSimpleDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The output's cell and name, then the buttons to remove the output or show all its properties.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 70))
        Me.PalTLPLabelCell = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelCell", .Dock = DockStyle.Fill}
        Me.PalTLPLabelName = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelName", .Text = "&Name", .Dock = DockStyle.Fill}
        Me.ExcelTextName = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextName", .Dock = DockStyle.Fill}
        Me.FlowPanelButtons = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelButtons", .Dock = DockStyle.Fill, .Height = 32}
        Me.DXButtonRemove = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonRemove", .Text = "&Remove Output", .Width = 120}
        Me.DXButtonAdvanced = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonAdvanced", .Text = "&Properties...", .Width = 120}
        Me.FlowPanelButtons.Controls.AddRange({Me.DXButtonAdvanced, Me.DXButtonRemove})
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelCell)
        Me.TLPanelMain.SetColumnSpan(Me.PalTLPLabelCell, 2)
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelName)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextName)
        Me.TLPanelMain.Controls.Add(Me.FlowPanelButtons)
        Me.TLPanelMain.SetColumnSpan(Me.FlowPanelButtons, 2)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(400, 150)
        Me.Name = "AddOutputSimpleDialog"
        Me.Text = "Add Output"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelCell As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelName As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextName As DT.XLUtil.ExcelTextEdit
    Friend WithEvents FlowPanelButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXButtonRemove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAdvanced As DevExpress.XtraEditors.SimpleButton

End Class
