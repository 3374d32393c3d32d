Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports DevExpress.XtraTab
Imports DevExpress.XtraEditors.Controls

Partial Public Class TSFittingSetupDialog
    Inherits GalvatorDialog
    Implements MainUI.ITSFittingSetupDialog

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTabCtrlMain = New DevExpress.XtraTab.XtraTabControl()
        Me.DXTabPageData = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelData = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupFittingOptions = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelFittingOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTextStartIndex = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelStartIndex = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXComboBestFitStatistic = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTLPLabelStatistic = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextNumberOfElements = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelNumberOfElements = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXComboStartingPoint = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTLPLabelStartingPoint = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXGroupDataTransformation = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelDataTransformation = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTextNumberOfSeasons = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelNumberOfSeasons = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXComboDeseasonalize = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTLPCheckTransformDeseasonalize = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXComboDetrend = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTLPCheckTransformDetrend = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXTextShift = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelShift = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXComboBoxCox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTLPCheckTransformFunction = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXButtonAutoDetect = New DevExpress.XtraEditors.SimpleButton()
        Me.PalTLPCheckTransformAutoDetect = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXGroupDataSet = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelDataSet = New System.Windows.Forms.TableLayoutPanel()
        Me.ExcelTextInputDataRange = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.PalTLPLabelInputDataRange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextTimeSeriesName = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelTimeSeriesName = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTabPageModelsToFit = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelSeries = New System.Windows.Forms.TableLayoutPanel()
        Me.DXDropButtonSelect = New DevExpress.XtraEditors.DropDownButton()
        Me.DXCheckedListModels = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.DXTabPageReport = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelReport = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupReportOptions = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelReportOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.DXComboReportPlacement = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTLPLabelReportPlacement = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPCheckBatchFitReportIncludesCorrelations = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.TLPanelPreview = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGraphCtrlAutocorrelations = New Galvator.DT.Graphing.GraphControl()
        Me.PalGraphCtrlData = New Galvator.DT.Graphing.GraphControl()
        Me.PalGraphCtrlPartialAutocorrelations = New Galvator.DT.Graphing.GraphControl()
        Me.TLPanelPreviewLabels = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelPreview = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelAutoDetectStatusMessage = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelMain.SuspendLayout()
        CType(Me.DXTabCtrlMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabCtrlMain.SuspendLayout()
        Me.DXTabPageData.SuspendLayout()
        Me.TLPanelData.SuspendLayout()
        CType(Me.DXGroupFittingOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupFittingOptions.SuspendLayout()
        Me.TLPanelFittingOptions.SuspendLayout()
        CType(Me.DXTextStartIndex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboBestFitStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextNumberOfElements.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboStartingPoint.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupDataTransformation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupDataTransformation.SuspendLayout()
        Me.TLPanelDataTransformation.SuspendLayout()
        CType(Me.DXTextNumberOfSeasons.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboDeseasonalize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckTransformDeseasonalize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboDetrend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckTransformDetrend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextShift.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboBoxCox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckTransformFunction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckTransformAutoDetect.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupDataSet.SuspendLayout()
        Me.TLPanelDataSet.SuspendLayout()
        CType(Me.DXTextTimeSeriesName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageModelsToFit.SuspendLayout()
        Me.TLPanelSeries.SuspendLayout()
        CType(Me.DXCheckedListModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageReport.SuspendLayout()
        Me.TLPanelReport.SuspendLayout()
        CType(Me.DXGroupReportOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupReportOptions.SuspendLayout()
        Me.TLPanelReportOptions.SuspendLayout()
        CType(Me.DXComboReportPlacement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckBatchFitReportIncludesCorrelations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelPreview.SuspendLayout()
        Me.TLPanelPreviewLabels.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 509)
        Me.DXPanelBottom.Size = New System.Drawing.Size(719, DEFAULT_FORECAST_LENGTH)
        Me.DXPanelBottom.TabIndex = 67
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(719, 498)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(729, 538)
        '
        'TLPanelMain
        '
        Me.TLPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelMain.ColumnCount = 2
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Controls.Add(Me.DXTabCtrlMain, 0, 0)
        Me.TLPanelMain.Controls.Add(Me.TLPanelPreview, 1, 0)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.RowCount = 1
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Size = New System.Drawing.Size(719, 498)
        Me.TLPanelMain.TabIndex = 3
        '
        'DXTabCtrlMain
        '
        Me.DXTabCtrlMain.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXTabCtrlMain.Location = New System.Drawing.Point(0, 0)
        Me.DXTabCtrlMain.Margin = New System.Windows.Forms.Padding(0)
        Me.DXTabCtrlMain.Name = "DXTabCtrlMain"
        Me.DXTabCtrlMain.SelectedTabPage = Me.DXTabPageData
        Me.DXTabCtrlMain.Size = New System.Drawing.Size(343, 498)
        Me.DXTabCtrlMain.TabIndex = 4
        Me.DXTabCtrlMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageData, Me.DXTabPageModelsToFit, Me.DXTabPageReport})
        '
        'DXTabPageData
        '
        Me.DXTabPageData.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageData.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageData.Controls.Add(Me.TLPanelData)
        Me.DXTabPageData.Name = "DXTabPageData"
        Me.DXTabPageData.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageData.Size = New System.Drawing.Size(341, 473)
        Me.DXTabPageData.Text = "Data"
        '
        'TLPanelData
        '
        Me.TLPanelData.AutoSize = True
        Me.TLPanelData.ColumnCount = 1
        Me.TLPanelData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelData.Controls.Add(Me.DXGroupFittingOptions, 0, 2)
        Me.TLPanelData.Controls.Add(Me.DXGroupDataTransformation, 0, 1)
        Me.TLPanelData.Controls.Add(Me.DXGroupDataSet, 0, 0)
        Me.TLPanelData.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelData.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelData.Name = "TLPanelData"
        Me.TLPanelData.RowCount = 3
        Me.TLPanelData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelData.Size = New System.Drawing.Size(331, 465)
        Me.TLPanelData.TabIndex = 6
        '
        'DXGroupFittingOptions
        '
        Me.DXGroupFittingOptions.AutoSize = True
        Me.DXGroupFittingOptions.Controls.Add(Me.TLPanelFittingOptions)
        Me.DXGroupFittingOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupFittingOptions.Location = New System.Drawing.Point(0, 320)
        Me.DXGroupFittingOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupFittingOptions.Name = "DXGroupFittingOptions"
        Me.DXGroupFittingOptions.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.DXGroupFittingOptions.Size = New System.Drawing.Size(331, 145)
        Me.DXGroupFittingOptions.TabIndex = 33
        Me.DXGroupFittingOptions.Text = "Options"
        '
        'TLPanelFittingOptions
        '
        Me.TLPanelFittingOptions.AutoSize = True
        Me.TLPanelFittingOptions.ColumnCount = 2
        Me.TLPanelFittingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TLPanelFittingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TLPanelFittingOptions.Controls.Add(Me.DXTextStartIndex, 1, 1)
        Me.TLPanelFittingOptions.Controls.Add(Me.PalTLPLabelStartIndex, 0, 1)
        Me.TLPanelFittingOptions.Controls.Add(Me.DXComboBestFitStatistic, 1, 3)
        Me.TLPanelFittingOptions.Controls.Add(Me.PalTLPLabelStatistic, 0, 3)
        Me.TLPanelFittingOptions.Controls.Add(Me.DXTextNumberOfElements, 1, 2)
        Me.TLPanelFittingOptions.Controls.Add(Me.PalTLPLabelNumberOfElements, 0, 2)
        Me.TLPanelFittingOptions.Controls.Add(Me.DXComboStartingPoint, 1, 0)
        Me.TLPanelFittingOptions.Controls.Add(Me.PalTLPLabelStartingPoint, 0, 0)
        Me.TLPanelFittingOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelFittingOptions.Location = New System.Drawing.Point(9, 31)
        Me.TLPanelFittingOptions.Name = "TLPanelFittingOptions"
        Me.TLPanelFittingOptions.RowCount = 4
        Me.TLPanelFittingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelFittingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelFittingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelFittingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelFittingOptions.Size = New System.Drawing.Size(313, 104)
        Me.TLPanelFittingOptions.TabIndex = 34
        '
        'DXTextStartIndex
        '
        Me.DXTextStartIndex.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextStartIndex.Location = New System.Drawing.Point(112, 29)
        Me.DXTextStartIndex.Name = "DXTextStartIndex"
        Me.DXTextStartIndex.Size = New System.Drawing.Size(198, 20)
        Me.DXTextStartIndex.TabIndex = 39
        '
        'PalTLPLabelStartIndex
        '
        Me.PalTLPLabelStartIndex.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelStartIndex.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelStartIndex.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelStartIndex.Name = "PalTLPLabelStartIndex"
        Me.PalTLPLabelStartIndex.Size = New System.Drawing.Size(55, 13)
        Me.PalTLPLabelStartIndex.TabIndex = 38
        Me.PalTLPLabelStartIndex.Text = "Start Index"
        '
        'DXComboBestFitStatistic
        '
        Me.DXComboBestFitStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboBestFitStatistic.Location = New System.Drawing.Point(112, 81)
        Me.DXComboBestFitStatistic.Name = "DXComboBestFitStatistic"
        Me.DXComboBestFitStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboBestFitStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboBestFitStatistic.Size = New System.Drawing.Size(198, 20)
        Me.DXComboBestFitStatistic.TabIndex = 45
        '
        'PalTLPLabelStatistic
        '
        Me.PalTLPLabelStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelStatistic.Location = New System.Drawing.Point(3, 84)
        Me.PalTLPLabelStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelStatistic.Name = "PalTLPLabelStatistic"
        Me.PalTLPLabelStatistic.Size = New System.Drawing.Size(53, 13)
        Me.PalTLPLabelStatistic.TabIndex = 44
        Me.PalTLPLabelStatistic.Text = "Fit St&atistic"
        '
        'DXTextNumberOfElements
        '
        Me.DXTextNumberOfElements.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextNumberOfElements.Location = New System.Drawing.Point(112, 55)
        Me.DXTextNumberOfElements.Name = "DXTextNumberOfElements"
        Me.DXTextNumberOfElements.Size = New System.Drawing.Size(198, 20)
        Me.DXTextNumberOfElements.TabIndex = 42
        '
        'PalTLPLabelNumberOfElements
        '
        Me.PalTLPLabelNumberOfElements.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelNumberOfElements.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelNumberOfElements.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelNumberOfElements.Name = "PalTLPLabelNumberOfElements"
        Me.PalTLPLabelNumberOfElements.Size = New System.Drawing.Size(96, 13)
        Me.PalTLPLabelNumberOfElements.TabIndex = 41
        Me.PalTLPLabelNumberOfElements.Text = "N&umber of Elements"
        '
        'DXComboStartingPoint
        '
        Me.DXComboStartingPoint.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboStartingPoint.Location = New System.Drawing.Point(112, 3)
        Me.DXComboStartingPoint.Name = "DXComboStartingPoint"
        Me.DXComboStartingPoint.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboStartingPoint.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboStartingPoint.Size = New System.Drawing.Size(198, 20)
        Me.DXComboStartingPoint.TabIndex = 36
        '
        'PalTLPLabelStartingPoint
        '
        Me.PalTLPLabelStartingPoint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelStartingPoint.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelStartingPoint.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelStartingPoint.Name = "PalTLPLabelStartingPoint"
        Me.PalTLPLabelStartingPoint.Size = New System.Drawing.Size(99, 13)
        Me.PalTLPLabelStartingPoint.TabIndex = 35
        Me.PalTLPLabelStartingPoint.Text = "Series' Starting Point"
        '
        'DXGroupDataTransformation
        '
        Me.DXGroupDataTransformation.AutoSize = True
        Me.DXGroupDataTransformation.Controls.Add(Me.TLPanelDataTransformation)
        Me.DXGroupDataTransformation.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupDataTransformation.Location = New System.Drawing.Point(0, 113)
        Me.DXGroupDataTransformation.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupDataTransformation.Name = "DXGroupDataTransformation"
        Me.DXGroupDataTransformation.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.DXGroupDataTransformation.Size = New System.Drawing.Size(331, 197)
        Me.DXGroupDataTransformation.TabIndex = 14
        Me.DXGroupDataTransformation.Text = "Data Transformation"
        '
        'TLPanelDataTransformation
        '
        Me.TLPanelDataTransformation.AutoSize = True
        Me.TLPanelDataTransformation.ColumnCount = 2
        Me.TLPanelDataTransformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TLPanelDataTransformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TLPanelDataTransformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelDataTransformation.Controls.Add(Me.DXTextNumberOfSeasons, 1, 5)
        Me.TLPanelDataTransformation.Controls.Add(Me.PalTLPLabelNumberOfSeasons, 0, 5)
        Me.TLPanelDataTransformation.Controls.Add(Me.DXComboDeseasonalize, 1, 4)
        Me.TLPanelDataTransformation.Controls.Add(Me.PalTLPCheckTransformDeseasonalize, 0, 4)
        Me.TLPanelDataTransformation.Controls.Add(Me.DXComboDetrend, 1, 3)
        Me.TLPanelDataTransformation.Controls.Add(Me.PalTLPCheckTransformDetrend, 0, 3)
        Me.TLPanelDataTransformation.Controls.Add(Me.DXTextShift, 1, 2)
        Me.TLPanelDataTransformation.Controls.Add(Me.PalTLPLabelShift, 0, 2)
        Me.TLPanelDataTransformation.Controls.Add(Me.DXComboBoxCox, 1, 1)
        Me.TLPanelDataTransformation.Controls.Add(Me.PalTLPCheckTransformFunction, 0, 1)
        Me.TLPanelDataTransformation.Controls.Add(Me.DXButtonAutoDetect, 1, 0)
        Me.TLPanelDataTransformation.Controls.Add(Me.PalTLPCheckTransformAutoDetect, 0, 0)
        Me.TLPanelDataTransformation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelDataTransformation.Location = New System.Drawing.Point(9, 31)
        Me.TLPanelDataTransformation.Name = "TLPanelDataTransformation"
        Me.TLPanelDataTransformation.RowCount = 6
        Me.TLPanelDataTransformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataTransformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataTransformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataTransformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataTransformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataTransformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataTransformation.Size = New System.Drawing.Size(313, 156)
        Me.TLPanelDataTransformation.TabIndex = 15
        '
        'DXTextNumberOfSeasons
        '
        Me.DXTextNumberOfSeasons.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextNumberOfSeasons.Location = New System.Drawing.Point(112, 133)
        Me.DXTextNumberOfSeasons.Name = "DXTextNumberOfSeasons"
        Me.DXTextNumberOfSeasons.Size = New System.Drawing.Size(198, 20)
        Me.DXTextNumberOfSeasons.TabIndex = 31
        '
        'PalTLPLabelNumberOfSeasons
        '
        Me.PalTLPLabelNumberOfSeasons.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelNumberOfSeasons.Location = New System.Drawing.Point(25, 136)
        Me.PalTLPLabelNumberOfSeasons.Margin = New System.Windows.Forms.Padding(25, 6, 3, 3)
        Me.PalTLPLabelNumberOfSeasons.Name = "PalTLPLabelNumberOfSeasons"
        Me.PalTLPLabelNumberOfSeasons.Size = New System.Drawing.Size(30, 13)
        Me.PalTLPLabelNumberOfSeasons.TabIndex = 30
        Me.PalTLPLabelNumberOfSeasons.Text = "Period"
        '
        'DXComboDeseasonalize
        '
        Me.DXComboDeseasonalize.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboDeseasonalize.Location = New System.Drawing.Point(112, 107)
        Me.DXComboDeseasonalize.Name = "DXComboDeseasonalize"
        Me.DXComboDeseasonalize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboDeseasonalize.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboDeseasonalize.Size = New System.Drawing.Size(198, 20)
        Me.DXComboDeseasonalize.TabIndex = 28
        '
        'PalTLPCheckTransformDeseasonalize
        '
        Me.PalTLPCheckTransformDeseasonalize.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckTransformDeseasonalize.Location = New System.Drawing.Point(3, 108)
        Me.PalTLPCheckTransformDeseasonalize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTransformDeseasonalize.Name = "PalTLPCheckTransformDeseasonalize"
        Me.PalTLPCheckTransformDeseasonalize.Properties.AutoWidth = True
        Me.PalTLPCheckTransformDeseasonalize.Properties.Caption = "Deseasonalize"
        Me.PalTLPCheckTransformDeseasonalize.Size = New System.Drawing.Size(103, 20)
        Me.PalTLPCheckTransformDeseasonalize.TabIndex = 27
        '
        'DXComboDetrend
        '
        Me.DXComboDetrend.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboDetrend.Location = New System.Drawing.Point(112, 81)
        Me.DXComboDetrend.Name = "DXComboDetrend"
        Me.DXComboDetrend.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboDetrend.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboDetrend.Size = New System.Drawing.Size(198, 20)
        Me.DXComboDetrend.TabIndex = 25
        '
        'PalTLPCheckTransformDetrend
        '
        Me.PalTLPCheckTransformDetrend.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckTransformDetrend.Location = New System.Drawing.Point(3, 82)
        Me.PalTLPCheckTransformDetrend.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTransformDetrend.Name = "PalTLPCheckTransformDetrend"
        Me.PalTLPCheckTransformDetrend.Properties.AutoWidth = True
        Me.PalTLPCheckTransformDetrend.Properties.Caption = "Detrend"
        Me.PalTLPCheckTransformDetrend.Size = New System.Drawing.Size(103, 20)
        Me.PalTLPCheckTransformDetrend.TabIndex = DEFAULT_FORECAST_LENGTH
        '
        'DXTextShift
        '
        Me.DXTextShift.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextShift.Location = New System.Drawing.Point(112, 55)
        Me.DXTextShift.Name = "DXTextShift"
        Me.DXTextShift.Size = New System.Drawing.Size(198, 20)
        Me.DXTextShift.TabIndex = 22
        '
        'PalTLPLabelShift
        '
        Me.PalTLPLabelShift.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelShift.Location = New System.Drawing.Point(25, 58)
        Me.PalTLPLabelShift.Margin = New System.Windows.Forms.Padding(25, 6, 3, 3)
        Me.PalTLPLabelShift.Name = "PalTLPLabelShift"
        Me.PalTLPLabelShift.Size = New System.Drawing.Size(22, 13)
        Me.PalTLPLabelShift.TabIndex = 21
        Me.PalTLPLabelShift.Text = "Shift"
        '
        'DXComboBoxCox
        '
        Me.DXComboBoxCox.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboBoxCox.Location = New System.Drawing.Point(112, 29)
        Me.DXComboBoxCox.Name = "DXComboBoxCox"
        Me.DXComboBoxCox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboBoxCox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboBoxCox.Size = New System.Drawing.Size(198, 20)
        Me.DXComboBoxCox.TabIndex = 19
        '
        'PalTLPCheckTransformFunction
        '
        Me.PalTLPCheckTransformFunction.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckTransformFunction.Location = New System.Drawing.Point(3, 30)
        Me.PalTLPCheckTransformFunction.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTransformFunction.Name = "PalTLPCheckTransformFunction"
        Me.PalTLPCheckTransformFunction.Properties.AutoWidth = True
        Me.PalTLPCheckTransformFunction.Properties.Caption = "Function"
        Me.PalTLPCheckTransformFunction.Size = New System.Drawing.Size(103, 20)
        Me.PalTLPCheckTransformFunction.TabIndex = 18
        '
        'DXButtonAutoDetect
        '
        Me.DXButtonAutoDetect.AutoSize = True
        Me.DXButtonAutoDetect.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonAutoDetect.Location = New System.Drawing.Point(245, 3)
        Me.DXButtonAutoDetect.Name = "DXButtonAutoDetect"
        Me.DXButtonAutoDetect.Size = New System.Drawing.Size(65, 20)
        Me.DXButtonAutoDetect.TabIndex = 17
        Me.DXButtonAutoDetect.Text = "Auto Detect"
        '
        'PalTLPCheckTransformAutoDetect
        '
        Me.PalTLPCheckTransformAutoDetect.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckTransformAutoDetect.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckTransformAutoDetect.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTransformAutoDetect.Name = "PalTLPCheckTransformAutoDetect"
        Me.PalTLPCheckTransformAutoDetect.Properties.AutoWidth = True
        Me.PalTLPCheckTransformAutoDetect.Properties.Caption = "Automatic"
        Me.PalTLPCheckTransformAutoDetect.Size = New System.Drawing.Size(103, 20)
        Me.PalTLPCheckTransformAutoDetect.TabIndex = 16
        '
        'DXGroupDataSet
        '
        Me.DXGroupDataSet.AutoSize = True
        Me.DXGroupDataSet.Controls.Add(Me.TLPanelDataSet)
        Me.DXGroupDataSet.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupDataSet.Location = New System.Drawing.Point(0, 10)
        Me.DXGroupDataSet.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupDataSet.Name = "DXGroupDataSet"
        Me.DXGroupDataSet.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.DXGroupDataSet.Size = New System.Drawing.Size(331, 93)
        Me.DXGroupDataSet.TabIndex = 7
        Me.DXGroupDataSet.Text = "Data Set"
        '
        'TLPanelDataSet
        '
        Me.TLPanelDataSet.AutoSize = True
        Me.TLPanelDataSet.ColumnCount = 2
        Me.TLPanelDataSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TLPanelDataSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TLPanelDataSet.Controls.Add(Me.ExcelTextInputDataRange, 1, 1)
        Me.TLPanelDataSet.Controls.Add(Me.PalTLPLabelInputDataRange, 0, 1)
        Me.TLPanelDataSet.Controls.Add(Me.DXTextTimeSeriesName, 1, 0)
        Me.TLPanelDataSet.Controls.Add(Me.PalTLPLabelTimeSeriesName, 0, 0)
        Me.TLPanelDataSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelDataSet.Location = New System.Drawing.Point(9, 31)
        Me.TLPanelDataSet.Name = "TLPanelDataSet"
        Me.TLPanelDataSet.RowCount = 2
        Me.TLPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelDataSet.Size = New System.Drawing.Size(313, 52)
        Me.TLPanelDataSet.TabIndex = 8
        '
        'ExcelTextInputDataRange
        '
        Me.ExcelTextInputDataRange.ButtonToolTip = ""
        Me.ExcelTextInputDataRange.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextInputDataRange.Location = New System.Drawing.Point(112, 29)
        Me.ExcelTextInputDataRange.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextInputDataRange.Name = "ExcelTextInputDataRange"
        Me.ExcelTextInputDataRange.Size = New System.Drawing.Size(198, 20)
        Me.ExcelTextInputDataRange.TabIndex = 13
        Me.ExcelTextInputDataRange.TextEditingAllowed = True
        Me.ExcelTextInputDataRange.TextEditToolTip = ""
        '
        'PalTLPLabelInputDataRange
        '
        Me.PalTLPLabelInputDataRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelInputDataRange.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelInputDataRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelInputDataRange.Name = "PalTLPLabelInputDataRange"
        Me.PalTLPLabelInputDataRange.Size = New System.Drawing.Size(31, 13)
        Me.PalTLPLabelInputDataRange.TabIndex = 12
        Me.PalTLPLabelInputDataRange.Text = "Range"
        '
        'DXTextTimeSeriesName
        '
        Me.DXTextTimeSeriesName.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextTimeSeriesName.Location = New System.Drawing.Point(112, 3)
        Me.DXTextTimeSeriesName.Name = "DXTextTimeSeriesName"
        Me.DXTextTimeSeriesName.Size = New System.Drawing.Size(198, 20)
        Me.DXTextTimeSeriesName.TabIndex = 10
        '
        'PalTLPLabelTimeSeriesName
        '
        Me.PalTLPLabelTimeSeriesName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelTimeSeriesName.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelTimeSeriesName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelTimeSeriesName.Name = "PalTLPLabelTimeSeriesName"
        Me.PalTLPLabelTimeSeriesName.Size = New System.Drawing.Size(27, 13)
        Me.PalTLPLabelTimeSeriesName.TabIndex = 9
        Me.PalTLPLabelTimeSeriesName.Text = "Name"
        '
        'DXTabPageModelsToFit
        '
        Me.DXTabPageModelsToFit.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageModelsToFit.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageModelsToFit.Controls.Add(Me.TLPanelSeries)
        Me.DXTabPageModelsToFit.Name = "DXTabPageModelsToFit"
        Me.DXTabPageModelsToFit.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageModelsToFit.Size = New System.Drawing.Size(341, 466)
        Me.DXTabPageModelsToFit.Text = "Models to Fit"
        '
        'TLPanelSeries
        '
        Me.TLPanelSeries.ColumnCount = 2
        Me.TLPanelSeries.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelSeries.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelSeries.Controls.Add(Me.DXDropButtonSelect, 1, 1)
        Me.TLPanelSeries.Controls.Add(Me.DXCheckedListModels, 0, 0)
        Me.TLPanelSeries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelSeries.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelSeries.Name = "TLPanelSeries"
        Me.TLPanelSeries.RowCount = 2
        Me.TLPanelSeries.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelSeries.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelSeries.Size = New System.Drawing.Size(331, 456)
        Me.TLPanelSeries.TabIndex = 48
        '
        'DXDropButtonSelect
        '
        Me.DXDropButtonSelect.AutoSize = True
        Me.DXDropButtonSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXDropButtonSelect.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.DXDropButtonSelect.Location = New System.Drawing.Point(272, 433)
        Me.DXDropButtonSelect.Name = "DXDropButtonSelect"
        Me.DXDropButtonSelect.Size = New System.Drawing.Size(56, 20)
        Me.DXDropButtonSelect.TabIndex = MAXIMUM_NUMBER_OF_AUTOCORRELATIONS
        Me.DXDropButtonSelect.Text = "S&elect"
        '
        'DXCheckedListModels
        '
        Me.DXCheckedListModels.CheckOnClick = True
        Me.TLPanelSeries.SetColumnSpan(Me.DXCheckedListModels, 2)
        Me.DXCheckedListModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckedListModels.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckedListModels.Name = "DXCheckedListModels"
        Me.DXCheckedListModels.Size = New System.Drawing.Size(325, 424)
        Me.DXCheckedListModels.TabIndex = 49
        '
        'DXTabPageReport
        '
        Me.DXTabPageReport.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageReport.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageReport.Controls.Add(Me.TLPanelReport)
        Me.DXTabPageReport.Name = "DXTabPageReport"
        Me.DXTabPageReport.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageReport.Size = New System.Drawing.Size(341, 466)
        Me.DXTabPageReport.Text = "Report"
        '
        'TLPanelReport
        '
        Me.TLPanelReport.AutoSize = True
        Me.TLPanelReport.ColumnCount = 1
        Me.TLPanelReport.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.5!))
        Me.TLPanelReport.Controls.Add(Me.DXGroupReportOptions, 0, 0)
        Me.TLPanelReport.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelReport.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelReport.Name = "TLPanelReport"
        Me.TLPanelReport.RowCount = 1
        Me.TLPanelReport.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelReport.Size = New System.Drawing.Size(331, 155)
        Me.TLPanelReport.TabIndex = 52
        '
        'DXGroupReportOptions
        '
        Me.DXGroupReportOptions.AutoSize = True
        Me.DXGroupReportOptions.Controls.Add(Me.TLPanelReportOptions)
        Me.DXGroupReportOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupReportOptions.Location = New System.Drawing.Point(0, 10)
        Me.DXGroupReportOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupReportOptions.Name = "DXGroupReportOptions"
        Me.DXGroupReportOptions.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.DXGroupReportOptions.Size = New System.Drawing.Size(331, 145)
        Me.DXGroupReportOptions.TabIndex = 53
        Me.DXGroupReportOptions.Text = "Options"
        '
        'TLPanelReportOptions
        '
        Me.TLPanelReportOptions.AutoSize = True
        Me.TLPanelReportOptions.ColumnCount = 1
        Me.TLPanelReportOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelReportOptions.Controls.Add(Me.DXComboReportPlacement, 0, 3)
        Me.TLPanelReportOptions.Controls.Add(Me.PalTLPLabelReportPlacement, 0, 2)
        Me.TLPanelReportOptions.Controls.Add(Me.PalTLPCheckBatchFitReportIncludesCorrelations, 0, 1)
        Me.TLPanelReportOptions.Controls.Add(Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets, 0, 0)
        Me.TLPanelReportOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelReportOptions.Location = New System.Drawing.Point(9, 31)
        Me.TLPanelReportOptions.Name = "TLPanelReportOptions"
        Me.TLPanelReportOptions.RowCount = 4
        Me.TLPanelReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelReportOptions.Size = New System.Drawing.Size(313, 104)
        Me.TLPanelReportOptions.TabIndex = 54
        '
        'DXComboReportPlacement
        '
        Me.DXComboReportPlacement.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboReportPlacement.Location = New System.Drawing.Point(21, 81)
        Me.DXComboReportPlacement.Margin = New System.Windows.Forms.Padding(21, 3, 3, 3)
        Me.DXComboReportPlacement.Name = "DXComboReportPlacement"
        Me.DXComboReportPlacement.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboReportPlacement.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboReportPlacement.Size = New System.Drawing.Size(289, 20)
        Me.DXComboReportPlacement.TabIndex = 58
        '
        'PalTLPLabelReportPlacement
        '
        Me.PalTLPLabelReportPlacement.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelReportPlacement.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelReportPlacement.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelReportPlacement.Name = "PalTLPLabelReportPlacement"
        Me.PalTLPLabelReportPlacement.Size = New System.Drawing.Size(80, 13)
        Me.PalTLPLabelReportPlacement.TabIndex = 57
        Me.PalTLPLabelReportPlacement.Text = "Summary Report"
        '
        'PalTLPCheckBatchFitReportIncludesCorrelations
        '
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.Location = New System.Drawing.Point(3, 30)
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.Name = "PalTLPCheckBatchFitReportIncludesCorrelations"
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.Properties.Caption = "Include C&orrelations"
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.Size = New System.Drawing.Size(307, 20)
        Me.PalTLPCheckBatchFitReportIncludesCorrelations.TabIndex = 56
        '
        'PalTLPCheckBatchFitReportIncludesDetailWorksheets
        '
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Name = "PalTLPCheckBatchFitReportIncludesDetailWorksheets"
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Properties.Caption = "Include Detailed Report &Worksheet for Each Fit"
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Size = New System.Drawing.Size(307, 20)
        Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.TabIndex = 55
        '
        'TLPanelPreview
        '
        Me.TLPanelPreview.ColumnCount = 2
        Me.TLPanelPreview.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelPreview.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelPreview.Controls.Add(Me.PalGraphCtrlAutocorrelations, 0, 2)
        Me.TLPanelPreview.Controls.Add(Me.PalGraphCtrlData, 0, 1)
        Me.TLPanelPreview.Controls.Add(Me.PalGraphCtrlPartialAutocorrelations, 1, 2)
        Me.TLPanelPreview.Controls.Add(Me.TLPanelPreviewLabels, 0, 0)
        Me.TLPanelPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelPreview.Location = New System.Drawing.Point(343, 0)
        Me.TLPanelPreview.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelPreview.Name = "TLPanelPreview"
        Me.TLPanelPreview.RowCount = 3
        Me.TLPanelPreview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TLPanelPreview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelPreview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelPreview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelPreview.Size = New System.Drawing.Size(376, 498)
        Me.TLPanelPreview.TabIndex = 60
        '
        'PalGraphCtrlAutocorrelations
        '
        Me.PalGraphCtrlAutocorrelations.AllowDrop = True
        Me.PalGraphCtrlAutocorrelations.BackColor = System.Drawing.Color.White
        Me.PalGraphCtrlAutocorrelations.ChartInExcelEnabled = False
        Me.PalGraphCtrlAutocorrelations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGraphCtrlAutocorrelations.Graph = Nothing
        Me.PalGraphCtrlAutocorrelations.HelpFilePath = ""
        Me.PalGraphCtrlAutocorrelations.InfoPanelEnabled = True
        Me.PalGraphCtrlAutocorrelations.InfoPanelRememberView = True
        Me.PalGraphCtrlAutocorrelations.Location = New System.Drawing.Point(6, 307)
        Me.PalGraphCtrlAutocorrelations.Margin = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.PalGraphCtrlAutocorrelations.Name = "PalGraphCtrlAutocorrelations"
        Me.PalGraphCtrlAutocorrelations.Redraw = True
        Me.PalGraphCtrlAutocorrelations.RightClickEnabled = True
        Me.PalGraphCtrlAutocorrelations.Size = New System.Drawing.Size(182, 191)
        Me.PalGraphCtrlAutocorrelations.TabIndex = 65
        Me.PalGraphCtrlAutocorrelations.TabStop = False
        '
        'PalGraphCtrlData
        '
        Me.PalGraphCtrlData.AllowDrop = True
        Me.PalGraphCtrlData.BackColor = System.Drawing.Color.White
        Me.PalGraphCtrlData.ChartInExcelEnabled = False
        Me.TLPanelPreview.SetColumnSpan(Me.PalGraphCtrlData, 2)
        Me.PalGraphCtrlData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGraphCtrlData.Graph = Nothing
        Me.PalGraphCtrlData.HelpFilePath = ""
        Me.PalGraphCtrlData.InfoPanelEnabled = True
        Me.PalGraphCtrlData.InfoPanelRememberView = True
        Me.PalGraphCtrlData.Location = New System.Drawing.Point(6, 22)
        Me.PalGraphCtrlData.Margin = New System.Windows.Forms.Padding(6, 0, 0, 6)
        Me.PalGraphCtrlData.Name = "PalGraphCtrlData"
        Me.PalGraphCtrlData.Redraw = True
        Me.PalGraphCtrlData.RightClickEnabled = True
        Me.PalGraphCtrlData.Size = New System.Drawing.Size(370, 279)
        Me.PalGraphCtrlData.TabIndex = 64
        Me.PalGraphCtrlData.TabStop = False
        '
        'PalGraphCtrlPartialAutocorrelations
        '
        Me.PalGraphCtrlPartialAutocorrelations.AllowDrop = True
        Me.PalGraphCtrlPartialAutocorrelations.BackColor = System.Drawing.Color.White
        Me.PalGraphCtrlPartialAutocorrelations.ChartInExcelEnabled = False
        Me.PalGraphCtrlPartialAutocorrelations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGraphCtrlPartialAutocorrelations.Graph = Nothing
        Me.PalGraphCtrlPartialAutocorrelations.HelpFilePath = ""
        Me.PalGraphCtrlPartialAutocorrelations.InfoPanelEnabled = True
        Me.PalGraphCtrlPartialAutocorrelations.InfoPanelRememberView = True
        Me.PalGraphCtrlPartialAutocorrelations.Location = New System.Drawing.Point(194, 307)
        Me.PalGraphCtrlPartialAutocorrelations.Margin = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.PalGraphCtrlPartialAutocorrelations.Name = "PalGraphCtrlPartialAutocorrelations"
        Me.PalGraphCtrlPartialAutocorrelations.Redraw = True
        Me.PalGraphCtrlPartialAutocorrelations.RightClickEnabled = True
        Me.PalGraphCtrlPartialAutocorrelations.Size = New System.Drawing.Size(182, 191)
        Me.PalGraphCtrlPartialAutocorrelations.TabIndex = 66
        Me.PalGraphCtrlPartialAutocorrelations.TabStop = False
        '
        'TLPanelPreviewLabels
        '
        Me.TLPanelPreviewLabels.ColumnCount = 2
        Me.TLPanelPreview.SetColumnSpan(Me.TLPanelPreviewLabels, 2)
        Me.TLPanelPreviewLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelPreviewLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelPreviewLabels.Controls.Add(Me.PalTLPLabelPreview, 0, 0)
        Me.TLPanelPreviewLabels.Controls.Add(Me.PalTLPLabelAutoDetectStatusMessage, 1, 0)
        Me.TLPanelPreviewLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelPreviewLabels.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelPreviewLabels.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelPreviewLabels.Name = "TLPanelPreviewLabels"
        Me.TLPanelPreviewLabels.RowCount = 1
        Me.TLPanelPreviewLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelPreviewLabels.Size = New System.Drawing.Size(376, 22)
        Me.TLPanelPreviewLabels.TabIndex = 61
        '
        'PalTLPLabelPreview
        '
        Me.PalTLPLabelPreview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelPreview.Location = New System.Drawing.Point(8, 5)
        Me.PalTLPLabelPreview.Margin = New System.Windows.Forms.Padding(8, 5, 3, 3)
        Me.PalTLPLabelPreview.Name = "PalTLPLabelPreview"
        Me.PalTLPLabelPreview.Size = New System.Drawing.Size(38, 13)
        Me.PalTLPLabelPreview.TabIndex = 62
        Me.PalTLPLabelPreview.Text = "Preview"
        '
        'PalTLPLabelAutoDetectStatusMessage
        '
        Me.PalTLPLabelAutoDetectStatusMessage.Appearance.ForeColor = System.Drawing.Color.Red
        Me.PalTLPLabelAutoDetectStatusMessage.Appearance.Options.UseForeColor = True
        Me.PalTLPLabelAutoDetectStatusMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelAutoDetectStatusMessage.Dock = System.Windows.Forms.DockStyle.Right
        Me.PalTLPLabelAutoDetectStatusMessage.Location = New System.Drawing.Point(353, 5)
        Me.PalTLPLabelAutoDetectStatusMessage.Margin = New System.Windows.Forms.Padding(6, 5, 3, 3)
        Me.PalTLPLabelAutoDetectStatusMessage.MinimumSize = New System.Drawing.Size(20, 0)
        Me.PalTLPLabelAutoDetectStatusMessage.Name = "PalTLPLabelAutoDetectStatusMessage"
        Me.PalTLPLabelAutoDetectStatusMessage.Size = New System.Drawing.Size(20, 13)
        Me.PalTLPLabelAutoDetectStatusMessage.TabIndex = 63
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(DEFAULT_FORECAST_LENGTH, DEFAULT_FORECAST_LENGTH)
        Me.DXDropDownButtonSettings.TabIndex = 69
        '
        'TSFittingSetupDialog
        '
        Me.AcceptButton = Nothing
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(729, 538)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(363, 536)
        Me.Name = "TSFittingSetupDialog"
        Me.Text = "Fitting Setup Dialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelMain.ResumeLayout(False)
        CType(Me.DXTabCtrlMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabCtrlMain.ResumeLayout(False)
        Me.DXTabPageData.ResumeLayout(False)
        Me.DXTabPageData.PerformLayout()
        Me.TLPanelData.ResumeLayout(False)
        Me.TLPanelData.PerformLayout()
        CType(Me.DXGroupFittingOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupFittingOptions.ResumeLayout(False)
        Me.DXGroupFittingOptions.PerformLayout()
        Me.TLPanelFittingOptions.ResumeLayout(False)
        Me.TLPanelFittingOptions.PerformLayout()
        CType(Me.DXTextStartIndex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboBestFitStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextNumberOfElements.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboStartingPoint.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupDataTransformation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDataTransformation.ResumeLayout(False)
        Me.DXGroupDataTransformation.PerformLayout()
        Me.TLPanelDataTransformation.ResumeLayout(False)
        Me.TLPanelDataTransformation.PerformLayout()
        CType(Me.DXTextNumberOfSeasons.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboDeseasonalize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckTransformDeseasonalize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboDetrend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckTransformDetrend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextShift.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboBoxCox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckTransformFunction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckTransformAutoDetect.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDataSet.ResumeLayout(False)
        Me.DXGroupDataSet.PerformLayout()
        Me.TLPanelDataSet.ResumeLayout(False)
        Me.TLPanelDataSet.PerformLayout()
        CType(Me.DXTextTimeSeriesName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageModelsToFit.ResumeLayout(False)
        Me.TLPanelSeries.ResumeLayout(False)
        Me.TLPanelSeries.PerformLayout()
        CType(Me.DXCheckedListModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageReport.ResumeLayout(False)
        Me.DXTabPageReport.PerformLayout()
        Me.TLPanelReport.ResumeLayout(False)
        Me.TLPanelReport.PerformLayout()
        CType(Me.DXGroupReportOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupReportOptions.ResumeLayout(False)
        Me.DXGroupReportOptions.PerformLayout()
        Me.TLPanelReportOptions.ResumeLayout(False)
        Me.TLPanelReportOptions.PerformLayout()
        CType(Me.DXComboReportPlacement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckBatchFitReportIncludesCorrelations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckBatchFitReportIncludesDetailWorksheets.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelPreview.ResumeLayout(False)
        Me.TLPanelPreviewLabels.ResumeLayout(False)
        Me.TLPanelPreviewLabels.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
