<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimizationConstraintDialog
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
        Me.PalTLPLabelDescription = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditDescription = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalGroupControlDefinition = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelTypeDefinition = New System.Windows.Forms.TableLayoutPanel()
        Me.PalEnumComboConstraintFormat = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.TableLayoutPanelDefinitionControls = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelAdvancedOptions = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXButtonEditAdvancedOptions = New DevExpress.XtraEditors.ButtonEdit()
        Me.TableLayoutPanelDefinitionSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelLeftConstrainingValues = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelRangeToConstrain = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelRightConstrainingValues = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ExcelTextEditLeftValue = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.ExcelTextEditRangeToConstrain = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.ExcelTextEditRightValue = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.TableLayoutPanelEFSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelEFMinimumValue = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalEnumComboEFConstrainingValues = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTLPLabelEFMaximumValue = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelEFNumValues = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelEFConstrainingValues = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditEFMaximumValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditEFMinimumValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditEFNumValues = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelEFTableValues = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelEFRange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ExcelTextEditEFRange = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.DXButtonEditEFTableValues = New DevExpress.XtraEditors.ButtonEdit()
        Me.PalEnumComboLeftOperator = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalEnumComboRightOperator = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.ExcelTextEditFormula = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.PalTLPLabelType = New Galvator.DT.CoreUI.PalTLPLabel()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalTextEditDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupControlDefinition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlDefinition.SuspendLayout()
        Me.TableLayoutPanelTypeDefinition.SuspendLayout()
        CType(Me.PalEnumComboConstraintFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelDefinitionControls.SuspendLayout()
        CType(Me.DXButtonEditAdvancedOptions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelDefinitionSettings.SuspendLayout()
        Me.TableLayoutPanelEFSettings.SuspendLayout()
        CType(Me.PalEnumComboEFConstrainingValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFMaximumValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFMinimumValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFNumValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXButtonEditEFTableValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboLeftOperator.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboRightOperator.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 367)
        Me.DXPanelBottom.Size = New System.Drawing.Size(620, 24)
        Me.DXPanelBottom.TabIndex = 46
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(620, 357)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(630, 396)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 122.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelDescription, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTextEditDescription, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupControlDefinition, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(620, 357)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalTLPLabelDescription
        '
        Me.PalTLPLabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelDescription.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDescription.Name = "PalTLPLabelDescription"
        Me.PalTLPLabelDescription.Size = New System.Drawing.Size(53, 13)
        Me.PalTLPLabelDescription.TabIndex = 4
        Me.PalTLPLabelDescription.Text = "Description"
        '
        'PalTextEditDescription
        '
        Me.PalTextEditDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditDescription.Location = New System.Drawing.Point(153, 3)
        Me.PalTextEditDescription.Name = "PalTextEditDescription"
        Me.PalTextEditDescription.Size = New System.Drawing.Size(342, 20)
        Me.PalTextEditDescription.TabIndex = 5
        '
        'PalGroupControlDefinition
        '
        Me.PalGroupControlDefinition.AutoSize = True
        Me.PalGroupControlDefinition.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupControlDefinition, 3)
        Me.PalGroupControlDefinition.Controls.Add(Me.TableLayoutPanelTypeDefinition)
        Me.PalGroupControlDefinition.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupControlDefinition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupControlDefinition.Location = New System.Drawing.Point(3, 29)
        Me.PalGroupControlDefinition.Name = "PalGroupControlDefinition"
        Me.PalGroupControlDefinition.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupControlDefinition.Size = New System.Drawing.Size(614, 325)
        Me.PalGroupControlDefinition.TabIndex = 7
        Me.PalGroupControlDefinition.Text = "Definition"
        '
        'TableLayoutPanelTypeDefinition
        '
        Me.TableLayoutPanelTypeDefinition.ColumnCount = 2
        Me.TableLayoutPanelTypeDefinition.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.TableLayoutPanelTypeDefinition.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTypeDefinition.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelTypeDefinition.Controls.Add(Me.PalEnumComboConstraintFormat, 1, 0)
        Me.TableLayoutPanelTypeDefinition.Controls.Add(Me.TableLayoutPanelDefinitionControls, 0, 1)
        Me.TableLayoutPanelTypeDefinition.Controls.Add(Me.PalTLPLabelType, 0, 0)
        Me.TableLayoutPanelTypeDefinition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelTypeDefinition.Location = New System.Drawing.Point(7, 28)
        Me.TableLayoutPanelTypeDefinition.Name = "TableLayoutPanelTypeDefinition"
        Me.TableLayoutPanelTypeDefinition.RowCount = 2
        Me.TableLayoutPanelTypeDefinition.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelTypeDefinition.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTypeDefinition.Size = New System.Drawing.Size(600, 290)
        Me.TableLayoutPanelTypeDefinition.TabIndex = 8
        '
        'PalEnumComboConstraintFormat
        '
        Me.PalEnumComboConstraintFormat.Location = New System.Drawing.Point(143, 3)
        Me.PalEnumComboConstraintFormat.Name = "PalEnumComboConstraintFormat"
        Me.PalEnumComboConstraintFormat.Properties.AutoComplete = False
        Me.PalEnumComboConstraintFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboConstraintFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboConstraintFormat.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumComboConstraintFormat.Size = New System.Drawing.Size(174, 20)
        Me.PalEnumComboConstraintFormat.TabIndex = 10
        '
        'TableLayoutPanelDefinitionControls
        '
        Me.TableLayoutPanelDefinitionControls.AutoSize = True
        Me.TableLayoutPanelDefinitionControls.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelDefinitionControls.ColumnCount = 2
        Me.TableLayoutPanelTypeDefinition.SetColumnSpan(Me.TableLayoutPanelDefinitionControls, 2)
        Me.TableLayoutPanelDefinitionControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 141.0!))
        Me.TableLayoutPanelDefinitionControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelDefinitionControls.Controls.Add(Me.PalTLPLabelAdvancedOptions, 0, 1)
        Me.TableLayoutPanelDefinitionControls.Controls.Add(Me.DXButtonEditAdvancedOptions, 1, 1)
        Me.TableLayoutPanelDefinitionControls.Controls.Add(Me.TableLayoutPanelDefinitionSettings, 0, 0)
        Me.TableLayoutPanelDefinitionControls.Location = New System.Drawing.Point(0, 26)
        Me.TableLayoutPanelDefinitionControls.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelDefinitionControls.Name = "TableLayoutPanelDefinitionControls"
        Me.TableLayoutPanelDefinitionControls.RowCount = 2
        Me.TableLayoutPanelDefinitionControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 236.0!))
        Me.TableLayoutPanelDefinitionControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelDefinitionControls.Size = New System.Drawing.Size(600, 262)
        Me.TableLayoutPanelDefinitionControls.TabIndex = 12
        '
        'PalTLPLabelAdvancedOptions
        '
        Me.PalTLPLabelAdvancedOptions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelAdvancedOptions.Location = New System.Drawing.Point(3, 242)
        Me.PalTLPLabelAdvancedOptions.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelAdvancedOptions.Name = "PalTLPLabelAdvancedOptions"
        Me.PalTLPLabelAdvancedOptions.Size = New System.Drawing.Size(88, 13)
        Me.PalTLPLabelAdvancedOptions.TabIndex = 43
        Me.PalTLPLabelAdvancedOptions.Text = "Advanced Options"
        '
        'DXButtonEditAdvancedOptions
        '
        Me.DXButtonEditAdvancedOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonEditAdvancedOptions.Location = New System.Drawing.Point(144, 239)
        Me.DXButtonEditAdvancedOptions.Name = "DXButtonEditAdvancedOptions"
        Me.DXButtonEditAdvancedOptions.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DXButtonEditAdvancedOptions.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXButtonEditAdvancedOptions.Size = New System.Drawing.Size(453, 20)
        Me.DXButtonEditAdvancedOptions.TabIndex = 44
        '
        'TableLayoutPanelDefinitionSettings
        '
        Me.TableLayoutPanelDefinitionSettings.ColumnCount = 5
        Me.TableLayoutPanelDefinitionControls.SetColumnSpan(Me.TableLayoutPanelDefinitionSettings, 2)
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.0!))
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.0!))
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.0!))
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.PalTLPLabelLeftConstrainingValues, 0, 0)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.PalTLPLabelRangeToConstrain, 2, 0)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.PalTLPLabelRightConstrainingValues, 4, 0)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.ExcelTextEditLeftValue, 0, 1)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.ExcelTextEditRangeToConstrain, 2, 1)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.ExcelTextEditRightValue, 4, 1)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.TableLayoutPanelEFSettings, 2, 3)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.PalEnumComboLeftOperator, 1, 1)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.PalEnumComboRightOperator, 3, 1)
        Me.TableLayoutPanelDefinitionSettings.Controls.Add(Me.ExcelTextEditFormula, 0, 2)
        Me.TableLayoutPanelDefinitionSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelDefinitionSettings.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelDefinitionSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelDefinitionSettings.Name = "TableLayoutPanelDefinitionSettings"
        Me.TableLayoutPanelDefinitionSettings.RowCount = 4
        Me.TableLayoutPanelDefinitionSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelDefinitionSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelDefinitionSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelDefinitionSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelDefinitionSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelDefinitionSettings.Size = New System.Drawing.Size(600, 236)
        Me.TableLayoutPanelDefinitionSettings.TabIndex = 13
        '
        'PalTLPLabelLeftConstrainingValues
        '
        Me.PalTLPLabelLeftConstrainingValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelLeftConstrainingValues.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelLeftConstrainingValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLeftConstrainingValues.Name = "PalTLPLabelLeftConstrainingValues"
        Me.PalTLPLabelLeftConstrainingValues.Size = New System.Drawing.Size(102, 13)
        Me.PalTLPLabelLeftConstrainingValues.TabIndex = 14
        Me.PalTLPLabelLeftConstrainingValues.Text = "Constraining Value(s)"
        '
        'PalTLPLabelRangeToConstrain
        '
        Me.PalTLPLabelRangeToConstrain.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRangeToConstrain.Location = New System.Drawing.Point(225, 6)
        Me.PalTLPLabelRangeToConstrain.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRangeToConstrain.Name = "PalTLPLabelRangeToConstrain"
        Me.PalTLPLabelRangeToConstrain.Size = New System.Drawing.Size(93, 13)
        Me.PalTLPLabelRangeToConstrain.TabIndex = 15
        Me.PalTLPLabelRangeToConstrain.Text = "Range to Constrain"
        '
        'PalTLPLabelRightConstrainingValues
        '
        Me.PalTLPLabelRightConstrainingValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRightConstrainingValues.Location = New System.Drawing.Point(447, 6)
        Me.PalTLPLabelRightConstrainingValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRightConstrainingValues.Name = "PalTLPLabelRightConstrainingValues"
        Me.PalTLPLabelRightConstrainingValues.Size = New System.Drawing.Size(102, 13)
        Me.PalTLPLabelRightConstrainingValues.TabIndex = 16
        Me.PalTLPLabelRightConstrainingValues.Text = "Constraining Value(s)"
        '
        'ExcelTextEditLeftValue
        '
        Me.ExcelTextEditLeftValue.ButtonToolTip = ""
        Me.ExcelTextEditLeftValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditLeftValue.Location = New System.Drawing.Point(3, 29)
        Me.ExcelTextEditLeftValue.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditLeftValue.Name = "ExcelTextEditLeftValue"
        Me.ExcelTextEditLeftValue.Size = New System.Drawing.Size(150, 20)
        Me.ExcelTextEditLeftValue.TabIndex = 17
        Me.ExcelTextEditLeftValue.TextEditingAllowed = True
        Me.ExcelTextEditLeftValue.TextEditToolTip = ""
        '
        'ExcelTextEditRangeToConstrain
        '
        Me.ExcelTextEditRangeToConstrain.ButtonToolTip = ""
        Me.ExcelTextEditRangeToConstrain.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditRangeToConstrain.Location = New System.Drawing.Point(225, 29)
        Me.ExcelTextEditRangeToConstrain.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditRangeToConstrain.Name = "ExcelTextEditRangeToConstrain"
        Me.ExcelTextEditRangeToConstrain.Size = New System.Drawing.Size(150, 20)
        Me.ExcelTextEditRangeToConstrain.TabIndex = 20
        Me.ExcelTextEditRangeToConstrain.TextEditingAllowed = True
        Me.ExcelTextEditRangeToConstrain.TextEditToolTip = ""
        '
        'ExcelTextEditRightValue
        '
        Me.ExcelTextEditRightValue.ButtonToolTip = ""
        Me.ExcelTextEditRightValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditRightValue.Location = New System.Drawing.Point(447, 29)
        Me.ExcelTextEditRightValue.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditRightValue.Name = "ExcelTextEditRightValue"
        Me.ExcelTextEditRightValue.Size = New System.Drawing.Size(150, 20)
        Me.ExcelTextEditRightValue.TabIndex = 23
        Me.ExcelTextEditRightValue.TextEditingAllowed = True
        Me.ExcelTextEditRightValue.TextEditToolTip = ""
        '
        'TableLayoutPanelEFSettings
        '
        Me.TableLayoutPanelEFSettings.ColumnCount = 2
        Me.TableLayoutPanelDefinitionSettings.SetColumnSpan(Me.TableLayoutPanelEFSettings, 3)
        Me.TableLayoutPanelEFSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanelEFSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTLPLabelEFMinimumValue, 0, 1)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalEnumComboEFConstrainingValues, 1, 0)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTLPLabelEFMaximumValue, 0, 2)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTLPLabelEFNumValues, 0, 3)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTLPLabelEFConstrainingValues, 0, 0)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTextEditEFMaximumValue, 1, 2)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTextEditEFMinimumValue, 1, 1)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTextEditEFNumValues, 1, 3)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTLPLabelEFTableValues, 0, 4)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.PalTLPLabelEFRange, 0, 5)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.ExcelTextEditEFRange, 1, 5)
        Me.TableLayoutPanelEFSettings.Controls.Add(Me.DXButtonEditEFTableValues, 1, 4)
        Me.TableLayoutPanelEFSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelEFSettings.Location = New System.Drawing.Point(222, 78)
        Me.TableLayoutPanelEFSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelEFSettings.Name = "TableLayoutPanelEFSettings"
        Me.TableLayoutPanelEFSettings.RowCount = 6
        Me.TableLayoutPanelEFSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelEFSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelEFSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelEFSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelEFSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelEFSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelEFSettings.Size = New System.Drawing.Size(378, 158)
        Me.TableLayoutPanelEFSettings.TabIndex = 25
        '
        'PalTLPLabelEFMinimumValue
        '
        Me.PalTLPLabelEFMinimumValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFMinimumValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFMinimumValue.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelEFMinimumValue.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEFMinimumValue.Name = "PalTLPLabelEFMinimumValue"
        Me.PalTLPLabelEFMinimumValue.Size = New System.Drawing.Size(69, 13)
        Me.PalTLPLabelEFMinimumValue.TabIndex = 29
        Me.PalTLPLabelEFMinimumValue.Text = "Minimum Value"
        '
        'PalEnumComboEFConstrainingValues
        '
        Me.PalEnumComboEFConstrainingValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboEFConstrainingValues.Location = New System.Drawing.Point(229, 3)
        Me.PalEnumComboEFConstrainingValues.Name = "PalEnumComboEFConstrainingValues"
        Me.PalEnumComboEFConstrainingValues.Properties.AutoComplete = False
        Me.PalEnumComboEFConstrainingValues.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboEFConstrainingValues.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboEFConstrainingValues.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumComboEFConstrainingValues.Size = New System.Drawing.Size(146, 20)
        Me.PalEnumComboEFConstrainingValues.TabIndex = 27
        '
        'PalTLPLabelEFMaximumValue
        '
        Me.PalTLPLabelEFMaximumValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFMaximumValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFMaximumValue.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelEFMaximumValue.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEFMaximumValue.Name = "PalTLPLabelEFMaximumValue"
        Me.PalTLPLabelEFMaximumValue.Size = New System.Drawing.Size(73, 13)
        Me.PalTLPLabelEFMaximumValue.TabIndex = 32
        Me.PalTLPLabelEFMaximumValue.Text = "Maximum Value"
        '
        'PalTLPLabelEFNumValues
        '
        Me.PalTLPLabelEFNumValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFNumValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFNumValues.Location = New System.Drawing.Point(3, 84)
        Me.PalTLPLabelEFNumValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEFNumValues.Name = "PalTLPLabelEFNumValues"
        Me.PalTLPLabelEFNumValues.Size = New System.Drawing.Size(172, 13)
        Me.PalTLPLabelEFNumValues.TabIndex = 35
        Me.PalTLPLabelEFNumValues.Text = "# of Values (Including Min and Max)"
        '
        'PalTLPLabelEFConstrainingValues
        '
        Me.PalTLPLabelEFConstrainingValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFConstrainingValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFConstrainingValues.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelEFConstrainingValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEFConstrainingValues.Name = "PalTLPLabelEFConstrainingValues"
        Me.PalTLPLabelEFConstrainingValues.Size = New System.Drawing.Size(94, 13)
        Me.PalTLPLabelEFConstrainingValues.TabIndex = 26
        Me.PalTLPLabelEFConstrainingValues.Text = "Constraining Values"
        '
        'PalTextEditEFMaximumValue
        '
        Me.PalTextEditEFMaximumValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFMaximumValue.Location = New System.Drawing.Point(229, 55)
        Me.PalTextEditEFMaximumValue.Name = "PalTextEditEFMaximumValue"
        Me.PalTextEditEFMaximumValue.Size = New System.Drawing.Size(146, 20)
        Me.PalTextEditEFMaximumValue.TabIndex = 33
        '
        'PalTextEditEFMinimumValue
        '
        Me.PalTextEditEFMinimumValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFMinimumValue.Location = New System.Drawing.Point(229, 29)
        Me.PalTextEditEFMinimumValue.Name = "PalTextEditEFMinimumValue"
        Me.PalTextEditEFMinimumValue.Size = New System.Drawing.Size(146, 20)
        Me.PalTextEditEFMinimumValue.TabIndex = 30
        '
        'PalTextEditEFNumValues
        '
        Me.PalTextEditEFNumValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFNumValues.Location = New System.Drawing.Point(229, 81)
        Me.PalTextEditEFNumValues.Name = "PalTextEditEFNumValues"
        Me.PalTextEditEFNumValues.Size = New System.Drawing.Size(146, 20)
        Me.PalTextEditEFNumValues.TabIndex = 36
        '
        'PalTLPLabelEFTableValues
        '
        Me.PalTLPLabelEFTableValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFTableValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFTableValues.Location = New System.Drawing.Point(3, 110)
        Me.PalTLPLabelEFTableValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEFTableValues.Name = "PalTLPLabelEFTableValues"
        Me.PalTLPLabelEFTableValues.Size = New System.Drawing.Size(60, 13)
        Me.PalTLPLabelEFTableValues.TabIndex = 38
        Me.PalTLPLabelEFTableValues.Text = "Table Values"
        '
        'PalTLPLabelEFRange
        '
        Me.PalTLPLabelEFRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFRange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFRange.Location = New System.Drawing.Point(3, 136)
        Me.PalTLPLabelEFRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEFRange.Name = "PalTLPLabelEFRange"
        Me.PalTLPLabelEFRange.Size = New System.Drawing.Size(31, 13)
        Me.PalTLPLabelEFRange.TabIndex = 41
        Me.PalTLPLabelEFRange.Text = "Range"
        '
        'ExcelTextEditEFRange
        '
        Me.ExcelTextEditEFRange.ButtonToolTip = ""
        Me.ExcelTextEditEFRange.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditEFRange.Location = New System.Drawing.Point(229, 133)
        Me.ExcelTextEditEFRange.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditEFRange.Name = "ExcelTextEditEFRange"
        Me.ExcelTextEditEFRange.Size = New System.Drawing.Size(146, 20)
        Me.ExcelTextEditEFRange.TabIndex = 42
        Me.ExcelTextEditEFRange.TextEditingAllowed = True
        Me.ExcelTextEditEFRange.TextEditToolTip = ""
        '
        'DXButtonEditEFTableValues
        '
        Me.DXButtonEditEFTableValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonEditEFTableValues.Location = New System.Drawing.Point(229, 107)
        Me.DXButtonEditEFTableValues.Name = "DXButtonEditEFTableValues"
        Me.DXButtonEditEFTableValues.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DXButtonEditEFTableValues.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXButtonEditEFTableValues.Size = New System.Drawing.Size(146, 20)
        Me.DXButtonEditEFTableValues.TabIndex = 39
        '
        'PalEnumComboLeftOperator
        '
        Me.PalEnumComboLeftOperator.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboLeftOperator.Location = New System.Drawing.Point(159, 29)
        Me.PalEnumComboLeftOperator.Name = "PalEnumComboLeftOperator"
        Me.PalEnumComboLeftOperator.Properties.AutoComplete = False
        Me.PalEnumComboLeftOperator.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboLeftOperator.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboLeftOperator.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumComboLeftOperator.Size = New System.Drawing.Size(60, 20)
        Me.PalEnumComboLeftOperator.TabIndex = 18
        '
        'PalEnumComboRightOperator
        '
        Me.PalEnumComboRightOperator.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboRightOperator.Location = New System.Drawing.Point(381, 29)
        Me.PalEnumComboRightOperator.Name = "PalEnumComboRightOperator"
        Me.PalEnumComboRightOperator.Properties.AutoComplete = False
        Me.PalEnumComboRightOperator.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboRightOperator.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboRightOperator.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumComboRightOperator.Size = New System.Drawing.Size(60, 20)
        Me.PalEnumComboRightOperator.TabIndex = 21
        '
        'ExcelTextEditFormula
        '
        Me.ExcelTextEditFormula.ButtonToolTip = ""
        Me.TableLayoutPanelDefinitionSettings.SetColumnSpan(Me.ExcelTextEditFormula, 5)
        Me.ExcelTextEditFormula.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditFormula.Location = New System.Drawing.Point(3, 55)
        Me.ExcelTextEditFormula.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditFormula.Name = "ExcelTextEditFormula"
        Me.ExcelTextEditFormula.Size = New System.Drawing.Size(594, 20)
        Me.ExcelTextEditFormula.TabIndex = 24
        Me.ExcelTextEditFormula.TextEditingAllowed = True
        Me.ExcelTextEditFormula.TextEditToolTip = ""
        '
        'PalTLPLabelType
        '
        Me.PalTLPLabelType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelType.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelType.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelType.Name = "PalTLPLabelType"
        Me.PalTLPLabelType.Size = New System.Drawing.Size(24, 13)
        Me.PalTLPLabelType.TabIndex = 9
        Me.PalTLPLabelType.Text = "Type"
        '
        'OptimizationConstraintDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(630, 396)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "OptimizationConstraintDialog"
        Me.Text = "Constraint Settings"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalTextEditDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupControlDefinition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlDefinition.ResumeLayout(False)
        Me.TableLayoutPanelTypeDefinition.ResumeLayout(False)
        Me.TableLayoutPanelTypeDefinition.PerformLayout()
        CType(Me.PalEnumComboConstraintFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanelDefinitionControls.ResumeLayout(False)
        Me.TableLayoutPanelDefinitionControls.PerformLayout()
        CType(Me.DXButtonEditAdvancedOptions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanelDefinitionSettings.ResumeLayout(False)
        Me.TableLayoutPanelDefinitionSettings.PerformLayout()
        Me.TableLayoutPanelEFSettings.ResumeLayout(False)
        Me.TableLayoutPanelEFSettings.PerformLayout()
        CType(Me.PalEnumComboEFConstrainingValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFMaximumValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFMinimumValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFNumValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXButtonEditEFTableValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboLeftOperator.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboRightOperator.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelDescription As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditDescription As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalGroupControlDefinition As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents PalTLPLabelType As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumComboConstraintFormat As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents TableLayoutPanelDefinitionSettings As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelLeftConstrainingValues As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRangeToConstrain As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRightConstrainingValues As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextEditLeftValue As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextEditRangeToConstrain As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextEditRightValue As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents TableLayoutPanelEFSettings As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelEFMinimumValue As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumComboEFConstrainingValues As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalTLPLabelEFMaximumValue As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelEFNumValues As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelEFConstrainingValues As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditEFMaximumValue As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditEFMinimumValue As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditEFNumValues As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPLabelEFTableValues As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelEFRange As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextEditEFRange As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalTLPLabelAdvancedOptions As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumComboLeftOperator As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalEnumComboRightOperator As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents TableLayoutPanelDefinitionControls As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXButtonEditAdvancedOptions As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents DXButtonEditEFTableValues As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents ExcelTextEditFormula As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents TableLayoutPanelTypeDefinition As System.Windows.Forms.TableLayoutPanel
End Class
