<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalSplitCheckButton
    Inherits System.Windows.Forms.UserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PalSplitCheckButton))
        Me.DDButton = New DevExpress.XtraEditors.DropDownButton()
        Me.CheckButton = New DevExpress.XtraEditors.CheckButton()
        Me.SuspendLayout()
        '
        'DDButton
        '
        Me.DDButton.Appearance.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.DDButton.Appearance.Options.UseBackColor = True
        Me.DDButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DDButton.ImageOptions.Image = CType(resources.GetObject("DDButton.ImageOptions.Image"), System.Drawing.Image)
        Me.DDButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DDButton.Location = New System.Drawing.Point(0, 0)
        Me.DDButton.Name = "DDButton"
        Me.DDButton.Size = New System.Drawing.Size(43, 24)
        Me.DDButton.TabIndex = 35
        '
        'CheckButton
        '
        Me.CheckButton.AllowAllUnchecked = True
        Me.CheckButton.AllowFocus = False
        Me.CheckButton.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.CheckButton.AppearancePressed.Options.UseBackColor = True
        Me.CheckButton.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.CheckButton.Checked = True
        Me.CheckButton.ImageOptions.Image = CType(resources.GetObject("CheckButton.ImageOptions.Image"), System.Drawing.Image)
        Me.CheckButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.CheckButton.Location = New System.Drawing.Point(2, 2)
        Me.CheckButton.Name = "CheckButton"
        Me.CheckButton.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.CheckButton.Size = New System.Drawing.Size(20, 20)
        Me.CheckButton.TabIndex = 36
        '
        'SplitCheckButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DDButton)
        Me.Controls.Add(Me.CheckButton)
        Me.MinimumSize = New System.Drawing.Size(43, 24)
        Me.Name = "SplitCheckButton"
        Me.Size = New System.Drawing.Size(43, 24)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CheckButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DDButton As DevExpress.XtraEditors.DropDownButton
End Class
