<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ScatterGraphWindow
	Inherits Galvator.Risk.ResultsUI.ResultGraphWindow

	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit
		Me.DXPanelRoot.SuspendLayout
		Me.SuspendLayout
		'
		'DXPanelBottom
		'
		Me.DXPanelBottom.Location = New System.Drawing.Point(5, 402)
		'
		'DXPanelMain
		'
		Me.DXPanelMain.Size = New System.Drawing.Size(768, 391)
		'
		'DXPanelRoot
		'
		Me.DXPanelRoot.Size = New System.Drawing.Size(778, 431)
		'
		'Appearance
		'
		Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Appearance.Options.UseBackColor = True
		'
		'ScatterGraphWindow
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(778, 431)
		Me.Name = "ScatterGraphWindow"
		CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit
		Me.DXPanelRoot.ResumeLayout(false)
		Me.ResumeLayout(false)

End Sub

End Class
