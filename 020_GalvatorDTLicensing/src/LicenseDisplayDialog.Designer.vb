<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseDisplayDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelAction4 = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelAction3 = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelAction2 = New DevExpress.XtraEditors.LabelControl()
        Me.DXButtonAction4 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonAction3 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonAction2 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXMemoLicenseInfo = New DevExpress.XtraEditors.MemoEdit()
        Me.DXButtonAction1 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXLabelAction1 = New DevExpress.XtraEditors.LabelControl()
        Me.DXSeparatorBottom = New DevExpress.XtraEditors.SeparatorControl()
        Me.DXDropButtonAdvanced = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXMemoLicenseInfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropButtonAdvanced)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 287)
        Me.DXPanelBottom.Size = New System.Drawing.Size(619, 24)
        Me.DXPanelBottom.TabIndex = 18
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropButtonAdvanced, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(619, 277)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(629, 316)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 211.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelAction4, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelAction3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelAction2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonAction4, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonAction3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonAction2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXMemoLicenseInfo, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonAction1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelAction1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXSeparatorBottom, 0, 5)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(619, 277)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXLabelAction4
        '
        Me.DXLabelAction4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelAction4.Location = New System.Drawing.Point(214, 220)
        Me.DXLabelAction4.Name = "DXLabelAction4"
        Me.DXLabelAction4.Size = New System.Drawing.Size(402, 22)
        Me.DXLabelAction4.TabIndex = 16
        Me.DXLabelAction4.Text = "- License Action Description #4"
        '
        'DXLabelAction3
        '
        Me.DXLabelAction3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelAction3.Location = New System.Drawing.Point(214, 192)
        Me.DXLabelAction3.Name = "DXLabelAction3"
        Me.DXLabelAction3.Size = New System.Drawing.Size(402, 22)
        Me.DXLabelAction3.TabIndex = 14
        Me.DXLabelAction3.Text = "- License Action Description #3"
        '
        'DXLabelAction2
        '
        Me.DXLabelAction2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelAction2.Location = New System.Drawing.Point(214, 164)
        Me.DXLabelAction2.Name = "DXLabelAction2"
        Me.DXLabelAction2.Size = New System.Drawing.Size(402, 22)
        Me.DXLabelAction2.TabIndex = 12
        Me.DXLabelAction2.Text = "- License Action Description #2"
        '
        'DXButtonAction4
        '
        Me.DXButtonAction4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonAction4.Location = New System.Drawing.Point(15, 220)
        Me.DXButtonAction4.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.DXButtonAction4.Name = "DXButtonAction4"
        Me.DXButtonAction4.Size = New System.Drawing.Size(193, 22)
        Me.DXButtonAction4.TabIndex = 15
        Me.DXButtonAction4.Text = "License Action #4"
        '
        'DXButtonAction3
        '
        Me.DXButtonAction3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonAction3.Location = New System.Drawing.Point(15, 192)
        Me.DXButtonAction3.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.DXButtonAction3.Name = "DXButtonAction3"
        Me.DXButtonAction3.Size = New System.Drawing.Size(193, 22)
        Me.DXButtonAction3.TabIndex = 13
        Me.DXButtonAction3.Text = "License Action #3"
        '
        'DXButtonAction2
        '
        Me.DXButtonAction2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonAction2.Location = New System.Drawing.Point(15, 164)
        Me.DXButtonAction2.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.DXButtonAction2.Name = "DXButtonAction2"
        Me.DXButtonAction2.Size = New System.Drawing.Size(193, 22)
        Me.DXButtonAction2.TabIndex = 11
        Me.DXButtonAction2.Text = "License Action #2"
        '
        'DXMemoLicenseInfo
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXMemoLicenseInfo, 2)
        Me.DXMemoLicenseInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXMemoLicenseInfo.Location = New System.Drawing.Point(0, 0)
        Me.DXMemoLicenseInfo.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.DXMemoLicenseInfo.Name = "DXMemoLicenseInfo"
        Me.DXMemoLicenseInfo.Properties.AcceptsReturn = False
        Me.DXMemoLicenseInfo.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXMemoLicenseInfo.Properties.Appearance.Options.UseFont = True
        Me.DXMemoLicenseInfo.Properties.HideSelection = False
        Me.DXMemoLicenseInfo.Properties.ReadOnly = True
        Me.DXMemoLicenseInfo.Properties.UseReadOnlyAppearance = False
        Me.DXMemoLicenseInfo.Size = New System.Drawing.Size(619, 128)
        Me.DXMemoLicenseInfo.TabIndex = 4
        '
        'DXButtonAction1
        '
        Me.DXButtonAction1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonAction1.Location = New System.Drawing.Point(15, 136)
        Me.DXButtonAction1.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.DXButtonAction1.Name = "DXButtonAction1"
        Me.DXButtonAction1.Size = New System.Drawing.Size(193, 22)
        Me.DXButtonAction1.TabIndex = 9
        Me.DXButtonAction1.Text = "License Action #1"
        '
        'DXLabelAction1
        '
        Me.DXLabelAction1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelAction1.Location = New System.Drawing.Point(214, 136)
        Me.DXLabelAction1.Name = "DXLabelAction1"
        Me.DXLabelAction1.Size = New System.Drawing.Size(402, 22)
        Me.DXLabelAction1.TabIndex = 10
        Me.DXLabelAction1.Text = "- License Action Description #1"
        '
        'DXSeparatorBottom
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXSeparatorBottom, 2)
        Me.DXSeparatorBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXSeparatorBottom.LineAlignment = DevExpress.XtraEditors.Alignment.Center
        Me.DXSeparatorBottom.LineThickness = 1
        Me.DXSeparatorBottom.Location = New System.Drawing.Point(0, 274)
        Me.DXSeparatorBottom.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.DXSeparatorBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.DXSeparatorBottom.Name = "DXSeparatorBottom"
        Me.DXSeparatorBottom.Padding = New System.Windows.Forms.Padding(0)
        Me.DXSeparatorBottom.Size = New System.Drawing.Size(619, 3)
        Me.DXSeparatorBottom.TabIndex = 17
        '
        'DXDropButtonAdvanced
        '
        Me.DXDropButtonAdvanced.AutoSize = True
        Me.DXDropButtonAdvanced.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropButtonAdvanced.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropButtonAdvanced.Location = New System.Drawing.Point(28, 0)
        Me.DXDropButtonAdvanced.Name = "DXDropButtonAdvanced"
        Me.DXDropButtonAdvanced.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXDropButtonAdvanced.Size = New System.Drawing.Size(74, 24)
        Me.DXDropButtonAdvanced.TabIndex = 20
        Me.DXDropButtonAdvanced.Text = "Advanced"
        '
        'DXPanelSeparator5
        '
        Me.DXPanelSeparator5.AutoSize = True
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator5.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 23
        '
        'LicenseDisplayDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(629, 316)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "LicenseDisplayDialog"
        Me.Text = "DecisionTools Suite License Manager"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXMemoLicenseInfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXSeparatorBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelAction4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelAction3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelAction2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXButtonAction4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAction3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAction2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXMemoLicenseInfo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents DXButtonAction1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXLabelAction1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXSeparatorBottom As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents DXDropButtonAdvanced As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
End Class
