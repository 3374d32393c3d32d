<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FitManagerDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The list of fits in the open workbooks, with the buttons acting on them at its right.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ListViewFits = New System.Windows.Forms.ListView() With {.Name = "ListViewFits", .Dock = DockStyle.Fill, .View = View.Details,
            .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
        Me.ListViewFits.Columns.Add("Name", 150)
        Me.ListViewFits.Columns.Add("Data", 180)
        Me.ListViewFits.Columns.Add("Workbook", 110)
        Me.FlowPanelButtons = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelButtons", .Dock = DockStyle.Right, .Width = 120,
            .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(6, 0, 0, 0)}
        Me.DXButtonNewFit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonNewFit", .Text = "&New Fit...", .Width = 110}
        Me.DXButtonNewBatchFit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonNewBatchFit", .Text = "New &Batch Fit...", .Width = 110}
        Me.DXButtonGoto = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonGoto", .Text = "&Go To", .Width = 110}
        Me.DXButtonDelete = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonDelete", .Text = "&Delete", .Width = 110}
        Me.FlowPanelButtons.Controls.AddRange({Me.DXButtonNewFit, Me.DXButtonNewBatchFit, Me.DXButtonGoto, Me.DXButtonDelete})
        Me.DXPanelMain.Controls.Add(Me.ListViewFits)
        Me.DXPanelMain.Controls.Add(Me.FlowPanelButtons)
        Me.ClientSize = New System.Drawing.Size(580, 300)
        Me.Name = "FitManagerDialog"
        Me.Text = "Fit Manager"
    End Sub

    Friend WithEvents ListViewFits As System.Windows.Forms.ListView
    Friend WithEvents FlowPanelButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXButtonNewFit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonNewBatchFit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonGoto As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonDelete As DevExpress.XtraEditors.SimpleButton

End Class
