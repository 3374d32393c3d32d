<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class StressInputDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupVariation = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelVariation = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextSubstitutionFunction = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelSubstitutionFunction = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXGridIndividualSubstitutionFunctions = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewIndividualSubstitutionFunctions = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PalComboUpperPercentile = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalComboLowerPercentile = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalEnumComboVariationMethod = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTLPLabelLowerPercentile = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelVariationMethod = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelUpperPercentile = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.TLPanelSubstitutionFunctionButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.DXButtonSingleFunction = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonSetIndividualFunctions = New DevExpress.XtraEditors.SimpleButton()
        Me.DXGroupInputAnalysis = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelInputAnalysis = New System.Windows.Forms.TableLayoutPanel()
        Me.ExcelTextLocation = New Galvator.DT.XLUtil.ExcelRangeSelectorControl()
        Me.PalTLPLabelLocation = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXButtonFunctionWizard = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.DXGroupVariation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupVariation.SuspendLayout()
        Me.TLPanelVariation.SuspendLayout()
        CType(Me.PalTextSubstitutionFunction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridIndividualSubstitutionFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewIndividualSubstitutionFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboUpperPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboLowerPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboVariationMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelSubstitutionFunctionButtons.SuspendLayout()
        CType(Me.DXGroupInputAnalysis, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupInputAnalysis.SuspendLayout()
        Me.TLPanelInputAnalysis.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 314)
        Me.DXPanelBottom.Size = New System.Drawing.Size(365, 24)
        Me.DXPanelBottom.TabIndex = 31
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(365, 304)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(375, 343)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.DXGroupVariation, 0, 1)
        Me.TLPanelOuter.Controls.Add(Me.DXGroupInputAnalysis, 0, 0)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 2
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(365, 304)
        Me.TLPanelOuter.TabIndex = 3
        '
        'DXGroupVariation
        '
        Me.DXGroupVariation.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupVariation.Appearance.Options.UseBackColor = True
        Me.DXGroupVariation.AutoSize = True
        Me.DXGroupVariation.Controls.Add(Me.TLPanelVariation)
        Me.DXGroupVariation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupVariation.Location = New System.Drawing.Point(0, 71)
        Me.DXGroupVariation.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupVariation.Name = "DXGroupVariation"
        Me.DXGroupVariation.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupVariation.Size = New System.Drawing.Size(365, 233)
        Me.DXGroupVariation.TabIndex = 8
        Me.DXGroupVariation.Text = "Variation"
        '
        'TLPanelVariation
        '
        Me.TLPanelVariation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelVariation.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelVariation.ColumnCount = 2
        Me.TLPanelVariation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelVariation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelVariation.Controls.Add(Me.PalTextSubstitutionFunction, 0, 4)
        Me.TLPanelVariation.Controls.Add(Me.PalTLPLabelSubstitutionFunction, 0, 3)
        Me.TLPanelVariation.Controls.Add(Me.DXGridIndividualSubstitutionFunctions, 0, 5)
        Me.TLPanelVariation.Controls.Add(Me.PalComboUpperPercentile, 1, 2)
        Me.TLPanelVariation.Controls.Add(Me.PalComboLowerPercentile, 1, 1)
        Me.TLPanelVariation.Controls.Add(Me.PalEnumComboVariationMethod, 1, 0)
        Me.TLPanelVariation.Controls.Add(Me.PalTLPLabelLowerPercentile, 0, 1)
        Me.TLPanelVariation.Controls.Add(Me.PalTLPLabelVariationMethod, 0, 0)
        Me.TLPanelVariation.Controls.Add(Me.PalTLPLabelUpperPercentile, 0, 2)
        Me.TLPanelVariation.Controls.Add(Me.TLPanelSubstitutionFunctionButtons, 0, 6)
        Me.TLPanelVariation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelVariation.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelVariation.Name = "TLPanelVariation"
        Me.TLPanelVariation.RowCount = 13
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelVariation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelVariation.Size = New System.Drawing.Size(347, 198)
        Me.TLPanelVariation.TabIndex = 9
        '
        'PalTextSubstitutionFunction
        '
        Me.TLPanelVariation.SetColumnSpan(Me.PalTextSubstitutionFunction, 2)
        Me.PalTextSubstitutionFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextSubstitutionFunction.EditValue = ""
        Me.PalTextSubstitutionFunction.Location = New System.Drawing.Point(3, 103)
        Me.PalTextSubstitutionFunction.Name = "PalTextSubstitutionFunction"
        Me.PalTextSubstitutionFunction.Size = New System.Drawing.Size(341, 20)
        Me.PalTextSubstitutionFunction.TabIndex = 20
        '
        'PalTLPLabelSubstitutionFunction
        '
        Me.PalTLPLabelSubstitutionFunction.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSubstitutionFunction.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelSubstitutionFunction.Location = New System.Drawing.Point(3, 84)
        Me.PalTLPLabelSubstitutionFunction.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelSubstitutionFunction.Name = "PalTLPLabelSubstitutionFunction"
        Me.PalTLPLabelSubstitutionFunction.Size = New System.Drawing.Size(101, 13)
        Me.PalTLPLabelSubstitutionFunction.TabIndex = 19
        Me.PalTLPLabelSubstitutionFunction.Text = "Substitution Function"
        '
        'DXGridIndividualSubstitutionFunctions
        '
        Me.TLPanelVariation.SetColumnSpan(Me.DXGridIndividualSubstitutionFunctions, 2)
        Me.DXGridIndividualSubstitutionFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridIndividualSubstitutionFunctions.Location = New System.Drawing.Point(3, 129)
        Me.DXGridIndividualSubstitutionFunctions.MainView = Me.DXGridViewIndividualSubstitutionFunctions
        Me.DXGridIndividualSubstitutionFunctions.Name = "DXGridIndividualSubstitutionFunctions"
        Me.DXGridIndividualSubstitutionFunctions.Size = New System.Drawing.Size(341, 38)
        Me.DXGridIndividualSubstitutionFunctions.TabIndex = 22
        Me.DXGridIndividualSubstitutionFunctions.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewIndividualSubstitutionFunctions})
        '
        'DXGridViewIndividualSubstitutionFunctions
        '
        Me.DXGridViewIndividualSubstitutionFunctions.GridControl = Me.DXGridIndividualSubstitutionFunctions
        Me.DXGridViewIndividualSubstitutionFunctions.Name = "DXGridViewIndividualSubstitutionFunctions"
        '
        'PalComboUpperPercentile
        '
        Me.PalComboUpperPercentile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboUpperPercentile.EditValue = ""
        Me.PalComboUpperPercentile.Location = New System.Drawing.Point(141, 55)
        Me.PalComboUpperPercentile.Name = "PalComboUpperPercentile"
        Me.PalComboUpperPercentile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboUpperPercentile.Size = New System.Drawing.Size(203, 20)
        Me.PalComboUpperPercentile.TabIndex = 17
        '
        'PalComboLowerPercentile
        '
        Me.PalComboLowerPercentile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboLowerPercentile.EditValue = ""
        Me.PalComboLowerPercentile.Location = New System.Drawing.Point(141, 29)
        Me.PalComboLowerPercentile.Name = "PalComboLowerPercentile"
        Me.PalComboLowerPercentile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboLowerPercentile.Size = New System.Drawing.Size(203, 20)
        Me.PalComboLowerPercentile.TabIndex = 14
        '
        'PalEnumComboVariationMethod
        '
        Me.PalEnumComboVariationMethod.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboVariationMethod.Location = New System.Drawing.Point(141, 3)
        Me.PalEnumComboVariationMethod.Name = "PalEnumComboVariationMethod"
        Me.PalEnumComboVariationMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboVariationMethod.SelectedEnum = Integer.MinValue
        Me.PalEnumComboVariationMethod.Size = New System.Drawing.Size(203, 20)
        Me.PalEnumComboVariationMethod.TabIndex = 11
        '
        'PalTLPLabelLowerPercentile
        '
        Me.PalTLPLabelLowerPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelLowerPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelLowerPercentile.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelLowerPercentile.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLowerPercentile.Name = "PalTLPLabelLowerPercentile"
        Me.PalTLPLabelLowerPercentile.Size = New System.Drawing.Size(79, 13)
        Me.PalTLPLabelLowerPercentile.TabIndex = 13
        Me.PalTLPLabelLowerPercentile.Text = "Lower Percentile"
        '
        'PalTLPLabelVariationMethod
        '
        Me.PalTLPLabelVariationMethod.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelVariationMethod.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelVariationMethod.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelVariationMethod.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelVariationMethod.Name = "PalTLPLabelVariationMethod"
        Me.PalTLPLabelVariationMethod.Size = New System.Drawing.Size(36, 13)
        Me.PalTLPLabelVariationMethod.TabIndex = 10
        Me.PalTLPLabelVariationMethod.Text = "Method"
        '
        'PalTLPLabelUpperPercentile
        '
        Me.PalTLPLabelUpperPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelUpperPercentile.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelUpperPercentile.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelUpperPercentile.Name = "PalTLPLabelUpperPercentile"
        Me.PalTLPLabelUpperPercentile.Size = New System.Drawing.Size(79, 13)
        Me.PalTLPLabelUpperPercentile.TabIndex = 16
        Me.PalTLPLabelUpperPercentile.Text = "Upper Percentile"
        '
        'TLPanelSubstitutionFunctionButtons
        '
        Me.TLPanelSubstitutionFunctionButtons.AutoSize = True
        Me.TLPanelSubstitutionFunctionButtons.ColumnCount = 3
        Me.TLPanelVariation.SetColumnSpan(Me.TLPanelSubstitutionFunctionButtons, 2)
        Me.TLPanelSubstitutionFunctionButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelSubstitutionFunctionButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelSubstitutionFunctionButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelSubstitutionFunctionButtons.Controls.Add(Me.DXButtonFunctionWizard, 0, 0)
        Me.TLPanelSubstitutionFunctionButtons.Controls.Add(Me.DXButtonSingleFunction, 1, 0)
        Me.TLPanelSubstitutionFunctionButtons.Controls.Add(Me.DXButtonSetIndividualFunctions, 2, 0)
        Me.TLPanelSubstitutionFunctionButtons.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelSubstitutionFunctionButtons.Location = New System.Drawing.Point(0, 170)
        Me.TLPanelSubstitutionFunctionButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelSubstitutionFunctionButtons.Name = "TLPanelSubstitutionFunctionButtons"
        Me.TLPanelSubstitutionFunctionButtons.RowCount = 1
        Me.TLPanelSubstitutionFunctionButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelSubstitutionFunctionButtons.Size = New System.Drawing.Size(347, 28)
        Me.TLPanelSubstitutionFunctionButtons.TabIndex = 28
        '
        'DXButtonSingleFunction
        '
        Me.DXButtonSingleFunction.AutoSize = True
        Me.DXButtonSingleFunction.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonSingleFunction.Location = New System.Drawing.Point(100, 3)
        Me.DXButtonSingleFunction.Name = "DXButtonSingleFunction"
        Me.DXButtonSingleFunction.Size = New System.Drawing.Size(117, 22)
        Me.DXButtonSingleFunction.TabIndex = 29
        Me.DXButtonSingleFunction.Text = "Back to Single Function"
        '
        'DXButtonSetIndividualFunctions
        '
        Me.DXButtonSetIndividualFunctions.AutoSize = True
        Me.DXButtonSetIndividualFunctions.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonSetIndividualFunctions.Location = New System.Drawing.Point(223, 3)
        Me.DXButtonSetIndividualFunctions.Name = "DXButtonSetIndividualFunctions"
        Me.DXButtonSetIndividualFunctions.Size = New System.Drawing.Size(121, 22)
        Me.DXButtonSetIndividualFunctions.TabIndex = 30
        Me.DXButtonSetIndividualFunctions.Text = "Set Individual Functions"
        '
        'DXGroupInputAnalysis
        '
        Me.DXGroupInputAnalysis.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupInputAnalysis.Appearance.Options.UseBackColor = True
        Me.DXGroupInputAnalysis.AutoSize = True
        Me.DXGroupInputAnalysis.Controls.Add(Me.TLPanelInputAnalysis)
        Me.DXGroupInputAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupInputAnalysis.Location = New System.Drawing.Point(0, 0)
        Me.DXGroupInputAnalysis.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupInputAnalysis.Name = "DXGroupInputAnalysis"
        Me.DXGroupInputAnalysis.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupInputAnalysis.Size = New System.Drawing.Size(365, 61)
        Me.DXGroupInputAnalysis.TabIndex = 4
        Me.DXGroupInputAnalysis.Text = "Input Analysis"
        '
        'TLPanelInputAnalysis
        '
        Me.TLPanelInputAnalysis.AutoSize = True
        Me.TLPanelInputAnalysis.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInputAnalysis.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInputAnalysis.ColumnCount = 2
        Me.TLPanelInputAnalysis.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelInputAnalysis.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelInputAnalysis.Controls.Add(Me.ExcelTextLocation, 1, 0)
        Me.TLPanelInputAnalysis.Controls.Add(Me.PalTLPLabelLocation, 0, 0)
        Me.TLPanelInputAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelInputAnalysis.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInputAnalysis.Name = "TLPanelInputAnalysis"
        Me.TLPanelInputAnalysis.RowCount = 1
        Me.TLPanelInputAnalysis.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInputAnalysis.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInputAnalysis.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInputAnalysis.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInputAnalysis.Size = New System.Drawing.Size(347, 26)
        Me.TLPanelInputAnalysis.TabIndex = 5
        '
        'ExcelTextLocation
        '
        Me.ExcelTextLocation.AddButton_Tooltip = ""
        Me.ExcelTextLocation.AllowMultipleRangesSelection = True
        Me.ExcelTextLocation.CompositeExcelSelector_Tooltip = ""
        Me.ExcelTextLocation.DefaultExcelSelector_Tooltip = ""
        Me.ExcelTextLocation.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextLocation.EditRange_Tooltip = ""
        Me.ExcelTextLocation.Location = New System.Drawing.Point(141, 3)
        Me.ExcelTextLocation.MaximumAllowedRanges = 20
        Me.ExcelTextLocation.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextLocation.MoveDownButton_Tooltip = ""
        Me.ExcelTextLocation.MoveUpButton_Tooltip = ""
        Me.ExcelTextLocation.Name = "ExcelTextLocation"
        Me.ExcelTextLocation.RangeColumnHeader_Text = ""
        Me.ExcelTextLocation.RemoveButton_Tooltip = ""
        Me.ExcelTextLocation.RemoveRange_Message = ""
        Me.ExcelTextLocation.SingleRangeSelectionErrorMessage = Nothing
        Me.ExcelTextLocation.SingleRangeSelectionMessage = Nothing
        Me.ExcelTextLocation.Size = New System.Drawing.Size(203, 20)
        Me.ExcelTextLocation.TabIndex = 7
        Me.ExcelTextLocation.TextEditingAllowed = True
        Me.ExcelTextLocation.Value = ""
        '
        'PalTLPLabelLocation
        '
        Me.PalTLPLabelLocation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelLocation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelLocation.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelLocation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLocation.Name = "PalTLPLabelLocation"
        Me.PalTLPLabelLocation.Size = New System.Drawing.Size(40, 13)
        Me.PalTLPLabelLocation.TabIndex = 6
        Me.PalTLPLabelLocation.Text = "Location"
        '
        'DXButtonFunctionWizard
        '
        Me.DXButtonFunctionWizard.AutoSize = True
        Me.DXButtonFunctionWizard.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonFunctionWizard.Location = New System.Drawing.Point(3, 3)
        Me.DXButtonFunctionWizard.Name = "DXButtonFunctionWizard"
        Me.DXButtonFunctionWizard.Size = New System.Drawing.Size(91, 22)
        Me.DXButtonFunctionWizard.TabIndex = 31
        Me.DXButtonFunctionWizard.Text = "Use Function Wizard"
        '
        'StressInputDialog
        '
        Me.AcceptButton = Nothing
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(375, 343)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "StressInputDialog"
        Me.Text = "Input Definition"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        Me.TLPanelOuter.PerformLayout()
        CType(Me.DXGroupVariation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupVariation.ResumeLayout(False)
        Me.TLPanelVariation.ResumeLayout(False)
        Me.TLPanelVariation.PerformLayout()
        CType(Me.PalTextSubstitutionFunction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridIndividualSubstitutionFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewIndividualSubstitutionFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboUpperPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboLowerPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboVariationMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelSubstitutionFunctionButtons.ResumeLayout(False)
        Me.TLPanelSubstitutionFunctionButtons.PerformLayout()
        CType(Me.DXGroupInputAnalysis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupInputAnalysis.ResumeLayout(False)
        Me.DXGroupInputAnalysis.PerformLayout()
        Me.TLPanelInputAnalysis.ResumeLayout(False)
        Me.TLPanelInputAnalysis.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TLPanelOuter As TableLayoutPanel
    Friend WithEvents DXGroupVariation As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelVariation As TableLayoutPanel
    Friend WithEvents PalTLPLabelLowerPercentile As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelVariationMethod As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelUpperPercentile As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXGroupInputAnalysis As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelInputAnalysis As TableLayoutPanel
    Friend WithEvents PalEnumComboVariationMethod As DT.CoreUI.PalEnumCombo
    Friend WithEvents PalComboLowerPercentile As DT.CoreUI.PalComboEdit
    Friend WithEvents PalComboUpperPercentile As DT.CoreUI.PalComboEdit
    Friend WithEvents DXGridIndividualSubstitutionFunctions As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewIndividualSubstitutionFunctions As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PalTLPLabelSubstitutionFunction As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextSubstitutionFunction As DT.CoreUI.PalTextEdit
    Friend WithEvents ExcelTextLocation As DT.XLUtil.ExcelRangeSelectorControl
    Friend WithEvents PalTLPLabelLocation As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXButtonSetIndividualFunctions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TLPanelSubstitutionFunctionButtons As TableLayoutPanel
    Friend WithEvents DXButtonSingleFunction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonFunctionWizard As DevExpress.XtraEditors.SimpleButton
End Class
