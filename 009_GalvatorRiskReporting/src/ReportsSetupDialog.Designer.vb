Partial Class ReportsSetupDialog
    Inherits DT.CoreUI.GalvatorDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.TileBarReportGallery = New DevExpress.XtraBars.Navigation.TileBar()
        Me.TileBarGroupReportsGallery = New DevExpress.XtraBars.Navigation.TileBarGroup()
        Me.DXGroupSelection = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelSelection = New System.Windows.Forms.TableLayoutPanel()
        Me.ExcelTextRangeSelector = New Galvator.DT.XLUtil.ExcelRangeSelectorControl()
        Me.PalTLPSimulationSelectorLabel = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalRadioGroupSelectionModeAllItems = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalRadioGroupSelectionModeSomeItems = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalComboEditSimulationSelector = New Galvator.Risk.Reporting.CustomEditSimulationSelector()
        Me.DXGroupDestination = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelDestination = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckOpenInApplication = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelApplicationType = New DevExpress.XtraEditors.LabelControl()
        Me.PalEnumComboApplicationType = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.DXGroupOptionsScenarios = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelOptionsScenarios = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelScenario1 = New DevExpress.XtraEditors.LabelControl()
        Me.DXButtonDefineScenarios = New DevExpress.XtraEditors.SimpleButton()
        Me.DXLabelScenario2 = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelScenario3 = New DevExpress.XtraEditors.LabelControl()
        Me.PanelPreview = New System.Windows.Forms.Panel()
        Me.DocumentViewerPreview = New DevExpress.XtraPrinting.Preview.DocumentViewer()
        Me.DXButtonPreview = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveFileDialogPlacement = New System.Windows.Forms.SaveFileDialog()
        Me.TLPanelWidth = New System.Windows.Forms.TableLayoutPanel()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownGearButton = New DevExpress.XtraEditors.DropDownButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.DXGroupSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupSelection.SuspendLayout()
        Me.TLPanelSelection.SuspendLayout()
        CType(Me.PalRadioGroupSelectionModeAllItems.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalRadioGroupSelectionModeSomeItems.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditSimulationSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupDestination, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupDestination.SuspendLayout()
        Me.TLPanelDestination.SuspendLayout()
        CType(Me.DXCheckOpenInApplication.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboApplicationType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupOptionsScenarios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupOptionsScenarios.SuspendLayout()
        Me.TLPanelOptionsScenarios.SuspendLayout()
        Me.PanelPreview.SuspendLayout()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.AutoSize = True
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownGearButton)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonPreview)
        Me.DXPanelBottom.Location = New System.Drawing.Point(0, 477)
        Me.DXPanelBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPanelBottom.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.DXPanelBottom.Size = New System.Drawing.Size(776, 24)
        Me.DXPanelBottom.TabIndex = 27
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonPreview, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownGearButton, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.AutoSize = True
        Me.DXPanelMain.Controls.Add(Me.PanelPreview)
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(773, 472)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(775, 506)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.TileBarReportGallery, 0, 0)
        Me.TLPanelOuter.Controls.Add(Me.DXGroupSelection, 0, 1)
        Me.TLPanelOuter.Controls.Add(Me.DXGroupDestination, 0, 3)
        Me.TLPanelOuter.Controls.Add(Me.DXGroupOptionsScenarios, 0, 2)
        Me.TLPanelOuter.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.TLPanelOuter.RowCount = 4
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 31.42857!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 42.85714!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.71428!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(424, 466)
        Me.TLPanelOuter.TabIndex = 3
        '
        'TileBarReportGallery
        '
        Me.TileBarReportGallery.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.TileBarReportGallery.AllowSelectedItem = True
        Me.TileBarReportGallery.AppearanceItem.Hovered.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TileBarReportGallery.AppearanceItem.Hovered.BackColor2 = System.Drawing.SystemColors.ControlLight
        Me.TileBarReportGallery.AppearanceItem.Hovered.Options.UseBackColor = True
        Me.TileBarReportGallery.AppearanceItem.Normal.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TileBarReportGallery.AppearanceItem.Normal.BackColor2 = System.Drawing.SystemColors.ButtonFace
        Me.TileBarReportGallery.AppearanceItem.Normal.ForeColor = System.Drawing.Color.Black
        Me.TileBarReportGallery.AppearanceItem.Normal.Options.UseBackColor = True
        Me.TileBarReportGallery.AppearanceItem.Normal.Options.UseForeColor = True
        Me.TileBarReportGallery.AppearanceItem.Selected.BackColor = System.Drawing.SystemColors.ControlDark
        Me.TileBarReportGallery.AppearanceItem.Selected.BackColor2 = System.Drawing.SystemColors.ControlDark
        Me.TileBarReportGallery.AppearanceItem.Selected.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.TileBarReportGallery.AppearanceItem.Selected.Options.UseBackColor = True
        Me.TileBarReportGallery.AppearanceText.ForeColor = System.Drawing.Color.Black
        Me.TileBarReportGallery.AppearanceText.Options.UseForeColor = True
        Me.TileBarReportGallery.AppearanceText.Options.UseTextOptions = True
        Me.TileBarReportGallery.AppearanceText.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TileBarReportGallery.AppearanceText.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TileBarReportGallery.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TileBarReportGallery.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TileBarReportGallery.DropDownOptions.BeakColor = System.Drawing.Color.Empty
        Me.TileBarReportGallery.EnableItemDoubleClickEvent = False
        Me.TileBarReportGallery.Groups.Add(Me.TileBarGroupReportsGallery)
        Me.TileBarReportGallery.GroupTextToItemsIndent = 2
        Me.TileBarReportGallery.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TileBarReportGallery.IndentBetweenGroups = 1
        Me.TileBarReportGallery.IndentBetweenItems = 2
        Me.TileBarReportGallery.ItemBackgroundImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter
        Me.TileBarReportGallery.ItemBorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Always
        Me.TileBarReportGallery.ItemImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter
        Me.TileBarReportGallery.ItemPadding = New System.Windows.Forms.Padding(3)
        Me.TileBarReportGallery.ItemSize = 95
        Me.TileBarReportGallery.Location = New System.Drawing.Point(0, 0)
        Me.TileBarReportGallery.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.TileBarReportGallery.MaxId = 12
        Me.TileBarReportGallery.Name = "TileBarReportGallery"
        Me.TileBarReportGallery.Padding = New System.Windows.Forms.Padding(7, 0, 7, 5)
        Me.TileBarReportGallery.ScrollMode = DevExpress.XtraEditors.TileControlScrollMode.ScrollButtons
        Me.TileBarReportGallery.SelectionColor = System.Drawing.Color.Transparent
        Me.TileBarReportGallery.SelectionColorMode = DevExpress.XtraBars.Navigation.SelectionColorMode.Item
        Me.TileBarReportGallery.ShowGroupText = False
        Me.TileBarReportGallery.ShowToolTips = False
        Me.TileBarReportGallery.Size = New System.Drawing.Size(419, 97)
        Me.TileBarReportGallery.TabIndex = 4
        Me.TileBarReportGallery.WideTileWidth = 75
        '
        'TileBarGroupReportsGallery
        '
        Me.TileBarGroupReportsGallery.Name = "TileBarGroupReportsGallery"
        '
        'DXGroupSelection
        '
        Me.DXGroupSelection.AutoSize = True
        Me.DXGroupSelection.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXGroupSelection.Controls.Add(Me.TLPanelSelection)
        Me.DXGroupSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupSelection.Location = New System.Drawing.Point(0, 107)
        Me.DXGroupSelection.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupSelection.Name = "DXGroupSelection"
        Me.DXGroupSelection.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupSelection.Size = New System.Drawing.Size(419, 115)
        Me.DXGroupSelection.TabIndex = 5
        Me.DXGroupSelection.Text = "Selection"
        '
        'TLPanelSelection
        '
        Me.TLPanelSelection.AutoSize = True
        Me.TLPanelSelection.ColumnCount = 2
        Me.TLPanelSelection.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 174.0!))
        Me.TLPanelSelection.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelSelection.Controls.Add(Me.ExcelTextRangeSelector, 1, 1)
        Me.TLPanelSelection.Controls.Add(Me.PalTLPSimulationSelectorLabel, 0, 2)
        Me.TLPanelSelection.Controls.Add(Me.PalRadioGroupSelectionModeAllItems, 0, 0)
        Me.TLPanelSelection.Controls.Add(Me.PalRadioGroupSelectionModeSomeItems, 0, 1)
        Me.TLPanelSelection.Controls.Add(Me.PalComboEditSimulationSelector, 1, 2)
        Me.TLPanelSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelSelection.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelSelection.Name = "TLPanelSelection"
        Me.TLPanelSelection.RowCount = 3
        Me.TLPanelSelection.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelSelection.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelSelection.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelSelection.Size = New System.Drawing.Size(401, 80)
        Me.TLPanelSelection.TabIndex = 6
        '
        'ExcelTextRangeSelector
        '
        Me.ExcelTextRangeSelector.AddButton_Tooltip = ""
        Me.ExcelTextRangeSelector.AllowMultipleRangesSelection = True
        Me.ExcelTextRangeSelector.CompositeExcelSelector_Tooltip = ""
        Me.ExcelTextRangeSelector.DefaultExcelSelector_Tooltip = ""
        Me.ExcelTextRangeSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcelTextRangeSelector.EditRange_Tooltip = ""
        Me.ExcelTextRangeSelector.Location = New System.Drawing.Point(177, 30)
        Me.ExcelTextRangeSelector.MaximumAllowedRanges = 100
        Me.ExcelTextRangeSelector.MaximumSize = New System.Drawing.Size(1000, 20)
        Me.ExcelTextRangeSelector.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextRangeSelector.MoveDownButton_Tooltip = ""
        Me.ExcelTextRangeSelector.MoveUpButton_Tooltip = ""
        Me.ExcelTextRangeSelector.Name = "ExcelTextRangeSelector"
        Me.ExcelTextRangeSelector.RangeColumnHeader_Text = ""
        Me.ExcelTextRangeSelector.RemoveButton_Tooltip = ""
        Me.ExcelTextRangeSelector.RemoveRange_Message = ""
        Me.ExcelTextRangeSelector.SingleRangeSelectionErrorMessage = Nothing
        Me.ExcelTextRangeSelector.SingleRangeSelectionMessage = Nothing
        Me.ExcelTextRangeSelector.Size = New System.Drawing.Size(221, 20)
        Me.ExcelTextRangeSelector.TabIndex = 9
        Me.ExcelTextRangeSelector.TextEditingAllowed = True
        Me.ExcelTextRangeSelector.Value = ""
        '
        'PalTLPSimulationSelectorLabel
        '
        Me.PalTLPSimulationSelectorLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPSimulationSelectorLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPSimulationSelectorLabel.Location = New System.Drawing.Point(3, 60)
        Me.PalTLPSimulationSelectorLabel.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPSimulationSelectorLabel.Name = "PalTLPSimulationSelectorLabel"
        Me.PalTLPSimulationSelectorLabel.Size = New System.Drawing.Size(168, 17)
        Me.PalTLPSimulationSelectorLabel.TabIndex = 10
        Me.PalTLPSimulationSelectorLabel.Text = "Simulations"
        '
        'PalRadioGroupSelectionModeAllItems
        '
        Me.TLPanelSelection.SetColumnSpan(Me.PalRadioGroupSelectionModeAllItems, 2)
        Me.PalRadioGroupSelectionModeAllItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupSelectionModeAllItems.Location = New System.Drawing.Point(3, 4)
        Me.PalRadioGroupSelectionModeAllItems.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalRadioGroupSelectionModeAllItems.Name = "PalRadioGroupSelectionModeAllItems"
        Me.PalRadioGroupSelectionModeAllItems.Properties.Caption = "Select All Items (Max of Blah Blah Blah)"
        Me.PalRadioGroupSelectionModeAllItems.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.PalRadioGroupSelectionModeAllItems.Properties.RadioGroupIndex = 0
        Me.PalRadioGroupSelectionModeAllItems.Size = New System.Drawing.Size(395, 20)
        Me.PalRadioGroupSelectionModeAllItems.TabIndex = 7
        Me.PalRadioGroupSelectionModeAllItems.TabStop = False
        '
        'PalRadioGroupSelectionModeSomeItems
        '
        Me.PalRadioGroupSelectionModeSomeItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupSelectionModeSomeItems.Location = New System.Drawing.Point(3, 31)
        Me.PalRadioGroupSelectionModeSomeItems.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalRadioGroupSelectionModeSomeItems.Name = "PalRadioGroupSelectionModeSomeItems"
        Me.PalRadioGroupSelectionModeSomeItems.Properties.Caption = "Select Some Items"
        Me.PalRadioGroupSelectionModeSomeItems.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.PalRadioGroupSelectionModeSomeItems.Properties.RadioGroupIndex = 0
        Me.PalRadioGroupSelectionModeSomeItems.Size = New System.Drawing.Size(168, 20)
        Me.PalRadioGroupSelectionModeSomeItems.TabIndex = 8
        Me.PalRadioGroupSelectionModeSomeItems.TabStop = False
        '
        'PalComboEditSimulationSelector
        '
        Me.PalComboEditSimulationSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboEditSimulationSelector.EditValue = ""
        Me.PalComboEditSimulationSelector.Location = New System.Drawing.Point(177, 57)
        Me.PalComboEditSimulationSelector.Name = "PalComboEditSimulationSelector"
        Me.PalComboEditSimulationSelector.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditSimulationSelector.Properties.SelectAllItemVisible = False
        Me.PalComboEditSimulationSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.PalComboEditSimulationSelector.Size = New System.Drawing.Size(221, 20)
        Me.PalComboEditSimulationSelector.TabIndex = 11
        '
        'DXGroupDestination
        '
        Me.DXGroupDestination.AutoSize = True
        Me.DXGroupDestination.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXGroupDestination.Controls.Add(Me.TLPanelDestination)
        Me.DXGroupDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupDestination.Location = New System.Drawing.Point(0, 378)
        Me.DXGroupDestination.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupDestination.Name = "DXGroupDestination"
        Me.DXGroupDestination.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupDestination.Size = New System.Drawing.Size(419, 88)
        Me.DXGroupDestination.TabIndex = 19
        Me.DXGroupDestination.Text = "Destination"
        '
        'TLPanelDestination
        '
        Me.TLPanelDestination.ColumnCount = 2
        Me.TLPanelDestination.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 174.0!))
        Me.TLPanelDestination.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelDestination.Controls.Add(Me.DXCheckOpenInApplication, 1, 1)
        Me.TLPanelDestination.Controls.Add(Me.DXLabelApplicationType, 0, 0)
        Me.TLPanelDestination.Controls.Add(Me.PalEnumComboApplicationType, 1, 0)
        Me.TLPanelDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelDestination.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelDestination.Name = "TLPanelDestination"
        Me.TLPanelDestination.RowCount = 2
        Me.TLPanelDestination.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelDestination.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelDestination.Size = New System.Drawing.Size(401, 53)
        Me.TLPanelDestination.TabIndex = 20
        '
        'DXCheckOpenInApplication
        '
        Me.DXCheckOpenInApplication.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckOpenInApplication.Location = New System.Drawing.Point(177, 29)
        Me.DXCheckOpenInApplication.Name = "DXCheckOpenInApplication"
        Me.DXCheckOpenInApplication.Properties.Caption = "Open File"
        Me.DXCheckOpenInApplication.Size = New System.Drawing.Size(221, 20)
        Me.DXCheckOpenInApplication.TabIndex = 24
        '
        'DXLabelApplicationType
        '
        Me.DXLabelApplicationType.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelApplicationType.Location = New System.Drawing.Point(3, 5)
        Me.DXLabelApplicationType.Margin = New System.Windows.Forms.Padding(3, 5, 0, 0)
        Me.DXLabelApplicationType.Name = "DXLabelApplicationType"
        Me.DXLabelApplicationType.Size = New System.Drawing.Size(37, 13)
        Me.DXLabelApplicationType.TabIndex = 21
        Me.DXLabelApplicationType.Text = "Send to"
        '
        'PalEnumComboApplicationType
        '
        Me.PalEnumComboApplicationType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboApplicationType.Location = New System.Drawing.Point(177, 3)
        Me.PalEnumComboApplicationType.Name = "PalEnumComboApplicationType"
        Me.PalEnumComboApplicationType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboApplicationType.Size = New System.Drawing.Size(221, 20)
        Me.PalEnumComboApplicationType.TabIndex = 22
        '
        'DXGroupOptionsScenarios
        '
        Me.DXGroupOptionsScenarios.Controls.Add(Me.TLPanelOptionsScenarios)
        Me.DXGroupOptionsScenarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupOptionsScenarios.Location = New System.Drawing.Point(0, 232)
        Me.DXGroupOptionsScenarios.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupOptionsScenarios.Name = "DXGroupOptionsScenarios"
        Me.DXGroupOptionsScenarios.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupOptionsScenarios.Size = New System.Drawing.Size(419, 136)
        Me.DXGroupOptionsScenarios.TabIndex = 13
        Me.DXGroupOptionsScenarios.Text = "Options"
        '
        'TLPanelOptionsScenarios
        '
        Me.TLPanelOptionsScenarios.ColumnCount = 2
        Me.TLPanelOptionsScenarios.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOptionsScenarios.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelOptionsScenarios.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOptionsScenarios.Controls.Add(Me.DXLabelScenario1, 0, 0)
        Me.TLPanelOptionsScenarios.Controls.Add(Me.DXButtonDefineScenarios, 1, 0)
        Me.TLPanelOptionsScenarios.Controls.Add(Me.DXLabelScenario2, 0, 1)
        Me.TLPanelOptionsScenarios.Controls.Add(Me.DXLabelScenario3, 0, 2)
        Me.TLPanelOptionsScenarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelOptionsScenarios.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelOptionsScenarios.Name = "TLPanelOptionsScenarios"
        Me.TLPanelOptionsScenarios.RowCount = 3
        Me.TLPanelOptionsScenarios.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelOptionsScenarios.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelOptionsScenarios.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelOptionsScenarios.Size = New System.Drawing.Size(401, 101)
        Me.TLPanelOptionsScenarios.TabIndex = 14
        '
        'DXLabelScenario1
        '
        Me.DXLabelScenario1.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelScenario1.Name = "DXLabelScenario1"
        Me.DXLabelScenario1.Size = New System.Drawing.Size(50, 13)
        Me.DXLabelScenario1.TabIndex = 15
        Me.DXLabelScenario1.Text = "Scenario 1"
        '
        'DXButtonDefineScenarios
        '
        Me.DXButtonDefineScenarios.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DXButtonDefineScenarios.AutoSize = True
        Me.DXButtonDefineScenarios.Location = New System.Drawing.Point(309, 5)
        Me.DXButtonDefineScenarios.Name = "DXButtonDefineScenarios"
        Me.DXButtonDefineScenarios.Size = New System.Drawing.Size(89, 22)
        Me.DXButtonDefineScenarios.TabIndex = 16
        Me.DXButtonDefineScenarios.Text = "Edit Scenarios ..."
        '
        'DXLabelScenario2
        '
        Me.DXLabelScenario2.Location = New System.Drawing.Point(3, 36)
        Me.DXLabelScenario2.Name = "DXLabelScenario2"
        Me.DXLabelScenario2.Size = New System.Drawing.Size(50, 13)
        Me.DXLabelScenario2.TabIndex = 17
        Me.DXLabelScenario2.Text = "Scenario 2"
        '
        'DXLabelScenario3
        '
        Me.DXLabelScenario3.Location = New System.Drawing.Point(3, 69)
        Me.DXLabelScenario3.Name = "DXLabelScenario3"
        Me.DXLabelScenario3.Size = New System.Drawing.Size(50, 13)
        Me.DXLabelScenario3.TabIndex = 18
        Me.DXLabelScenario3.Text = "Scenario 3"
        '
        'PanelPreview
        '
        Me.PanelPreview.Controls.Add(Me.DocumentViewerPreview)
        Me.PanelPreview.Location = New System.Drawing.Point(426, 1)
        Me.PanelPreview.Margin = New System.Windows.Forms.Padding(0, 0, 5, 5)
        Me.PanelPreview.Name = "PanelPreview"
        Me.PanelPreview.Size = New System.Drawing.Size(337, 465)
        Me.PanelPreview.TabIndex = 25
        '
        'DocumentViewerPreview
        '
        Me.DocumentViewerPreview.AutoSize = True
        Me.DocumentViewerPreview.AutoZoom = True
        Me.DocumentViewerPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentViewerPreview.IsMetric = False
        Me.DocumentViewerPreview.Location = New System.Drawing.Point(0, 0)
        Me.DocumentViewerPreview.Margin = New System.Windows.Forms.Padding(0)
        Me.DocumentViewerPreview.Name = "DocumentViewerPreview"
        Me.DocumentViewerPreview.Size = New System.Drawing.Size(337, 465)
        Me.DocumentViewerPreview.Status = "No Graph Available"
        Me.DocumentViewerPreview.TabIndex = 26
        '
        'DXButtonPreview
        '
        Me.DXButtonPreview.AutoSize = True
        Me.DXButtonPreview.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonPreview.Location = New System.Drawing.Point(639, 0)
        Me.DXButtonPreview.Name = "DXButtonPreview"
        Me.DXButtonPreview.Size = New System.Drawing.Size(45, 24)
        Me.DXButtonPreview.TabIndex = 31
        Me.DXButtonPreview.Text = "Preview"
        '
        'TLPanelWidth
        '
        Me.TLPanelWidth.ColumnCount = 2
        Me.TLPanelWidth.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 429.0!))
        Me.TLPanelWidth.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelWidth.Location = New System.Drawing.Point(0, 476)
        Me.TLPanelWidth.Name = "TLPanelWidth"
        Me.TLPanelWidth.RowCount = 1
        Me.TLPanelWidth.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelWidth.Size = New System.Drawing.Size(775, 24)
        Me.TLPanelWidth.TabIndex = 39
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(29, 0)
        Me.DXPanelSeparator3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DXPanelSeparator3.MaximumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.MinimumSize = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 28
        '
        'DXDropDownGearButton
        '
        Me.DXDropDownGearButton.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownGearButton.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownGearButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownGearButton.Location = New System.Drawing.Point(33, 0)
        Me.DXDropDownGearButton.Name = "DXDropDownGearButton"
        Me.DXDropDownGearButton.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownGearButton.TabIndex = 30
        Me.DXDropDownGearButton.Text = "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " "
        '
        'ReportsSetupDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(775, 506)
        Me.Controls.Add(Me.TLPanelWidth)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ReportsSetupDialog"
        Me.Controls.SetChildIndex(Me.TLPanelWidth, 0)
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.DXPanelRoot.PerformLayout()
        Me.TLPanelOuter.ResumeLayout(False)
        Me.TLPanelOuter.PerformLayout()
        CType(Me.DXGroupSelection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupSelection.ResumeLayout(False)
        Me.DXGroupSelection.PerformLayout()
        Me.TLPanelSelection.ResumeLayout(False)
        Me.TLPanelSelection.PerformLayout()
        CType(Me.PalRadioGroupSelectionModeAllItems.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalRadioGroupSelectionModeSomeItems.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditSimulationSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupDestination, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDestination.ResumeLayout(False)
        Me.TLPanelDestination.ResumeLayout(False)
        Me.TLPanelDestination.PerformLayout()
        CType(Me.DXCheckOpenInApplication.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboApplicationType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupOptionsScenarios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupOptionsScenarios.ResumeLayout(False)
        Me.TLPanelOptionsScenarios.ResumeLayout(False)
        Me.TLPanelOptionsScenarios.PerformLayout()
        Me.PanelPreview.ResumeLayout(False)
        Me.PanelPreview.PerformLayout()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
