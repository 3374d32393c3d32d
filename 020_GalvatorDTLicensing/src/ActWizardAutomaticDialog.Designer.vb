<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ActWizardAutomaticDialog
  Inherits CoreUI.GalvatorDialog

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
    Me.components = New System.ComponentModel.Container()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.DXLabelManual = New DevExpress.XtraEditors.LabelControl()
    Me.DXLabelChangeID = New DevExpress.XtraEditors.LabelControl()
    Me.DXButtonManual = New DevExpress.XtraEditors.SimpleButton()
    Me.DXButtonChangeID = New DevExpress.XtraEditors.SimpleButton()
    Me.DXMemoStatusInfo = New DevExpress.XtraEditors.MemoEdit()
    Me.DXButtonRetry = New DevExpress.XtraEditors.SimpleButton()
    Me.DXLabelRetry = New DevExpress.XtraEditors.LabelControl()
    Me.DXSeparatorBottom = New DevExpress.XtraEditors.SeparatorControl()
    Me.TimerDelay = New System.Windows.Forms.Timer(Me.components)
    CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXPanelMain.SuspendLayout()
    CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXPanelRoot.SuspendLayout()
    Me.TableLayoutPanel1.SuspendLayout()
    CType(Me.DXMemoStatusInfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'DXPanelBottom
    '
    Me.DXPanelBottom.Location = New System.Drawing.Point(5, 231)
    Me.DXPanelBottom.Size = New System.Drawing.Size(571, 24)
    Me.DXPanelBottom.TabIndex = 16
    '
    'DXPanelMain
    '
    Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
    Me.DXPanelMain.Size = New System.Drawing.Size(571, 221)
    '
    'DXPanelRoot
    '
    Me.DXPanelRoot.Size = New System.Drawing.Size(581, 260)
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 211.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelManual, 1, 3)
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelChangeID, 1, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.DXButtonManual, 0, 3)
    Me.TableLayoutPanel1.Controls.Add(Me.DXButtonChangeID, 0, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.DXMemoStatusInfo, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.DXButtonRetry, 0, 1)
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelRetry, 1, 1)
    Me.TableLayoutPanel1.Controls.Add(Me.DXSeparatorBottom, 0, 4)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 5
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(571, 221)
    Me.TableLayoutPanel1.TabIndex = 3
    '
    'DXLabelManual
    '
    Me.DXLabelManual.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXLabelManual.Location = New System.Drawing.Point(214, 192)
    Me.DXLabelManual.Name = "DXLabelManual"
    Me.DXLabelManual.Size = New System.Drawing.Size(354, 22)
    Me.DXLabelManual.TabIndex = 14
    Me.DXLabelManual.Text = "- If you have limited internet access, use this method."
    '
    'DXLabelChangeID
    '
    Me.DXLabelChangeID.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXLabelChangeID.Location = New System.Drawing.Point(214, 164)
    Me.DXLabelChangeID.Name = "DXLabelChangeID"
    Me.DXLabelChangeID.Size = New System.Drawing.Size(354, 22)
    Me.DXLabelChangeID.TabIndex = 12
    Me.DXLabelChangeID.Text = "- Try activating a different license"
    '
    'DXButtonManual
    '
    Me.DXButtonManual.AutoSize = True
    Me.DXButtonManual.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXButtonManual.Location = New System.Drawing.Point(15, 192)
    Me.DXButtonManual.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
    Me.DXButtonManual.Name = "DXButtonManual"
    Me.DXButtonManual.Size = New System.Drawing.Size(193, 22)
    Me.DXButtonManual.TabIndex = 13
    Me.DXButtonManual.Text = "Activate Manually"
    '
    'DXButtonChangeID
    '
    Me.DXButtonChangeID.AutoSize = True
    Me.DXButtonChangeID.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXButtonChangeID.Location = New System.Drawing.Point(15, 164)
    Me.DXButtonChangeID.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
    Me.DXButtonChangeID.Name = "DXButtonChangeID"
    Me.DXButtonChangeID.Size = New System.Drawing.Size(193, 22)
    Me.DXButtonChangeID.TabIndex = 11
    Me.DXButtonChangeID.Text = "Change ID"
    '
    'DXMemoStatusInfo
    '
    Me.TableLayoutPanel1.SetColumnSpan(Me.DXMemoStatusInfo, 2)
    Me.DXMemoStatusInfo.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXMemoStatusInfo.Location = New System.Drawing.Point(0, 0)
    Me.DXMemoStatusInfo.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
    Me.DXMemoStatusInfo.Name = "DXMemoStatusInfo"
    Me.DXMemoStatusInfo.Properties.AcceptsReturn = False
    Me.DXMemoStatusInfo.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.DXMemoStatusInfo.Properties.Appearance.Options.UseFont = True
    Me.DXMemoStatusInfo.Properties.HideSelection = False
    Me.DXMemoStatusInfo.Properties.ReadOnly = True
    Me.DXMemoStatusInfo.Properties.UseReadOnlyAppearance = False
    Me.DXMemoStatusInfo.Size = New System.Drawing.Size(571, 128)
    Me.DXMemoStatusInfo.TabIndex = 4
    '
    'DXButtonRetry
    '
    Me.DXButtonRetry.AutoSize = True
    Me.DXButtonRetry.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXButtonRetry.Location = New System.Drawing.Point(15, 136)
    Me.DXButtonRetry.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
    Me.DXButtonRetry.Name = "DXButtonRetry"
    Me.DXButtonRetry.Size = New System.Drawing.Size(193, 22)
    Me.DXButtonRetry.TabIndex = 9
    Me.DXButtonRetry.Text = "Retry"
    '
    'DXLabelRetry
    '
    Me.DXLabelRetry.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXLabelRetry.Location = New System.Drawing.Point(214, 136)
    Me.DXLabelRetry.Name = "DXLabelRetry"
    Me.DXLabelRetry.Size = New System.Drawing.Size(354, 22)
    Me.DXLabelRetry.TabIndex = 10
    Me.DXLabelRetry.Text = "- Try to activate the license again"
    '
    'DXSeparatorBottom
    '
    Me.TableLayoutPanel1.SetColumnSpan(Me.DXSeparatorBottom, 2)
    Me.DXSeparatorBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.DXSeparatorBottom.LineAlignment = DevExpress.XtraEditors.Alignment.Center
    Me.DXSeparatorBottom.LineThickness = 1
    Me.DXSeparatorBottom.Location = New System.Drawing.Point(0, 218)
    Me.DXSeparatorBottom.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
    Me.DXSeparatorBottom.Margin = New System.Windows.Forms.Padding(0)
    Me.DXSeparatorBottom.Name = "DXSeparatorBottom"
    Me.DXSeparatorBottom.Padding = New System.Windows.Forms.Padding(0)
    Me.DXSeparatorBottom.Size = New System.Drawing.Size(571, 3)
    Me.DXSeparatorBottom.TabIndex = 15
    '
    'TimerDelay
    '
    '
    'ActWizardAutomaticDialog
    '
    Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
    Me.Appearance.Options.UseBackColor = True
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.ClientSize = New System.Drawing.Size(581, 260)
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Name = "ActWizardAutomaticDialog"
    Me.Text = "Automatic Activation"
    Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
    CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXPanelMain.ResumeLayout(False)
    CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXPanelRoot.ResumeLayout(False)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    CType(Me.DXMemoStatusInfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
  Friend WithEvents DXLabelManual As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXLabelChangeID As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXButtonManual As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents DXButtonChangeID As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents DXMemoStatusInfo As DevExpress.XtraEditors.MemoEdit
  Friend WithEvents DXButtonRetry As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents DXLabelRetry As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXSeparatorBottom As DevExpress.XtraEditors.SeparatorControl
  Friend WithEvents TimerDelay As System.Windows.Forms.Timer
End Class
