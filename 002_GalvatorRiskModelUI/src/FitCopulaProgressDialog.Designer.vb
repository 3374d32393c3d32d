<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitCopulaProgressDialog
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
        Me.components = New System.ComponentModel.Container()
        Me.TimerProgressCheck = New System.Windows.Forms.Timer(Me.components)
        Me.DXPanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.DXLabelProgressText = New DevExpress.XtraEditors.LabelControl()
        Me.DXProgressMain = New DevExpress.XtraEditors.ProgressBarControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelTop.SuspendLayout()
        CType(Me.DXProgressMain.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 87)
        Me.DXPanelBottom.Size = New System.Drawing.Size(371, 24)
        Me.DXPanelBottom.TabIndex = 7
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Size = New System.Drawing.Size(381, 116)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(284, 354)
        '
        'TimerProgressCheck
        '
        '
        'DXPanelTop
        '
        Me.DXPanelTop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelTop.Controls.Add(Me.DXLabelProgressText)
        Me.DXPanelTop.Controls.Add(Me.DXProgressMain)
        Me.DXPanelTop.Location = New System.Drawing.Point(5, 5)
        Me.DXPanelTop.Name = "DXPanelTop"
        Me.DXPanelTop.Size = New System.Drawing.Size(371, 77)
        Me.DXPanelTop.TabIndex = 2
        '
        'DXLabelProgressText
        '
        Me.DXLabelProgressText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DXLabelProgressText.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelProgressText.Location = New System.Drawing.Point(12, 12)
        Me.DXLabelProgressText.Name = "DXLabelProgressText"
        Me.DXLabelProgressText.Size = New System.Drawing.Size(347, 13)
        Me.DXLabelProgressText.TabIndex = 2
        Me.DXLabelProgressText.Text = "DXLabelProgressText"
        '
        'DXProgressMain
        '
        Me.DXProgressMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXProgressMain.Location = New System.Drawing.Point(12, 41)
        Me.DXProgressMain.Name = "DXProgressMain"
        Me.DXProgressMain.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXProgressMain.Properties.EndColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgressMain.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.DXProgressMain.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.DXProgressMain.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Broken
        Me.DXProgressMain.Properties.ShowTitle = True
        Me.DXProgressMain.Properties.StartColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgressMain.Size = New System.Drawing.Size(347, 26)
        Me.DXProgressMain.TabIndex = 3
        '
        'FitCopulaProgressDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(381, 116)
        Me.Controls.Add(Me.DXPanelTop)
        Me.Name = "FitCopulaProgressDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        Me.Controls.SetChildIndex(Me.DXPanelTop, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelTop.ResumeLayout(False)
        CType(Me.DXProgressMain.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TimerProgressCheck As System.Windows.Forms.Timer
    Friend WithEvents DXPanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXLabelProgressText As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXProgressMain As DevExpress.XtraEditors.ProgressBarControl

End Class
