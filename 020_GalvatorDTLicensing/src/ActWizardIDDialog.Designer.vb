<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActWizardIDDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActWizardIDDialog))
        Me.DXLabelPrompt = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelActivationID = New System.Windows.Forms.Label()
        Me.PalTextActivationID = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXSeparatorBottom = New DevExpress.XtraEditors.SeparatorControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PalTextActivationID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 133)
        Me.DXPanelBottom.Size = New System.Drawing.Size(479, 24)
        Me.DXPanelBottom.TabIndex = 8
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXSeparatorBottom)
        Me.DXPanelMain.Controls.Add(Me.PalTextActivationID)
        Me.DXPanelMain.Controls.Add(Me.DXLabelActivationID)
        Me.DXPanelMain.Controls.Add(Me.DXLabelPrompt)
        Me.DXPanelMain.Size = New System.Drawing.Size(479, 123)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(489, 162)
        '
        'DXLabelPrompt
        '
        Me.DXLabelPrompt.Appearance.Options.UseTextOptions = True
        Me.DXLabelPrompt.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelPrompt.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelPrompt.Location = New System.Drawing.Point(0, 0)
        Me.DXLabelPrompt.Name = "DXLabelPrompt"
        Me.DXLabelPrompt.Size = New System.Drawing.Size(479, 39)
        Me.DXLabelPrompt.TabIndex = 3
        Me.DXLabelPrompt.Text = resources.GetString("DXLabelPrompt.Text")
        '
        'DXLabelActivationID
        '
        Me.DXLabelActivationID.Location = New System.Drawing.Point(18, 76)
        Me.DXLabelActivationID.Name = "DXLabelActivationID"
        Me.DXLabelActivationID.Size = New System.Drawing.Size(120, 17)
        Me.DXLabelActivationID.TabIndex = 6
        Me.DXLabelActivationID.Text = "Activation ID"
        '
        'PalTextActivationID
        '
        Me.PalTextActivationID.Location = New System.Drawing.Point(134, 73)
        Me.PalTextActivationID.Name = "PalTextActivationID"
        Me.PalTextActivationID.Size = New System.Drawing.Size(305, 20)
        Me.PalTextActivationID.TabIndex = 4
        '
        'DXSeparatorBottom
        '
        Me.DXSeparatorBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXSeparatorBottom.LineAlignment = DevExpress.XtraEditors.Alignment.Center
        Me.DXSeparatorBottom.LineThickness = 1
        Me.DXSeparatorBottom.Location = New System.Drawing.Point(0, 120)
        Me.DXSeparatorBottom.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.DXSeparatorBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.DXSeparatorBottom.Name = "DXSeparatorBottom"
        Me.DXSeparatorBottom.Padding = New System.Windows.Forms.Padding(0)
        Me.DXSeparatorBottom.Size = New System.Drawing.Size(479, 3)
        Me.DXSeparatorBottom.TabIndex = 7
        '
        'ActWizardIDDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(489, 162)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ActWizardIDDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PalTextActivationID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalTextActivationID As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents DXLabelActivationID As Label
    Friend WithEvents DXSeparatorBottom As DevExpress.XtraEditors.SeparatorControl
End Class
