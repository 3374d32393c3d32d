<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalFitSummaryTable
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXVGridControl = New DevExpress.XtraVerticalGrid.VGridControl()
        CType(Me.DXVGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout
        '
        'DXVGridControl
        '
        Me.DXVGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXVGridControl.Location = New System.Drawing.Point(0, 0)
        Me.DXVGridControl.Name = "DXVGridControl"
        Me.DXVGridControl.Size = New System.Drawing.Size(538, 348)
        Me.DXVGridControl.TabIndex = 0
        '
        'PalFitSummaryTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXVGridControl)
        Me.Name = "PalFitSummaryTable"
        Me.Size = New System.Drawing.Size(538, 348)
        CType(Me.DXVGridControl, System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents DXVGridControl As DevExpress.XtraVerticalGrid.VGridControl
End Class
