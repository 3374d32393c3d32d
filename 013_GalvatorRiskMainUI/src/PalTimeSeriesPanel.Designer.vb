<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalTimeSeriesPanel
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DXGridMain = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.DXToolTipController = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXGridMain
        '
        Me.DXGridMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridMain.Location = New System.Drawing.Point(0, 0)
        Me.DXGridMain.Name = "DXGridMain"
        Me.DXGridMain.Size = New System.Drawing.Size(249, 481)
        Me.DXGridMain.TabIndex = 4
        '
        'PalTimeSeriesPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGridMain)
        Me.Name = "PalTimeSeriesPanel"
        Me.Size = New System.Drawing.Size(249, 481)
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXGridMain As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents DXToolTipController As DevExpress.Utils.ToolTipController

End Class
