Namespace Dialog

	Partial Public NotInheritable Class OptionsDialog
		Inherits System.Windows.Forms.Form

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
		Friend WithEvents ButtonOK As System.Windows.Forms.Button
		Friend WithEvents ButtonCancel As System.Windows.Forms.Button
		Friend WithEvents ButtonHelp As System.Windows.Forms.Button
		Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsDialog))
			Me.TabControlMain = New System.Windows.Forms.TabControl()
			Me.ButtonOK = New System.Windows.Forms.Button()
			Me.ButtonCancel = New System.Windows.Forms.Button()
			Me.ButtonHelp = New System.Windows.Forms.Button()
			Me.SuspendLayout()
			'
			'TabControlMain
			'
			Me.TabControlMain.Location = New System.Drawing.Point(2, 1)
			Me.TabControlMain.Name = "TabControlMain"
			Me.TabControlMain.SelectedIndex = 0
			Me.TabControlMain.Size = New System.Drawing.Size(438, 462)
			Me.TabControlMain.TabIndex = 0
			'
			'ButtonOK
			'
			Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.ButtonOK.Location = New System.Drawing.Point(284, 467)
			Me.ButtonOK.Name = "ButtonOK"
			Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
			Me.ButtonOK.TabIndex = 2
			Me.ButtonOK.Text = "OK"
			'
			'ButtonCancel
			'
			Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.ButtonCancel.Location = New System.Drawing.Point(362, 467)
			Me.ButtonCancel.Name = "ButtonCancel"
			Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
			Me.ButtonCancel.TabIndex = 3
			Me.ButtonCancel.Text = "Cancel"
			'
			'ButtonHelp
			'
			Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
			Me.ButtonHelp.Location = New System.Drawing.Point(2, 467)
			Me.ButtonHelp.Name = "ButtonHelp"
			Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
			Me.ButtonHelp.TabIndex = 4
			'
			'OptionsDialog
			'
			Me.AcceptButton = Me.ButtonOK
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.CancelButton = Me.ButtonCancel
			Me.ClientSize = New System.Drawing.Size(440, 496)
			Me.Controls.Add(Me.ButtonHelp)
			Me.Controls.Add(Me.ButtonCancel)
			Me.Controls.Add(Me.ButtonOK)
			Me.Controls.Add(Me.TabControlMain)
			Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
			Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
			Me.KeyPreview = True
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "OptionsDialog"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Graph Options"
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
