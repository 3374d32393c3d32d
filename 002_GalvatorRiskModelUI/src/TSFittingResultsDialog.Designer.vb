<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class TSFittingResultsDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The ranked fits at the left; the graph of the selected fit, its function and the buttons at the right.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SplitMain = New System.Windows.Forms.SplitContainer() With {.Name = "SplitMain", .Dock = DockStyle.Fill, .SplitterDistance = 330}
        Me.ListViewFits = New System.Windows.Forms.ListView() With {.Name = "ListViewFits", .Dock = DockStyle.Fill, .View = View.Details,
            .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
        Me.PalGraphControl = New DT.Graphing.GraphControl() With {.Name = "PalGraphControl", .Dock = DockStyle.Fill}
        Me.DXTextFunction = New DevExpress.XtraEditors.TextEdit() With {.Name = "DXTextFunction", .Dock = DockStyle.Bottom}
        Me.DXTextFunction.Properties.ReadOnly = True
        Me.FlowPanelButtons = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelButtons", .Dock = DockStyle.Bottom, .Height = 32}
        Me.DXButtonBack = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonBack", .Text = "< &Back to Settings", .Width = 120}
        Me.DXButtonWrite = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonWrite", .Text = "&Write to Cells...", .Width = 110}
        Me.DXButtonGraphOptions = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonGraphOptions", .Text = "&Graph Options...", .Width = 110}
        Me.FlowPanelButtons.Controls.AddRange({Me.DXButtonBack, Me.DXButtonWrite, Me.DXButtonGraphOptions})
        Me.SplitMain.Panel1.Controls.Add(Me.ListViewFits)
        Me.SplitMain.Panel2.Controls.Add(Me.PalGraphControl)
        Me.SplitMain.Panel2.Controls.Add(Me.DXTextFunction)
        Me.SplitMain.Panel2.Controls.Add(Me.FlowPanelButtons)
        Me.DXPanelMain.Controls.Add(Me.SplitMain)
        Me.ClientSize = New System.Drawing.Size(900, 480)
        Me.Name = "TSFittingResultsDialog"
        Me.Text = "Time Series Fit Results"
    End Sub

    Friend WithEvents SplitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents ListViewFits As System.Windows.Forms.ListView
    Friend WithEvents PalGraphControl As DT.Graphing.GraphControl
    Friend WithEvents DXTextFunction As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FlowPanelButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXButtonBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonWrite As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonGraphOptions As DevExpress.XtraEditors.SimpleButton

End Class
