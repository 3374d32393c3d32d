Namespace Dialog
    Partial Class GraphTitleOptionsControl
        Inherits OptionsControl

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents PalGroupFormatting As Galvator.DT.CoreUI.PalGroupControl
        Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents ColorComboTitle As Galvator.DT.CoreUI.PalColorPicker
        Friend WithEvents FontSelectorTitle As FontSelector
        Friend WithEvents LabelTitleFont As Galvator.DT.CoreUI.PalTLPLabel
        Friend WithEvents LabelColor As Galvator.DT.CoreUI.PalTLPLabel
        Friend WithEvents CheckBoxDisplayTitles As Galvator.DT.CoreUI.PalTLPCheckEdit
        Friend WithEvents LabelDescriptionFont As Galvator.DT.CoreUI.PalTLPLabel
        Friend WithEvents PalGroupText As Galvator.DT.CoreUI.PalGroupControl
        Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents LabelTitle As Galvator.DT.CoreUI.PalTLPLabel
        Friend WithEvents AutoComboDescription As Galvator.DT.Graphing.Dialog.AutoCombo
        Friend WithEvents LabelDescription As Galvator.DT.CoreUI.PalTLPLabel
        Friend WithEvents AutoComboTitle As Galvator.DT.Graphing.Dialog.AutoCombo
        Friend WithEvents FontSelectorDescription As Galvator.DT.Graphing.Dialog.FontSelector

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
            Me.PalGroupText = New Galvator.DT.CoreUI.PalGroupControl()
            Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
            Me.LabelTitle = New Galvator.DT.CoreUI.PalTLPLabel()
            Me.AutoComboDescription = New Galvator.DT.Graphing.Dialog.AutoCombo()
            Me.LabelDescription = New Galvator.DT.CoreUI.PalTLPLabel()
            Me.AutoComboTitle = New Galvator.DT.Graphing.Dialog.AutoCombo()
            Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
            Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
            Me.LabelDescriptionFont = New Galvator.DT.CoreUI.PalTLPLabel()
            Me.ColorComboTitle = New Galvator.DT.CoreUI.PalColorPicker()
            Me.FontSelectorTitle = New Galvator.DT.Graphing.Dialog.FontSelector()
            Me.LabelTitleFont = New Galvator.DT.CoreUI.PalTLPLabel()
            Me.LabelColor = New Galvator.DT.CoreUI.PalTLPLabel()
            Me.FontSelectorDescription = New Galvator.DT.Graphing.Dialog.FontSelector()
            Me.CheckBoxDisplayTitles = New Galvator.DT.CoreUI.PalTLPCheckEdit()
            Me.TableLayoutPanel1.SuspendLayout()
            CType(Me.PalGroupText, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.PalGroupText.SuspendLayout()
            Me.TableLayoutPanel2.SuspendLayout()
            CType(Me.AutoComboDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.AutoComboTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.PalGroupFormatting.SuspendLayout()
            Me.TableLayoutPanel3.SuspendLayout()
            CType(Me.ColorComboTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FontSelectorDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.CheckBoxDisplayTitles.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout
            '
            'TableLayoutPanel1
            '
            Me.TableLayoutPanel1.ColumnCount = 2
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
            Me.TableLayoutPanel1.Controls.Add(Me.PalGroupText, 0, 2)
            Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 4)
            Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxDisplayTitles, 0, 0)
            Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            Me.TableLayoutPanel1.RowCount = 5
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20!))
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
            Me.TableLayoutPanel1.TabIndex = 20
            '
            'PalGroupText
            '
            Me.PalGroupText.AutoSize = true
            Me.PalGroupText.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupText, 2)
            Me.PalGroupText.Controls.Add(Me.TableLayoutPanel2)
            Me.PalGroupText.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
            Me.PalGroupText.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PalGroupText.Location = New System.Drawing.Point(0, 31)
            Me.PalGroupText.Margin = New System.Windows.Forms.Padding(0)
            Me.PalGroupText.Name = "PalGroupText"
            Me.PalGroupText.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
            Me.PalGroupText.Size = New System.Drawing.Size(417, 84)
            Me.PalGroupText.TabIndex = 37
            Me.PalGroupText.Text = "Text"
            '
            'TableLayoutPanel2
            '
            Me.TableLayoutPanel2.AutoSize = true
            Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.TableLayoutPanel2.ColumnCount = 2
            Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
            Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
            Me.TableLayoutPanel2.Controls.Add(Me.LabelTitle, 0, 0)
            Me.TableLayoutPanel2.Controls.Add(Me.AutoComboDescription, 1, 1)
            Me.TableLayoutPanel2.Controls.Add(Me.LabelDescription, 0, 1)
            Me.TableLayoutPanel2.Controls.Add(Me.AutoComboTitle, 1, 0)
            Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 28)
            Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
            Me.TableLayoutPanel2.RowCount = 2
            Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20!))
            Me.TableLayoutPanel2.Size = New System.Drawing.Size(399, 52)
            Me.TableLayoutPanel2.TabIndex = 0
            '
            'LabelTitle
            '
            Me.LabelTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            Me.LabelTitle.Location = New System.Drawing.Point(3, 6)
            Me.LabelTitle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.LabelTitle.Name = "LabelTitle"
            Me.LabelTitle.Size = New System.Drawing.Size(20, 13)
            Me.LabelTitle.TabIndex = 31
            Me.LabelTitle.Text = "&Title"
            '
            'AutoComboDescription
            '
            Me.AutoComboDescription.Dock = System.Windows.Forms.DockStyle.Fill
            Me.AutoComboDescription.Location = New System.Drawing.Point(202, 29)
            Me.AutoComboDescription.Name = "AutoComboDescription"
            Me.AutoComboDescription.Properties.AutoComplete = false
            Me.AutoComboDescription.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.AutoComboDescription.Size = New System.Drawing.Size(194, 20)
            Me.AutoComboDescription.TabIndex = 34
            '
            'LabelDescription
            '
            Me.LabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            Me.LabelDescription.Location = New System.Drawing.Point(3, 32)
            Me.LabelDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.LabelDescription.Name = "LabelDescription"
            Me.LabelDescription.Size = New System.Drawing.Size(53, 13)
            Me.LabelDescription.TabIndex = 32
            Me.LabelDescription.Text = "D&escription"
            '
            'AutoComboTitle
            '
            Me.AutoComboTitle.Dock = System.Windows.Forms.DockStyle.Fill
            Me.AutoComboTitle.Location = New System.Drawing.Point(202, 3)
            Me.AutoComboTitle.Name = "AutoComboTitle"
            Me.AutoComboTitle.Properties.AutoComplete = false
            Me.AutoComboTitle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.AutoComboTitle.Size = New System.Drawing.Size(194, 20)
            Me.AutoComboTitle.TabIndex = 33
            '
            'PalGroupFormatting
            '
            Me.PalGroupFormatting.AutoSize = true
            Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupFormatting, 2)
            Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
            Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
            Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
            Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
            Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 125)
            Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
            Me.PalGroupFormatting.Name = "PalGroupFormatting"
            Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
            Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 116)
            Me.PalGroupFormatting.TabIndex = 30
            Me.PalGroupFormatting.Text = "Formatting"
            '
            'TableLayoutPanel3
            '
            Me.TableLayoutPanel3.AutoSize = true
            Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.TableLayoutPanel3.ColumnCount = 2
            Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
            Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
            Me.TableLayoutPanel3.Controls.Add(Me.LabelDescriptionFont, 0, 2)
            Me.TableLayoutPanel3.Controls.Add(Me.ColorComboTitle, 1, 0)
            Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTitle, 1, 1)
            Me.TableLayoutPanel3.Controls.Add(Me.LabelTitleFont, 0, 1)
            Me.TableLayoutPanel3.Controls.Add(Me.LabelColor, 0, 0)
            Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorDescription, 1, 2)
            Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
            Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
            Me.TableLayoutPanel3.RowCount = 3
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 78)
            Me.TableLayoutPanel3.TabIndex = 0
            '
            'LabelDescriptionFont
            '
            Me.LabelDescriptionFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            Me.LabelDescriptionFont.Location = New System.Drawing.Point(3, 58)
            Me.LabelDescriptionFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.LabelDescriptionFont.Name = "LabelDescriptionFont"
            Me.LabelDescriptionFont.Size = New System.Drawing.Size(78, 13)
            Me.LabelDescriptionFont.TabIndex = 21
            Me.LabelDescriptionFont.Text = "Description F&ont"
            '
            'ColorComboTitle
            '
            Me.ColorComboTitle.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ColorComboTitle.EditValue = System.Drawing.Color.Empty
            Me.ColorComboTitle.Location = New System.Drawing.Point(202, 3)
            Me.ColorComboTitle.Name = "ColorComboTitle"
            Me.ColorComboTitle.DefaultColor = System.Drawing.Color.Black
            Me.ColorComboTitle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ColorComboTitle.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
            Me.ColorComboTitle.Properties.ColorDialogOptions.AllowTransparency = false
            Me.ColorComboTitle.Properties.ShowSystemColors = false
            Me.ColorComboTitle.Properties.ShowWebColors = false
            Me.ColorComboTitle.SemitransparentDisplay = false
            Me.ColorComboTitle.Size = New System.Drawing.Size(194, 20)
            Me.ColorComboTitle.TabIndex = 20
            '
            'FontSelectorTitle
            '
            Me.FontSelectorTitle.Dock = System.Windows.Forms.DockStyle.Fill
            Me.FontSelectorTitle.EditValue = ""
            Me.FontSelectorTitle.Location = New System.Drawing.Point(202, 29)
            Me.FontSelectorTitle.Name = "FontSelectorTitle"
            Me.FontSelectorTitle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
            Me.FontSelectorTitle.Size = New System.Drawing.Size(194, 20)
            Me.FontSelectorTitle.TabIndex = 20
            '
            'LabelTitleFont
            '
            Me.LabelTitleFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            Me.LabelTitleFont.Location = New System.Drawing.Point(3, 32)
            Me.LabelTitleFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.LabelTitleFont.Name = "LabelTitleFont"
            Me.LabelTitleFont.Size = New System.Drawing.Size(45, 13)
            Me.LabelTitleFont.TabIndex = 18
            Me.LabelTitleFont.Text = "Title &Font"
            '
            'LabelColor
            '
            Me.LabelColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            Me.LabelColor.Location = New System.Drawing.Point(3, 6)
            Me.LabelColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.LabelColor.Name = "LabelColor"
            Me.LabelColor.Size = New System.Drawing.Size(25, 13)
            Me.LabelColor.TabIndex = 0
            Me.LabelColor.Text = "&Color"
            '
            'FontSelectorDescription
            '
            Me.FontSelectorDescription.Dock = System.Windows.Forms.DockStyle.Fill
            Me.FontSelectorDescription.EditValue = ""
            Me.FontSelectorDescription.Location = New System.Drawing.Point(202, 55)
            Me.FontSelectorDescription.Name = "FontSelectorDescription"
            Me.FontSelectorDescription.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
            Me.FontSelectorDescription.Size = New System.Drawing.Size(194, 20)
            Me.FontSelectorDescription.TabIndex = 22
            '
            'CheckBoxDisplayTitles
            '
            Me.TableLayoutPanel1.SetColumnSpan(Me.CheckBoxDisplayTitles, 2)
            Me.CheckBoxDisplayTitles.Dock = System.Windows.Forms.DockStyle.Fill
            Me.CheckBoxDisplayTitles.Location = New System.Drawing.Point(0, 4)
            Me.CheckBoxDisplayTitles.Margin = New System.Windows.Forms.Padding(0, 4, 3, 3)
            Me.CheckBoxDisplayTitles.Name = "CheckBoxDisplayTitles"
            Me.CheckBoxDisplayTitles.Properties.Caption = "&Display Title"
            Me.CheckBoxDisplayTitles.Size = New System.Drawing.Size(414, 19)
            Me.CheckBoxDisplayTitles.TabIndex = 28
            '
            'GraphTitleOptionsControl
            '
            Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Appearance.Options.UseFont = true
            Me.Controls.Add(Me.TableLayoutPanel1)
            Me.Name = "GraphTitleOptionsControl"
            Me.Padding = New System.Windows.Forms.Padding(5)
            Me.TableLayoutPanel1.ResumeLayout(false)
            Me.TableLayoutPanel1.PerformLayout
            CType(Me.PalGroupText, System.ComponentModel.ISupportInitialize).EndInit
            Me.PalGroupText.ResumeLayout(false)
            Me.PalGroupText.PerformLayout
            Me.TableLayoutPanel2.ResumeLayout(false)
            Me.TableLayoutPanel2.PerformLayout
            CType(Me.AutoComboDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit
            CType(Me.AutoComboTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit
            CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit
            Me.PalGroupFormatting.ResumeLayout(false)
            Me.PalGroupFormatting.PerformLayout
            Me.TableLayoutPanel3.ResumeLayout(false)
            Me.TableLayoutPanel3.PerformLayout
            CType(Me.ColorComboTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit
            CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit
            CType(Me.FontSelectorDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit
            CType(Me.CheckBoxDisplayTitles.Properties, System.ComponentModel.ISupportInitialize).EndInit
            Me.ResumeLayout(false)

End Sub
End Class
End Namespace
