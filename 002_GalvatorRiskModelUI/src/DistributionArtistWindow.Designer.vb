<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DistributionArtistWindow
    Inherits Galvator.DT.CoreUI.GalvatorWindow

    'Form overrides dispose to clean up the component list.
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
        Me.BackgroundPictureBox = New System.Windows.Forms.PictureBox()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator4 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonExportOptions = New DevExpress.XtraEditors.DropDownButton()
        Me.DXDropDownButtonGraphType = New DevExpress.XtraEditors.DropDownButton()
        Me.DXButtonWriteToCell = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonNewCurve = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.BackgroundPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonNewCurve)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExportOptions)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator4)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonWriteToCell)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonGraphType)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 375)
        Me.DXPanelBottom.Size = New System.Drawing.Size(593, 24)
        Me.DXPanelBottom.TabIndex = 4
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonGraphType, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonWriteToCell, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator4, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExportOptions, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonNewCurve, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.BackgroundPictureBox)
        Me.DXPanelMain.Size = New System.Drawing.Size(593, 364)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(603, 403)
        '
        'BackgroundPictureBox
        '
        Me.BackgroundPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackgroundPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.BackgroundPictureBox.Margin = New System.Windows.Forms.Padding(0)
        Me.BackgroundPictureBox.Name = "BackgroundPictureBox"
        Me.BackgroundPictureBox.Size = New System.Drawing.Size(593, 364)
        Me.BackgroundPictureBox.TabIndex = 3
        Me.BackgroundPictureBox.TabStop = False
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DXPanelSeparator3.MaximumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.MinimumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 5
        '
        'DXPanelSeparator4
        '
        Me.DXPanelSeparator4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator4.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator4.Location = New System.Drawing.Point(486, 0)
        Me.DXPanelSeparator4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DXPanelSeparator4.MaximumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator4.MinimumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator4.Name = "DXPanelSeparator4"
        Me.DXPanelSeparator4.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator4.TabIndex = 7
        '
        'DXPanelSeparator5
        '
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparator5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DXPanelSeparator5.MaximumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.MinimumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 6
        '
        'DXDropDownButtonExportOptions
        '
        Me.DXDropDownButtonExportOptions.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExportOptions.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonExportOptions.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonExportOptions.Location = New System.Drawing.Point(462, 0)
        Me.DXDropDownButtonExportOptions.Name = "DXDropDownButtonExportOptions"
        Me.DXDropDownButtonExportOptions.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExportOptions.TabIndex = 11
        Me.DXDropDownButtonExportOptions.Text = ControlChars.NewLine & " "
        '
        'DXDropDownButtonGraphType
        '
        Me.DXDropDownButtonGraphType.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonGraphType.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonGraphType.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonGraphType.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonGraphType.Name = "DXDropDownButtonGraphType"
        Me.DXDropDownButtonGraphType.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonGraphType.TabIndex = 9
        Me.DXDropDownButtonGraphType.Text = ControlChars.NewLine & " "
        '
        'DXButtonWriteToCell
        '
        Me.DXButtonWriteToCell.AutoSize = True
        Me.DXButtonWriteToCell.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonWriteToCell.Location = New System.Drawing.Point(490, 0)
        Me.DXButtonWriteToCell.Name = "DXButtonWriteToCell"
        Me.DXButtonWriteToCell.Size = New System.Drawing.Size(66, 24)
        Me.DXButtonWriteToCell.TabIndex = 12
        Me.DXButtonWriteToCell.Text = "Write to Cell"
        '
        'DXButtonNewCurve
        '
        Me.DXButtonNewCurve.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.DXButtonNewCurve.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonNewCurve.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXButtonNewCurve.Location = New System.Drawing.Point(56, 0)
        Me.DXButtonNewCurve.Name = "DXButtonNewCurve"
        Me.DXButtonNewCurve.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonNewCurve.TabIndex = 10
        '
        'DistributionArtistWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(603, 403)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(5, 7, 5, 7)
        Me.MinimumSize = New System.Drawing.Size(350, 180)
        Me.Name = "DistributionArtistWindow"
        Me.Text = "DistributionArtistDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.BackgroundPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BackgroundPictureBox As PictureBox
    Private WithEvents DXDropDownButtonExportOptions As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXDropDownButtonGraphType As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXPanelSeparator4 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXButtonWriteToCell As DevExpress.XtraEditors.SimpleButton
    Private WithEvents DXButtonNewCurve As DevExpress.XtraEditors.SimpleButton
End Class
