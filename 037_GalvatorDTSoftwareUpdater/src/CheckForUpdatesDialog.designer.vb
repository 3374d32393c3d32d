<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckForUpdatesDialog
  Inherits Galvator.DT.CoreUI.GalvatorDialog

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
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.DXLabelMain = New DevExpress.XtraEditors.LabelControl()
    Me.DXLabelPostpone = New DevExpress.XtraEditors.LabelControl()
    Me.DXLabelGetInfo = New DevExpress.XtraEditors.LabelControl()
    Me.DXLabelDownload = New DevExpress.XtraEditors.LabelControl()
    Me.DXButtonPostpone = New DevExpress.XtraEditors.SimpleButton()
    Me.DXButtonGetInfo = New DevExpress.XtraEditors.SimpleButton()
    Me.DXButtonDownload = New DevExpress.XtraEditors.SimpleButton()
    Me.DXSeparatorBottom = New DevExpress.XtraEditors.SeparatorControl()
    CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXPanelMain.SuspendLayout()
    CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXPanelRoot.SuspendLayout()
    Me.TableLayoutPanel1.SuspendLayout()
    CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'DXPanelBottom
    '
    Me.DXPanelBottom.Location = New System.Drawing.Point(5, 203)
    Me.DXPanelBottom.Size = New System.Drawing.Size(543, 24)
    Me.DXPanelBottom.TabIndex = 12
    '
    'DXPanelMain
    '
    Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
    Me.DXPanelMain.Size = New System.Drawing.Size(543, 186)
    Me.DXPanelMain.TabIndex = 2
    '
    'DXPanelRoot
    '
    Me.DXPanelRoot.Size = New System.Drawing.Size(553, 232)
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.AutoSize = True
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelMain, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelPostpone, 1, 4)
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelGetInfo, 1, 3)
    Me.TableLayoutPanel1.Controls.Add(Me.DXLabelDownload, 1, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.DXButtonPostpone, 0, 4)
    Me.TableLayoutPanel1.Controls.Add(Me.DXButtonGetInfo, 0, 3)
    Me.TableLayoutPanel1.Controls.Add(Me.DXButtonDownload, 0, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.DXSeparatorBottom, 0, 5)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 6
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(543, 186)
    Me.TableLayoutPanel1.TabIndex = 3
    '
    'DXLabelMain
    '
    Me.DXLabelMain.Appearance.Options.UseTextOptions = True
    Me.DXLabelMain.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
    Me.DXLabelMain.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.DXLabelMain.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
    Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelMain, 2)
    Me.DXLabelMain.Dock = System.Windows.Forms.DockStyle.Left
    Me.DXLabelMain.Location = New System.Drawing.Point(5, 5)
    Me.DXLabelMain.Margin = New System.Windows.Forms.Padding(5)
    Me.DXLabelMain.Name = "DXLabelMain"
    Me.DXLabelMain.Size = New System.Drawing.Size(533, 13)
    Me.DXLabelMain.TabIndex = 4
    Me.DXLabelMain.Text = "Main Text"
    '
    'DXLabelPostpone
    '
    Me.DXLabelPostpone.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXLabelPostpone.Location = New System.Drawing.Point(206, 90)
    Me.DXLabelPostpone.Name = "DXLabelPostpone"
    Me.DXLabelPostpone.Size = New System.Drawing.Size(334, 26)
    Me.DXLabelPostpone.TabIndex = 10
    Me.DXLabelPostpone.Text = "- Postpone Description"
    '
    'DXLabelGetInfo
    '
    Me.DXLabelGetInfo.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXLabelGetInfo.Location = New System.Drawing.Point(206, 58)
    Me.DXLabelGetInfo.Name = "DXLabelGetInfo"
    Me.DXLabelGetInfo.Size = New System.Drawing.Size(334, 26)
    Me.DXLabelGetInfo.TabIndex = 8
    Me.DXLabelGetInfo.Text = "- Get More Info Description"
    '
    'DXLabelDownload
    '
    Me.DXLabelDownload.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXLabelDownload.Location = New System.Drawing.Point(206, 26)
    Me.DXLabelDownload.Name = "DXLabelDownload"
    Me.DXLabelDownload.Size = New System.Drawing.Size(334, 26)
    Me.DXLabelDownload.TabIndex = 6
    Me.DXLabelDownload.Text = "- Download Description"
    '
    'DXButtonPostpone
    '
    Me.DXButtonPostpone.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXButtonPostpone.Location = New System.Drawing.Point(5, 92)
    Me.DXButtonPostpone.Margin = New System.Windows.Forms.Padding(5)
    Me.DXButtonPostpone.Name = "DXButtonPostpone"
    Me.DXButtonPostpone.Size = New System.Drawing.Size(193, 22)
    Me.DXButtonPostpone.TabIndex = 9
    Me.DXButtonPostpone.Text = "Postpone"
    '
    'DXButtonGetInfo
    '
    Me.DXButtonGetInfo.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXButtonGetInfo.Location = New System.Drawing.Point(5, 60)
    Me.DXButtonGetInfo.Margin = New System.Windows.Forms.Padding(5)
    Me.DXButtonGetInfo.Name = "DXButtonGetInfo"
    Me.DXButtonGetInfo.Size = New System.Drawing.Size(193, 22)
    Me.DXButtonGetInfo.TabIndex = 7
    Me.DXButtonGetInfo.Text = "Get More Information"
    '
    'DXButtonDownload
    '
    Me.DXButtonDownload.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXButtonDownload.Location = New System.Drawing.Point(5, 28)
    Me.DXButtonDownload.Margin = New System.Windows.Forms.Padding(5)
    Me.DXButtonDownload.Name = "DXButtonDownload"
    Me.DXButtonDownload.Size = New System.Drawing.Size(193, 22)
    Me.DXButtonDownload.TabIndex = 5
    Me.DXButtonDownload.Text = "Download"
    '
    'DXSeparatorBottom
    '
    Me.TableLayoutPanel1.SetColumnSpan(Me.DXSeparatorBottom, 2)
    Me.DXSeparatorBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.DXSeparatorBottom.LineAlignment = DevExpress.XtraEditors.Alignment.Near
    Me.DXSeparatorBottom.LineThickness = 1
    Me.DXSeparatorBottom.Location = New System.Drawing.Point(0, 183)
    Me.DXSeparatorBottom.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
    Me.DXSeparatorBottom.Margin = New System.Windows.Forms.Padding(0)
    Me.DXSeparatorBottom.Name = "DXSeparatorBottom"
    Me.DXSeparatorBottom.Padding = New System.Windows.Forms.Padding(0)
    Me.DXSeparatorBottom.Size = New System.Drawing.Size(543, 3)
    Me.DXSeparatorBottom.TabIndex = 11
    '
    'CheckForUpdatesDialog
    '
    Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
    Me.Appearance.Options.UseBackColor = True
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(553, 232)
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Name = "CheckForUpdatesDialog"
    Me.ShowInTaskbar = False
    Me.Text = "CheckForUpdatesDialog"
    Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
    CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXPanelMain.ResumeLayout(False)
    Me.DXPanelMain.PerformLayout()
    CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXPanelRoot.ResumeLayout(False)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents DXLabelGetInfo As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXLabelDownload As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXButtonGetInfo As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents DXButtonDownload As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents DXLabelMain As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXLabelPostpone As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXButtonPostpone As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents DXSeparatorBottom As DevExpress.XtraEditors.SeparatorControl
End Class
