<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ActWizardRestrictedDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXMemoLicenseInformation = New DevExpress.XtraEditors.MemoEdit()
        Me.DXLabelLicenseInformation = New DevExpress.XtraEditors.LabelControl()
        Me.DXButtonLoadResponseFile = New DevExpress.XtraEditors.SimpleButton()
        Me.DXSeparatorEnterCode = New DevExpress.XtraEditors.SeparatorControl()
        Me.SeparatorControl1 = New DevExpress.XtraEditors.SeparatorControl()
        Me.DXLabelHandleResponseFileDescription = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelHandleResponseFileHeader = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelHelpMessage = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXMemoLicenseInformation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSeparatorEnterCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXLabelHelpMessage)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 389)
        Me.DXPanelBottom.Size = New System.Drawing.Size(479, 24)
        Me.DXPanelBottom.TabIndex = 15
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXLabelHelpMessage, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(479, 379)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(489, 418)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXMemoLicenseInformation, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelLicenseInformation, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonLoadResponseFile, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.DXSeparatorEnterCode, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.SeparatorControl1, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelHandleResponseFileDescription, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelHandleResponseFileHeader, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(479, 379)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXMemoLicenseInformation
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXMemoLicenseInformation, 2)
        Me.DXMemoLicenseInformation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXMemoLicenseInformation.Location = New System.Drawing.Point(10, 26)
        Me.DXMemoLicenseInformation.Margin = New System.Windows.Forms.Padding(10, 7, 10, 0)
        Me.DXMemoLicenseInformation.Name = "DXMemoLicenseInformation"
        Me.DXMemoLicenseInformation.Properties.AcceptsReturn = False
        Me.DXMemoLicenseInformation.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXMemoLicenseInformation.Properties.Appearance.Options.UseFont = True
        Me.DXMemoLicenseInformation.Properties.HideSelection = False
        Me.DXMemoLicenseInformation.Properties.ReadOnly = True
        Me.DXMemoLicenseInformation.Properties.UseReadOnlyAppearance = False
        Me.DXMemoLicenseInformation.Size = New System.Drawing.Size(459, 80)
        Me.DXMemoLicenseInformation.TabIndex = 5
        '
        'DXLabelLicenseInformation
        '
        Me.DXLabelLicenseInformation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelLicenseInformation, 2)
        Me.DXLabelLicenseInformation.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelLicenseInformation.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelLicenseInformation.Name = "DXLabelLicenseInformation"
        Me.DXLabelLicenseInformation.Size = New System.Drawing.Size(473, 13)
        Me.DXLabelLicenseInformation.TabIndex = 4
        Me.DXLabelLicenseInformation.Text = "Provide the following information to a Cydavio representative:"
        '
        'DXButtonLoadResponseFile
        '
        Me.DXButtonLoadResponseFile.AutoSize = True
        Me.DXButtonLoadResponseFile.AutoWidthInLayoutControl = True
        Me.DXButtonLoadResponseFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonLoadResponseFile.Location = New System.Drawing.Point(10, 196)
        Me.DXButtonLoadResponseFile.Margin = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.DXButtonLoadResponseFile.Name = "DXButtonLoadResponseFile"
        Me.DXButtonLoadResponseFile.Size = New System.Drawing.Size(99, 22)
        Me.DXButtonLoadResponseFile.TabIndex = 13
        Me.DXButtonLoadResponseFile.Text = "Load Response File"
        '
        'DXSeparatorEnterCode
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXSeparatorEnterCode, 2)
        Me.DXSeparatorEnterCode.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXSeparatorEnterCode.LineAlignment = DevExpress.XtraEditors.Alignment.Center
        Me.DXSeparatorEnterCode.LineThickness = 1
        Me.DXSeparatorEnterCode.Location = New System.Drawing.Point(0, 147)
        Me.DXSeparatorEnterCode.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.DXSeparatorEnterCode.Margin = New System.Windows.Forms.Padding(0)
        Me.DXSeparatorEnterCode.Name = "DXSeparatorEnterCode"
        Me.DXSeparatorEnterCode.Padding = New System.Windows.Forms.Padding(0)
        Me.DXSeparatorEnterCode.Size = New System.Drawing.Size(479, 3)
        Me.DXSeparatorEnterCode.TabIndex = 11
        '
        'SeparatorControl1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.SeparatorControl1, 2)
        Me.SeparatorControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SeparatorControl1.LineAlignment = DevExpress.XtraEditors.Alignment.Center
        Me.SeparatorControl1.LineThickness = 1
        Me.SeparatorControl1.Location = New System.Drawing.Point(0, 376)
        Me.SeparatorControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.SeparatorControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.SeparatorControl1.Name = "SeparatorControl1"
        Me.SeparatorControl1.Padding = New System.Windows.Forms.Padding(0)
        Me.SeparatorControl1.Size = New System.Drawing.Size(479, 3)
        Me.SeparatorControl1.TabIndex = 14
        '
        'DXLabelHandleResponseFileDescription
        '
        Me.DXLabelHandleResponseFileDescription.Appearance.Options.UseTextOptions = True
        Me.DXLabelHandleResponseFileDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DXLabelHandleResponseFileDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelHandleResponseFileDescription, 2)
        Me.DXLabelHandleResponseFileDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelHandleResponseFileDescription.Location = New System.Drawing.Point(10, 157)
        Me.DXLabelHandleResponseFileDescription.Margin = New System.Windows.Forms.Padding(10, 7, 10, 10)
        Me.DXLabelHandleResponseFileDescription.Name = "DXLabelHandleResponseFileDescription"
        Me.DXLabelHandleResponseFileDescription.Size = New System.Drawing.Size(459, 26)
        Me.DXLabelHandleResponseFileDescription.TabIndex = 12
        Me.DXLabelHandleResponseFileDescription.Text = "Cydavio will send you a Response File, which you should save to disk.  Then click" &
    " the button below and choose that file in the dialog that is displayed."
        '
        'DXLabelHandleResponseFileHeader
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelHandleResponseFileHeader, 2)
        Me.DXLabelHandleResponseFileHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelHandleResponseFileHeader.Location = New System.Drawing.Point(3, 131)
        Me.DXLabelHandleResponseFileHeader.Margin = New System.Windows.Forms.Padding(3, 25, 3, 3)
        Me.DXLabelHandleResponseFileHeader.Name = "DXLabelHandleResponseFileHeader"
        Me.DXLabelHandleResponseFileHeader.Size = New System.Drawing.Size(182, 13)
        Me.DXLabelHandleResponseFileHeader.TabIndex = 10
        Me.DXLabelHandleResponseFileHeader.Text = "When You Receive the Response File:"
        '
        'DXLabelHelpMessage
        '
        Me.DXLabelHelpMessage.Location = New System.Drawing.Point(32, 5)
        Me.DXLabelHelpMessage.Margin = New System.Windows.Forms.Padding(20, 25, 3, 3)
        Me.DXLabelHelpMessage.Name = "DXLabelHelpMessage"
        Me.DXLabelHelpMessage.Size = New System.Drawing.Size(273, 13)
        Me.DXLabelHelpMessage.TabIndex = 16
        Me.DXLabelHelpMessage.Text = "Email us at tech-support@vendor.example if you need help."
        '
        'ActWizardRestrictedDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(489, 418)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ActWizardRestrictedDialog"
        Me.Text = "Manual Activation"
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
        CType(Me.DXMemoLicenseInformation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXSeparatorEnterCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents SeparatorControl1 As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents DXLabelHandleResponseFileDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelHandleResponseFileHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXSeparatorEnterCode As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents DXButtonLoadResponseFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXLabelHelpMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelLicenseInformation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXMemoLicenseInformation As DevExpress.XtraEditors.MemoEdit
End Class
