<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FunctionSwapPreviewDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The preview grid above the report button.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 1, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Me.DXGridPreview = New DevExpress.XtraGrid.GridControl() With {.Name = "DXGridPreview", .Dock = DockStyle.Fill}
        Me.DXGridViewPreview = New DevExpress.XtraGrid.Views.Grid.GridView() With {.Name = "DXGridViewPreview"}
        Me.DXGridPreview.MainView = Me.DXGridViewPreview
        Me.DXGridViewPreview.GridControl = Me.DXGridPreview
        Me.DXDropDownButtonReport = New DevExpress.XtraEditors.DropDownButton() With {.Name = "DXDropDownButtonReport"}
        Me.TLPanelMain.Controls.Add(Me.DXGridPreview)
        Me.TLPanelMain.Controls.Add(Me.DXDropDownButtonReport)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(640, 420)
        Me.Name = "FunctionSwapPreviewDialog"
        Me.Text = "Function Swap Preview"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGridPreview As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewPreview As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXDropDownButtonReport As DevExpress.XtraEditors.DropDownButton

End Class
