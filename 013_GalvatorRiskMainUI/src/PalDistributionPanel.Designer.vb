<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalDistributionPanel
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
        Me.DXMemoDebug = New DevExpress.XtraEditors.MemoEdit()
        Me.DXGridMain = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.DXTooltipController = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.DXMemoDebug.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXMemoDebug
        '
        Me.DXMemoDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXMemoDebug.EditValue = "Debug Output"
        Me.DXMemoDebug.Location = New System.Drawing.Point(0, 0)
        Me.DXMemoDebug.Name = "DXMemoDebug"
        Me.DXMemoDebug.Size = New System.Drawing.Size(249, 481)
        Me.DXMemoDebug.TabIndex = 1
        '
        'DXGridMain
        '
        Me.DXGridMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridMain.Location = New System.Drawing.Point(0, 0)
        Me.DXGridMain.Name = "DXGridMain"
        Me.DXGridMain.Size = New System.Drawing.Size(249, 481)
        Me.DXGridMain.TabIndex = 3
        '
        'PalDistributionPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGridMain)
        Me.Controls.Add(Me.DXMemoDebug)
        Me.Name = "PalDistributionPanel"
        Me.Size = New System.Drawing.Size(249, 481)
        CType(Me.DXMemoDebug.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXMemoDebug As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents DXGridMain As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents DXTooltipController As DevExpress.Utils.ToolTipController

End Class
