<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PercentileDefaultsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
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
        Me.DXGridPercentiles = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewPercentiles = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXButtonCopyFromRange = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGridPercentiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewPercentiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonCopyFromRange)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 282)
        Me.DXPanelBottom.Size = New System.Drawing.Size(262, 24)
        Me.DXPanelBottom.TabIndex = 9
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonCopyFromRange, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridPercentiles)
        Me.DXPanelMain.Size = New System.Drawing.Size(262, 271)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(272, 311)
        '
        'DXGridPercentiles
        '
        Me.DXGridPercentiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridPercentiles.Location = New System.Drawing.Point(0, 0)
        Me.DXGridPercentiles.MainView = Me.DXGridViewPercentiles
        Me.DXGridPercentiles.Name = "DXGridPercentiles"
        Me.DXGridPercentiles.Size = New System.Drawing.Size(262, 271)
        Me.DXGridPercentiles.TabIndex = 3
        Me.DXGridPercentiles.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewPercentiles})
        '
        'DXGridViewPercentiles
        '
        Me.DXGridViewPercentiles.GridControl = Me.DXGridPercentiles
        Me.DXGridViewPercentiles.Name = "DXGridViewPercentiles"
        '
        'DXButtonCopyFromRange
        '
        Me.DXButtonCopyFromRange.AutoSize = True
        Me.DXButtonCopyFromRange.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonCopyFromRange.Location = New System.Drawing.Point(28, 0)
        Me.DXButtonCopyFromRange.Name = "DXButtonCopyFromRange"
        Me.DXButtonCopyFromRange.Size = New System.Drawing.Size(91, 24)
        Me.DXButtonCopyFromRange.TabIndex = 11
        Me.DXButtonCopyFromRange.Text = "Copy from Range"
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 56
        '
        'PercentileDefaultsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(272, 311)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "PercentileDefaultsDialog"
        Me.Text = "PercentileDefaultsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGridPercentiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewPercentiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXGridPercentiles As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewPercentiles As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXButtonCopyFromRange As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
End Class
