<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitWriteToExcelDialog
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
        Me.DXGroupFunctionFormat = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelRadioGroup = New System.Windows.Forms.TableLayoutPanel()
        Me.PalRadioGroupFunctionFormat = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.PalGroupSelectDistribution = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckByName = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckBestFit = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalEnumComboFitStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.DXComboFitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalGroupFunctionToAdd = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXMemoFunctionPreview = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.DXGroupFunctionFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupFunctionFormat.SuspendLayout()
        Me.TLPanelRadioGroup.SuspendLayout()
        CType(Me.PalRadioGroupFunctionFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupSelectDistribution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupSelectDistribution.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalTLPCheckByName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckBestFit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboFitStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboFitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFunctionToAdd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFunctionToAdd.SuspendLayout()
        CType(Me.DXMemoFunctionPreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 327)
        Me.DXPanelBottom.Size = New System.Drawing.Size(422, 24)
        Me.DXPanelBottom.TabIndex = 21
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel3)
        Me.DXPanelMain.Size = New System.Drawing.Size(422, 317)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(432, 356)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.DXGroupFunctionFormat, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupSelectDistribution, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupFunctionToAdd, 0, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(422, 317)
        Me.TableLayoutPanel3.TabIndex = 3
        '
        'DXGroupFunctionFormat
        '
        Me.DXGroupFunctionFormat.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupFunctionFormat.Appearance.Options.UseBackColor = True
        Me.DXGroupFunctionFormat.AutoSize = True
        Me.DXGroupFunctionFormat.Controls.Add(Me.TLPanelRadioGroup)
        Me.DXGroupFunctionFormat.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupFunctionFormat.Location = New System.Drawing.Point(0, 104)
        Me.DXGroupFunctionFormat.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupFunctionFormat.Name = "DXGroupFunctionFormat"
        Me.DXGroupFunctionFormat.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.DXGroupFunctionFormat.Size = New System.Drawing.Size(422, 111)
        Me.DXGroupFunctionFormat.TabIndex = 12
        Me.DXGroupFunctionFormat.Text = "@RISK Function Format"
        '
        'TLPanelRadioGroup
        '
        Me.TLPanelRadioGroup.AutoSize = True
        Me.TLPanelRadioGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelRadioGroup.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelRadioGroup.ColumnCount = 1
        Me.TLPanelRadioGroup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 765.0!))
        Me.TLPanelRadioGroup.Controls.Add(Me.PalRadioGroupFunctionFormat, 0, 0)
        Me.TLPanelRadioGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelRadioGroup.Location = New System.Drawing.Point(7, 23)
        Me.TLPanelRadioGroup.Name = "TLPanelRadioGroup"
        Me.TLPanelRadioGroup.RowCount = 1
        Me.TLPanelRadioGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelRadioGroup.Size = New System.Drawing.Size(413, 86)
        Me.TLPanelRadioGroup.TabIndex = 13
        '
        'PalRadioGroupFunctionFormat
        '
        Me.PalRadioGroupFunctionFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupFunctionFormat.Location = New System.Drawing.Point(0, 2)
        Me.PalRadioGroupFunctionFormat.Margin = New System.Windows.Forms.Padding(0, 2, 3, 0)
        Me.PalRadioGroupFunctionFormat.Name = "PalRadioGroupFunctionFormat"
        Me.PalRadioGroupFunctionFormat.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupFunctionFormat.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupFunctionFormat.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupFunctionFormat.Properties.Columns = 1
        Me.PalRadioGroupFunctionFormat.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Standard"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Linked - Updates Each New Simulation"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Li&ve - Updates When Data Changes")})
        Me.PalRadioGroupFunctionFormat.Size = New System.Drawing.Size(762, 84)
        Me.PalRadioGroupFunctionFormat.TabIndex = 14
        '
        'PalGroupSelectDistribution
        '
        Me.PalGroupSelectDistribution.AutoSize = True
        Me.PalGroupSelectDistribution.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupSelectDistribution.Controls.Add(Me.TableLayoutPanel1)
        Me.PalGroupSelectDistribution.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupSelectDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupSelectDistribution.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupSelectDistribution.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.PalGroupSelectDistribution.Name = "PalGroupSelectDistribution"
        Me.PalGroupSelectDistribution.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupSelectDistribution.Size = New System.Drawing.Size(422, 89)
        Me.PalGroupSelectDistribution.TabIndex = 4
        Me.PalGroupSelectDistribution.Text = "Select Distribution"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 161.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPCheckByName, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPCheckBestFit, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalEnumComboFitStatistic, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXComboFitName, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(404, 54)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'PalTLPCheckByName
        '
        Me.PalTLPCheckByName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckByName.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckByName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckByName.Name = "PalTLPCheckByName"
        Me.PalTLPCheckByName.Properties.Caption = "By &Name"
        Me.PalTLPCheckByName.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.PalTLPCheckByName.Properties.RadioGroupIndex = 0
        Me.PalTLPCheckByName.Size = New System.Drawing.Size(155, 20)
        Me.PalTLPCheckByName.TabIndex = 9
        Me.PalTLPCheckByName.TabStop = False
        '
        'PalTLPCheckBestFit
        '
        Me.PalTLPCheckBestFit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckBestFit.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckBestFit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckBestFit.Name = "PalTLPCheckBestFit"
        Me.PalTLPCheckBestFit.Properties.Caption = "&Best Fit Based on"
        Me.PalTLPCheckBestFit.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.PalTLPCheckBestFit.Properties.RadioGroupIndex = 0
        Me.PalTLPCheckBestFit.Size = New System.Drawing.Size(155, 20)
        Me.PalTLPCheckBestFit.TabIndex = 6
        Me.PalTLPCheckBestFit.TabStop = False
        '
        'PalEnumComboFitStatistic
        '
        Me.PalEnumComboFitStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboFitStatistic.Location = New System.Drawing.Point(164, 3)
        Me.PalEnumComboFitStatistic.Name = "PalEnumComboFitStatistic"
        Me.PalEnumComboFitStatistic.Properties.AutoComplete = False
        Me.PalEnumComboFitStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboFitStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboFitStatistic.SelectedEnum = -2147483648
        Me.PalEnumComboFitStatistic.Size = New System.Drawing.Size(237, 20)
        Me.PalEnumComboFitStatistic.TabIndex = 7
        '
        'DXComboFitName
        '
        Me.DXComboFitName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboFitName.Location = New System.Drawing.Point(164, 30)
        Me.DXComboFitName.Name = "DXComboFitName"
        Me.DXComboFitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboFitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboFitName.Size = New System.Drawing.Size(237, 20)
        Me.DXComboFitName.TabIndex = 10
        '
        'PalGroupFunctionToAdd
        '
        Me.PalGroupFunctionToAdd.AutoSize = True
        Me.PalGroupFunctionToAdd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFunctionToAdd.Controls.Add(Me.DXMemoFunctionPreview)
        Me.PalGroupFunctionToAdd.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFunctionToAdd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFunctionToAdd.Location = New System.Drawing.Point(0, 225)
        Me.PalGroupFunctionToAdd.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupFunctionToAdd.Name = "PalGroupFunctionToAdd"
        Me.PalGroupFunctionToAdd.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupFunctionToAdd.Size = New System.Drawing.Size(422, 92)
        Me.PalGroupFunctionToAdd.TabIndex = 15
        Me.PalGroupFunctionToAdd.Text = "Function to Add"
        '
        'DXMemoFunctionPreview
        '
        Me.DXMemoFunctionPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXMemoFunctionPreview.Location = New System.Drawing.Point(9, 28)
        Me.DXMemoFunctionPreview.Name = "DXMemoFunctionPreview"
        Me.DXMemoFunctionPreview.Properties.ReadOnly = True
        Me.DXMemoFunctionPreview.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DXMemoFunctionPreview.Properties.UseReadOnlyAppearance = False
        Me.DXMemoFunctionPreview.Size = New System.Drawing.Size(404, 57)
        Me.DXMemoFunctionPreview.TabIndex = 16
        '
        'FitWriteToExcelDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(432, 356)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "FitWriteToExcelDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.DXGroupFunctionFormat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupFunctionFormat.ResumeLayout(False)
        Me.DXGroupFunctionFormat.PerformLayout()
        Me.TLPanelRadioGroup.ResumeLayout(False)
        CType(Me.PalRadioGroupFunctionFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupSelectDistribution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupSelectDistribution.ResumeLayout(False)
        Me.PalGroupSelectDistribution.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PalTLPCheckByName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckBestFit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboFitStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboFitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFunctionToAdd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFunctionToAdd.ResumeLayout(False)
        CType(Me.DXMemoFunctionPreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents DXGroupFunctionFormat As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelRadioGroup As TableLayoutPanel
    Friend WithEvents PalRadioGroupFunctionFormat As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalGroupSelectDistribution As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalGroupFunctionToAdd As DT.CoreUI.PalGroupControl
    Friend WithEvents PalTLPCheckByName As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckBestFit As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalEnumComboFitStatistic As DT.CoreUI.PalEnumCombo
    Friend WithEvents DXMemoFunctionPreview As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents DXComboFitName As DevExpress.XtraEditors.ComboBoxEdit
End Class
