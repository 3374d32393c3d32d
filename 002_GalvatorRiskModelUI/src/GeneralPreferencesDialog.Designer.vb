<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeneralPreferencesDialog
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
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupOtherOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckEnableAtRiskAgentUsage = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalEnumComboDefaultWindowSize = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTLPLabelDefaultWindowSize = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPCheckShowWelcomeScreen = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckInsertRiskStatic = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalGroupLanguage = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupLanguage = New DevExpress.XtraEditors.RadioGroup()
        Me.PalGroupResults = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalComboPercentiles = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalTLPLabelPercentiles = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelSaveResults = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalComboSaveResults = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXButtonDefinePercentiles = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PalGroupOtherOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupOtherOptions.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.PalTLPCheckEnableAtRiskAgentUsage.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboDefaultWindowSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckShowWelcomeScreen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckInsertRiskStatic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupLanguage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLanguage.SuspendLayout()
        CType(Me.DXRadioGroupLanguage.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupResults.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.PalComboPercentiles.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboSaveResults.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(6, 392)
        Me.DXPanelBottom.Margin = New System.Windows.Forms.Padding(5)
        Me.DXPanelBottom.Size = New System.Drawing.Size(456, 30)
        Me.DXPanelBottom.TabIndex = 23
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel3)
        Me.DXPanelMain.Margin = New System.Windows.Forms.Padding(5)
        Me.DXPanelMain.Size = New System.Drawing.Size(456, 380)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Margin = New System.Windows.Forms.Padding(6)
        Me.DXPanelRoot.Size = New System.Drawing.Size(468, 428)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupOtherOptions, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupLanguage, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupResults, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(456, 380)
        Me.TableLayoutPanel3.TabIndex = 3
        '
        'PalGroupOtherOptions
        '
        Me.PalGroupOtherOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupOtherOptions.Controls.Add(Me.TableLayoutPanel6)
        Me.PalGroupOtherOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupOtherOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupOtherOptions.Location = New System.Drawing.Point(0, 206)
        Me.PalGroupOtherOptions.Margin = New System.Windows.Forms.Padding(0, 12, 0, 0)
        Me.PalGroupOtherOptions.Name = "PalGroupOtherOptions"
        Me.PalGroupOtherOptions.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.PalGroupOtherOptions.Size = New System.Drawing.Size(456, 174)
        Me.PalGroupOtherOptions.TabIndex = 15
        Me.PalGroupOtherOptions.Text = "Other Options"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel6.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 182.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPCheckEnableAtRiskAgentUsage, 0, 3)
        Me.TableLayoutPanel6.Controls.Add(Me.PalEnumComboDefaultWindowSize, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPLabelDefaultWindowSize, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPCheckShowWelcomeScreen, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPCheckInsertRiskStatic, 0, 2)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(10, 28)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 4
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(436, 129)
        Me.TableLayoutPanel6.TabIndex = 16
        '
        'PalTLPCheckEnableAtRiskAgentUsage
        '
        Me.TableLayoutPanel6.SetColumnSpan(Me.PalTLPCheckEnableAtRiskAgentUsage, 2)
        Me.PalTLPCheckEnableAtRiskAgentUsage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckEnableAtRiskAgentUsage.Location = New System.Drawing.Point(4, 101)
        Me.PalTLPCheckEnableAtRiskAgentUsage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 4)
        Me.PalTLPCheckEnableAtRiskAgentUsage.Name = "PalTLPCheckEnableAtRiskAgentUsage"
        Me.PalTLPCheckEnableAtRiskAgentUsage.Properties.Caption = "&Enable @RISK Agent usage"
        Me.PalTLPCheckEnableAtRiskAgentUsage.Size = New System.Drawing.Size(428, 24)
        Me.PalTLPCheckEnableAtRiskAgentUsage.TabIndex = 22
        '
        'PalEnumComboDefaultWindowSize
        '
        Me.PalEnumComboDefaultWindowSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboDefaultWindowSize.Location = New System.Drawing.Point(186, 4)
        Me.PalEnumComboDefaultWindowSize.Margin = New System.Windows.Forms.Padding(4)
        Me.PalEnumComboDefaultWindowSize.Name = "PalEnumComboDefaultWindowSize"
        Me.PalEnumComboDefaultWindowSize.Properties.AutoComplete = False
        Me.PalEnumComboDefaultWindowSize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboDefaultWindowSize.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumComboDefaultWindowSize.Size = New System.Drawing.Size(246, 22)
        Me.PalEnumComboDefaultWindowSize.TabIndex = 18
        '
        'PalTLPLabelDefaultWindowSize
        '
        Me.PalTLPLabelDefaultWindowSize.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelDefaultWindowSize.Location = New System.Drawing.Point(4, 7)
        Me.PalTLPLabelDefaultWindowSize.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
        Me.PalTLPLabelDefaultWindowSize.Name = "PalTLPLabelDefaultWindowSize"
        Me.PalTLPLabelDefaultWindowSize.Size = New System.Drawing.Size(118, 16)
        Me.PalTLPLabelDefaultWindowSize.TabIndex = 17
        Me.PalTLPLabelDefaultWindowSize.Text = "De&fault Window Size"
        '
        'PalTLPCheckShowWelcomeScreen
        '
        Me.TableLayoutPanel6.SetColumnSpan(Me.PalTLPCheckShowWelcomeScreen, 2)
        Me.PalTLPCheckShowWelcomeScreen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckShowWelcomeScreen.Location = New System.Drawing.Point(4, 35)
        Me.PalTLPCheckShowWelcomeScreen.Margin = New System.Windows.Forms.Padding(4, 5, 4, 4)
        Me.PalTLPCheckShowWelcomeScreen.Name = "PalTLPCheckShowWelcomeScreen"
        Me.PalTLPCheckShowWelcomeScreen.Properties.Caption = "S&how Welcome Screen"
        Me.PalTLPCheckShowWelcomeScreen.Size = New System.Drawing.Size(428, 24)
        Me.PalTLPCheckShowWelcomeScreen.TabIndex = 20
        '
        'PalTLPCheckInsertRiskStatic
        '
        Me.TableLayoutPanel6.SetColumnSpan(Me.PalTLPCheckInsertRiskStatic, 2)
        Me.PalTLPCheckInsertRiskStatic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckInsertRiskStatic.Location = New System.Drawing.Point(4, 68)
        Me.PalTLPCheckInsertRiskStatic.Margin = New System.Windows.Forms.Padding(4, 5, 4, 4)
        Me.PalTLPCheckInsertRiskStatic.Name = "PalTLPCheckInsertRiskStatic"
        Me.PalTLPCheckInsertRiskStatic.Properties.Caption = "&Insert RiskStatic Property Function"
        Me.PalTLPCheckInsertRiskStatic.Size = New System.Drawing.Size(428, 24)
        Me.PalTLPCheckInsertRiskStatic.TabIndex = 21
        '
        'PalGroupLanguage
        '
        Me.PalGroupLanguage.AutoSize = True
        Me.PalGroupLanguage.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupLanguage.Controls.Add(Me.DXRadioGroupLanguage)
        Me.PalGroupLanguage.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLanguage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupLanguage.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupLanguage.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupLanguage.Name = "PalGroupLanguage"
        Me.PalGroupLanguage.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.PalGroupLanguage.Size = New System.Drawing.Size(456, 92)
        Me.PalGroupLanguage.TabIndex = 4
        Me.PalGroupLanguage.Text = "Product Language"
        '
        'DXRadioGroupLanguage
        '
        Me.DXRadioGroupLanguage.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXRadioGroupLanguage.Location = New System.Drawing.Point(10, 28)
        Me.DXRadioGroupLanguage.Margin = New System.Windows.Forms.Padding(0, 4, 4, 0)
        Me.DXRadioGroupLanguage.Name = "DXRadioGroupLanguage"
        Me.DXRadioGroupLanguage.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupLanguage.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupLanguage.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupLanguage.Properties.Columns = 1
        Me.DXRadioGroupLanguage.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionNothing", "English"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionBackground", "Spanish")})
        Me.DXRadioGroupLanguage.Size = New System.Drawing.Size(436, 62)
        Me.DXRadioGroupLanguage.TabIndex = 5
        '
        'PalGroupResults
        '
        Me.PalGroupResults.AutoSize = True
        Me.PalGroupResults.Controls.Add(Me.TableLayoutPanel5)
        Me.PalGroupResults.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupResults.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupResults.Location = New System.Drawing.Point(0, 104)
        Me.PalGroupResults.Margin = New System.Windows.Forms.Padding(0, 12, 0, 0)
        Me.PalGroupResults.Name = "PalGroupResults"
        Me.PalGroupResults.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.PalGroupResults.Size = New System.Drawing.Size(456, 90)
        Me.PalGroupResults.TabIndex = 6
        Me.PalGroupResults.Text = "Results"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel5.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel5.ColumnCount = 3
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 182.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.PalComboPercentiles, 1, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.PalTLPLabelPercentiles, 0, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.PalTLPLabelSaveResults, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.PalComboSaveResults, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.DXButtonDefinePercentiles, 2, 2)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(10, 28)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 3
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(436, 60)
        Me.TableLayoutPanel5.TabIndex = 7
        '
        'PalComboPercentiles
        '
        Me.PalComboPercentiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboPercentiles.Location = New System.Drawing.Point(186, 34)
        Me.PalComboPercentiles.Margin = New System.Windows.Forms.Padding(4)
        Me.PalComboPercentiles.Name = "PalComboPercentiles"
        Me.PalComboPercentiles.Properties.AutoComplete = False
        Me.PalComboPercentiles.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboPercentiles.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalComboPercentiles.Size = New System.Drawing.Size(177, 22)
        Me.PalComboPercentiles.TabIndex = 12
        '
        'PalTLPLabelPercentiles
        '
        Me.PalTLPLabelPercentiles.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelPercentiles.Location = New System.Drawing.Point(4, 37)
        Me.PalTLPLabelPercentiles.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
        Me.PalTLPLabelPercentiles.Name = "PalTLPLabelPercentiles"
        Me.PalTLPLabelPercentiles.Size = New System.Drawing.Size(62, 16)
        Me.PalTLPLabelPercentiles.TabIndex = 11
        Me.PalTLPLabelPercentiles.Text = "&Percentiles"
        '
        'PalTLPLabelSaveResults
        '
        Me.PalTLPLabelSaveResults.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSaveResults.Location = New System.Drawing.Point(4, 7)
        Me.PalTLPLabelSaveResults.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
        Me.PalTLPLabelSaveResults.Name = "PalTLPLabelSaveResults"
        Me.PalTLPLabelSaveResults.Size = New System.Drawing.Size(73, 16)
        Me.PalTLPLabelSaveResults.TabIndex = 8
        Me.PalTLPLabelSaveResults.Text = "&Save Results"
        '
        'PalComboSaveResults
        '
        Me.TableLayoutPanel5.SetColumnSpan(Me.PalComboSaveResults, 2)
        Me.PalComboSaveResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboSaveResults.Location = New System.Drawing.Point(186, 4)
        Me.PalComboSaveResults.Margin = New System.Windows.Forms.Padding(4)
        Me.PalComboSaveResults.Name = "PalComboSaveResults"
        Me.PalComboSaveResults.Properties.AutoComplete = False
        Me.PalComboSaveResults.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboSaveResults.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalComboSaveResults.Size = New System.Drawing.Size(246, 22)
        Me.PalComboSaveResults.TabIndex = 9
        '
        'DXButtonDefinePercentiles
        '
        Me.DXButtonDefinePercentiles.Location = New System.Drawing.Point(371, 34)
        Me.DXButtonDefinePercentiles.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.DXButtonDefinePercentiles.Name = "DXButtonDefinePercentiles"
        Me.DXButtonDefinePercentiles.Size = New System.Drawing.Size(61, 25)
        Me.DXButtonDefinePercentiles.TabIndex = 14
        Me.DXButtonDefinePercentiles.Text = "Define..."
        '
        'GeneralPreferencesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(468, 428)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.Name = "GeneralPreferencesDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PalGroupOtherOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupOtherOptions.ResumeLayout(False)
        Me.PalGroupOtherOptions.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        CType(Me.PalTLPCheckEnableAtRiskAgentUsage.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboDefaultWindowSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckShowWelcomeScreen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckInsertRiskStatic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupLanguage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLanguage.ResumeLayout(False)
        CType(Me.DXRadioGroupLanguage.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupResults.ResumeLayout(False)
        Me.PalGroupResults.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        CType(Me.PalComboPercentiles.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboSaveResults.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents PalGroupOtherOptions As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents PalEnumComboDefaultWindowSize As DT.CoreUI.PalEnumCombo
    Friend WithEvents PalTLPLabelDefaultWindowSize As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckShowWelcomeScreen As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckInsertRiskStatic As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalGroupLanguage As DT.CoreUI.PalGroupControl
    Friend WithEvents DXRadioGroupLanguage As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents PalGroupResults As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents PalComboPercentiles As DT.CoreUI.PalComboEdit
    Friend WithEvents PalTLPLabelPercentiles As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelSaveResults As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalComboSaveResults As DT.CoreUI.PalComboEdit
    Friend WithEvents DXButtonDefinePercentiles As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalTLPCheckEnableAtRiskAgentUsage As DT.CoreUI.PalTLPCheckEdit
End Class
