Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.MainUI

Partial Public Class FitDefinitionDialog
    Inherits GalvatorDialog
    Implements IFitDefinitionDialog

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DXTabCtrl = New DevExpress.XtraTab.XtraTabControl()
        Me.DXTabPageData = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanelData = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupDataType = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelRadioGroup = New System.Windows.Forms.TableLayoutPanel()
        Me.PalRadioGroupDataType = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.PalGroupDataSet = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelDataSet = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelRange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelName = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckValuesAreDates = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.ExcelTextRange = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.PalGroupFilter = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextFilterStdDeviation = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelFilterStdDeviation = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextFilterMaximum = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalEnumComboFilterType = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTextFilterMinimum = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelFilterMaximum = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelFilterMinimum = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelFilterType = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTabPageDistribution = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridPredefinedDistributions = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewPredefinedDistributions = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXGridColumnCheck = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXRepItemCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.DXGridColumnName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXRepItemText = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.DXGridColumnDistribution = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXPanelEstimatedParameters = New DevExpress.XtraEditors.PanelControl()
        Me.DXLabelDistributionListWarning = New DevExpress.XtraEditors.LabelControl()
        Me.DXDropButtonSelect = New DevExpress.XtraEditors.DropDownButton()
        Me.DXCheckedListSelectedFits = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupAdvancedOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelAdvancedOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckFixedParameters = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckSuppressQuestionableFits = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXButtonSpecifyFixedParameters = New DevExpress.XtraEditors.SimpleButton()
        Me.PalGroupUpperLimit = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelUpperLimit = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckUpperLimitUnsure = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckUpperLimitUnknownBound = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckUpperLimitFixed = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckUpperLimitOpen = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextUpperLimitValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalGroupLowerLimit = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelLowerLimit = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckLowerLimitUnsure = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckLowerLimitUnknownBound = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckLowerLimitFixed = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckLowerLimitOpen = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextLowerLimitValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TLPanelFittingMethod = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelFittingMethod = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalEnumComboFittingMethod = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.DXTabPageBootstrap = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelBootstrap = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelBootstrapWarning = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelBootstrapNumResamples = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelBootstrapConfidenceLevel = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextBootstrapNumResamples = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextBootstrapConfidenceLevel = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckRunParametricBootstrap = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXTabPageChiSqBinning = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelChiSqBinning = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupChiSqEqualIntervalOptions = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelEqualIntervalBinningOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckChiSqExtendLastBin = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckChiSqExtendFirstBin = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckChiSqAutoBoundaryLimits = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelChiSqMinimumLimit = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelChiSqMaximumLimit = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextChiSqMaximumLimit = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextChiSqMinimumLimit = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXGroupChiSqBinArrangement = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelBinArrangement = New System.Windows.Forms.TableLayoutPanel()
        Me.PalRadioGroupChiSqBinArrangement = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.PalTLPLabelChiSqNumBins = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalComboChiSqNumBins = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXGridChiSqCustomBins = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewChiSqCustomBins = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXGridColumnChiSqBinIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXGridColumnChiSqBinBoundary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEditBinLimit = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.DXGridColumnChiSqBinDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXTabPageResults = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelResults = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupBatchFitReportOptions = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelBatchFitReportOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckBatchFitReportInNewWorkbook = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckBatchFitIncludeCorrelations = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXGroupBatchFitReportStyle = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelBatchFitReportStyle = New System.Windows.Forms.TableLayoutPanel()
        Me.PalRadioGroupBatchFitReportStyle = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.PalGroupBestFitSelection = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelBestFitSelection = New System.Windows.Forms.TableLayoutPanel()
        Me.PalRadioGroupBestFitStatistic = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXTabCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabCtrl.SuspendLayout()
        Me.DXTabPageData.SuspendLayout()
        Me.TableLayoutPanelData.SuspendLayout()
        CType(Me.DXGroupDataType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupDataType.SuspendLayout()
        Me.TLPanelRadioGroup.SuspendLayout()
        CType(Me.PalRadioGroupDataType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDataSet.SuspendLayout()
        Me.TableLayoutPanelDataSet.SuspendLayout()
        CType(Me.PalTextName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckValuesAreDates.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFilter.SuspendLayout()
        Me.TableLayoutPanelFilter.SuspendLayout()
        CType(Me.PalTextFilterStdDeviation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextFilterMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboFilterType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextFilterMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageDistribution.SuspendLayout()
        CType(Me.DXGridPredefinedDistributions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewPredefinedDistributions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXRepItemCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXRepItemText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelEstimatedParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelEstimatedParameters.SuspendLayout()
        CType(Me.DXCheckedListSelectedFits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.PalGroupAdvancedOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupAdvancedOptions.SuspendLayout()
        Me.TLPanelAdvancedOptions.SuspendLayout()
        CType(Me.PalTLPCheckFixedParameters.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckSuppressQuestionableFits.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupUpperLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupUpperLimit.SuspendLayout()
        Me.TLPanelUpperLimit.SuspendLayout()
        CType(Me.DXCheckUpperLimitUnsure.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckUpperLimitUnknownBound.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckUpperLimitFixed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckUpperLimitOpen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextUpperLimitValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupLowerLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLowerLimit.SuspendLayout()
        Me.TLPanelLowerLimit.SuspendLayout()
        CType(Me.DXCheckLowerLimitUnsure.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckLowerLimitUnknownBound.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckLowerLimitFixed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckLowerLimitOpen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextLowerLimitValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelFittingMethod.SuspendLayout()
        CType(Me.PalEnumComboFittingMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageBootstrap.SuspendLayout()
        Me.TLPanelBootstrap.SuspendLayout()
        CType(Me.PalTextBootstrapNumResamples.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextBootstrapConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckRunParametricBootstrap.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageChiSqBinning.SuspendLayout()
        Me.TLPanelChiSqBinning.SuspendLayout()
        CType(Me.DXGroupChiSqEqualIntervalOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupChiSqEqualIntervalOptions.SuspendLayout()
        Me.TLPanelEqualIntervalBinningOptions.SuspendLayout()
        CType(Me.PalTLPCheckChiSqExtendLastBin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckChiSqExtendFirstBin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckChiSqAutoBoundaryLimits.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextChiSqMaximumLimit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextChiSqMinimumLimit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupChiSqBinArrangement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupChiSqBinArrangement.SuspendLayout()
        Me.TLPanelBinArrangement.SuspendLayout()
        CType(Me.PalRadioGroupChiSqBinArrangement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboChiSqNumBins.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridChiSqCustomBins, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewChiSqCustomBins, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEditBinLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageResults.SuspendLayout()
        Me.TLPanelResults.SuspendLayout()
        CType(Me.DXGroupBatchFitReportOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupBatchFitReportOptions.SuspendLayout()
        Me.TLPanelBatchFitReportOptions.SuspendLayout()
        CType(Me.PalTLPCheckBatchFitReportInNewWorkbook.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckBatchFitIncludeCorrelations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupBatchFitReportStyle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupBatchFitReportStyle.SuspendLayout()
        Me.TLPanelBatchFitReportStyle.SuspendLayout()
        CType(Me.PalRadioGroupBatchFitReportStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupBestFitSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupBestFitSelection.SuspendLayout()
        Me.TLPanelBestFitSelection.SuspendLayout()
        CType(Me.PalRadioGroupBestFitStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 463)
        Me.DXPanelBottom.Size = New System.Drawing.Size(393, 24)
        Me.DXPanelBottom.TabIndex = 116
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        Me.DXPanelMain.Controls.Add(Me.DXTabCtrl)
        Me.DXPanelMain.Size = New System.Drawing.Size(393, 453)
        Me.DXPanelRoot.Size = New System.Drawing.Size(403, 492)
        Me.DXTabCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTabCtrl.Location = New System.Drawing.Point(0, 0)
        Me.DXTabCtrl.Name = "DXTabCtrl"
        Me.DXTabCtrl.SelectedTabPage = Me.DXTabPageData
        Me.DXTabCtrl.Size = New System.Drawing.Size(393, 453)
        Me.DXTabCtrl.TabIndex = 3
        Me.DXTabCtrl.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageData, Me.DXTabPageDistribution, Me.DXTabPageBootstrap, Me.DXTabPageChiSqBinning, Me.DXTabPageResults})
        Me.DXTabPageData.Controls.Add(Me.TableLayoutPanelData)
        Me.DXTabPageData.Name = "DXTabPageData"
        Me.DXTabPageData.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageData.Size = New System.Drawing.Size(391, 428)
        Me.DXTabPageData.Text = "&Data"
        Me.TableLayoutPanelData.AutoSize = True
        Me.TableLayoutPanelData.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelData.ColumnCount = 1
        Me.TableLayoutPanelData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelData.Controls.Add(Me.DXGroupDataType, 0, 1)
        Me.TableLayoutPanelData.Controls.Add(Me.PalGroupDataSet, 0, 0)
        Me.TableLayoutPanelData.Controls.Add(Me.PalGroupFilter, 0, 2)
        Me.TableLayoutPanelData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelData.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanelData.Name = "TableLayoutPanelData"
        Me.TableLayoutPanelData.RowCount = 3
        Me.TableLayoutPanelData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelData.Size = New System.Drawing.Size(381, 418)
        Me.TableLayoutPanelData.TabIndex = 5
        Me.DXGroupDataType.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.DXGroupDataType.Appearance.Options.UseBackColor = True
        Me.DXGroupDataType.AutoSize = True
        Me.DXGroupDataType.Controls.Add(Me.TLPanelRadioGroup)
        Me.DXGroupDataType.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupDataType.Location = New System.Drawing.Point(0, 129)
        Me.DXGroupDataType.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXGroupDataType.Name = "DXGroupDataType"
        Me.DXGroupDataType.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.DXGroupDataType.Size = New System.Drawing.Size(381, 177)
        Me.DXGroupDataType.TabIndex = 14
        Me.DXGroupDataType.Text = "Data Type"
        Me.TLPanelRadioGroup.AutoSize = True
        Me.TLPanelRadioGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelRadioGroup.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelRadioGroup.ColumnCount = 1
        Me.TLPanelRadioGroup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 753.0!))
        Me.TLPanelRadioGroup.Controls.Add(Me.PalRadioGroupDataType, 0, 0)
        Me.TLPanelRadioGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelRadioGroup.Location = New System.Drawing.Point(7, 23)
        Me.TLPanelRadioGroup.Name = "TLPanelRadioGroup"
        Me.TLPanelRadioGroup.RowCount = 1
        Me.TLPanelRadioGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelRadioGroup.Size = New System.Drawing.Size(372, 152)
        Me.TLPanelRadioGroup.TabIndex = 15
        Me.PalRadioGroupDataType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupDataType.Location = New System.Drawing.Point(0, 2)
        Me.PalRadioGroupDataType.Margin = New System.Windows.Forms.Padding(0, 2, 3, 0)
        Me.PalRadioGroupDataType.Name = "PalRadioGroupDataType"
        Me.PalRadioGroupDataType.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupDataType.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupDataType.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupDataType.Properties.Columns = 1
        Me.PalRadioGroupDataType.Size = New System.Drawing.Size(750, 150)
        Me.PalRadioGroupDataType.TabIndex = 16
        Me.PalGroupDataSet.AutoSize = True
        Me.PalGroupDataSet.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupDataSet.Controls.Add(Me.TableLayoutPanelDataSet)
        Me.PalGroupDataSet.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupDataSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupDataSet.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupDataSet.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.PalGroupDataSet.Name = "PalGroupDataSet"
        Me.PalGroupDataSet.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupDataSet.Size = New System.Drawing.Size(381, 114)
        Me.PalGroupDataSet.TabIndex = 6
        Me.PalGroupDataSet.Text = "Data Set"
        Me.TableLayoutPanelDataSet.AutoSize = True
        Me.TableLayoutPanelDataSet.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelDataSet.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelDataSet.ColumnCount = 2
        Me.TableLayoutPanelDataSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.TableLayoutPanelDataSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelDataSet.Controls.Add(Me.PalTLPLabelRange, 0, 1)
        Me.TableLayoutPanelDataSet.Controls.Add(Me.PalTLPLabelName, 0, 0)
        Me.TableLayoutPanelDataSet.Controls.Add(Me.PalTextName, 1, 0)
        Me.TableLayoutPanelDataSet.Controls.Add(Me.PalTLPCheckValuesAreDates, 1, 4)
        Me.TableLayoutPanelDataSet.Controls.Add(Me.ExcelTextRange, 1, 1)
        Me.TableLayoutPanelDataSet.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelDataSet.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelDataSet.Name = "TableLayoutPanelDataSet"
        Me.TableLayoutPanelDataSet.RowCount = 5
        Me.TableLayoutPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelDataSet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelDataSet.Size = New System.Drawing.Size(363, 79)
        Me.TableLayoutPanelDataSet.TabIndex = 7
        Me.PalTLPLabelRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelRange.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRange.Name = "PalTLPLabelRange"
        Me.PalTLPLabelRange.Size = New System.Drawing.Size(31, 13)
        Me.PalTLPLabelRange.TabIndex = 11
        Me.PalTLPLabelRange.Text = "Ran&ge"
        Me.PalTLPLabelName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelName.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelName.Name = "PalTLPLabelName"
        Me.PalTLPLabelName.Size = New System.Drawing.Size(27, 13)
        Me.PalTLPLabelName.TabIndex = 8
        Me.PalTLPLabelName.Text = "&Name"
        Me.PalTextName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextName.Location = New System.Drawing.Point(129, 3)
        Me.PalTextName.Name = "PalTextName"
        Me.PalTextName.Size = New System.Drawing.Size(231, 20)
        Me.PalTextName.TabIndex = 9
        Me.PalTLPCheckValuesAreDates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckValuesAreDates.Location = New System.Drawing.Point(129, 56)
        Me.PalTLPCheckValuesAreDates.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckValuesAreDates.Name = "PalTLPCheckValuesAreDates"
        Me.PalTLPCheckValuesAreDates.Properties.Caption = "&Values are Dates"
        Me.PalTLPCheckValuesAreDates.Size = New System.Drawing.Size(231, 20)
        Me.PalTLPCheckValuesAreDates.TabIndex = 13
        Me.ExcelTextRange.ButtonToolTip = ""
        Me.ExcelTextRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcelTextRange.Location = New System.Drawing.Point(129, 29)
        Me.ExcelTextRange.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextRange.Name = "ExcelTextRange"
        Me.ExcelTextRange.Size = New System.Drawing.Size(231, 20)
        Me.ExcelTextRange.TabIndex = 12
        Me.ExcelTextRange.TextEditingAllowed = True
        Me.ExcelTextRange.TextEditToolTip = ""
        Me.PalGroupFilter.AutoSize = True
        Me.PalGroupFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFilter.Controls.Add(Me.TableLayoutPanelFilter)
        Me.PalGroupFilter.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFilter.Location = New System.Drawing.Point(0, 316)
        Me.PalGroupFilter.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupFilter.Name = "PalGroupFilter"
        Me.PalGroupFilter.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupFilter.Size = New System.Drawing.Size(381, 139)
        Me.PalGroupFilter.TabIndex = 17
        Me.PalGroupFilter.Text = "Filter"
        Me.TableLayoutPanelFilter.AutoSize = True
        Me.TableLayoutPanelFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelFilter.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelFilter.ColumnCount = 3
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 166.0!))
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextFilterStdDeviation, 1, 5)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTLPLabelFilterStdDeviation, 0, 5)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextFilterMaximum, 1, 2)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalEnumComboFilterType, 1, 0)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextFilterMinimum, 1, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTLPLabelFilterMaximum, 0, 2)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTLPLabelFilterMinimum, 0, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTLPLabelFilterType, 0, 0)
        Me.TableLayoutPanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelFilter.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelFilter.Name = "TableLayoutPanelFilter"
        Me.TableLayoutPanelFilter.RowCount = 6
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.Size = New System.Drawing.Size(363, 104)
        Me.TableLayoutPanelFilter.TabIndex = 18
        Me.PalTextFilterStdDeviation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextFilterStdDeviation.Location = New System.Drawing.Point(129, 81)
        Me.PalTextFilterStdDeviation.Name = "PalTextFilterStdDeviation"
        Me.PalTextFilterStdDeviation.Size = New System.Drawing.Size(65, 20)
        Me.PalTextFilterStdDeviation.TabIndex = 29
        Me.PalTLPLabelFilterStdDeviation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelFilterStdDeviation.Location = New System.Drawing.Point(3, 84)
        Me.PalTLPLabelFilterStdDeviation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFilterStdDeviation.Name = "PalTLPLabelFilterStdDeviation"
        Me.PalTLPLabelFilterStdDeviation.Size = New System.Drawing.Size(64, 13)
        Me.PalTLPLabelFilterStdDeviation.TabIndex = 28
        Me.PalTLPLabelFilterStdDeviation.Text = "&Std Deviation"
        Me.PalTextFilterMaximum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextFilterMaximum.Location = New System.Drawing.Point(129, 55)
        Me.PalTextFilterMaximum.Name = "PalTextFilterMaximum"
        Me.PalTextFilterMaximum.Size = New System.Drawing.Size(65, 20)
        Me.PalTextFilterMaximum.TabIndex = 26
        Me.TableLayoutPanelFilter.SetColumnSpan(Me.PalEnumComboFilterType, 2)
        Me.PalEnumComboFilterType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboFilterType.Location = New System.Drawing.Point(129, 3)
        Me.PalEnumComboFilterType.Name = "PalEnumComboFilterType"
        Me.PalEnumComboFilterType.Properties.AutoComplete = False
        Me.PalEnumComboFilterType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboFilterType.SelectedEnum = Integer.MinValue
        Me.PalEnumComboFilterType.Size = New System.Drawing.Size(231, 20)
        Me.PalEnumComboFilterType.TabIndex = 20
        Me.PalTextFilterMinimum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextFilterMinimum.Location = New System.Drawing.Point(129, 29)
        Me.PalTextFilterMinimum.Name = "PalTextFilterMinimum"
        Me.PalTextFilterMinimum.Size = New System.Drawing.Size(65, 20)
        Me.PalTextFilterMinimum.TabIndex = 23
        Me.PalTLPLabelFilterMaximum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelFilterMaximum.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelFilterMaximum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFilterMaximum.Name = "PalTLPLabelFilterMaximum"
        Me.PalTLPLabelFilterMaximum.Size = New System.Drawing.Size(44, 13)
        Me.PalTLPLabelFilterMaximum.TabIndex = 25
        Me.PalTLPLabelFilterMaximum.Text = "Ma&ximum"
        Me.PalTLPLabelFilterMinimum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelFilterMinimum.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelFilterMinimum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFilterMinimum.Name = "PalTLPLabelFilterMinimum"
        Me.PalTLPLabelFilterMinimum.Size = New System.Drawing.Size(40, 13)
        Me.PalTLPLabelFilterMinimum.TabIndex = 22
        Me.PalTLPLabelFilterMinimum.Text = "&Minimum"
        Me.PalTLPLabelFilterType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelFilterType.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelFilterType.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFilterType.Name = "PalTLPLabelFilterType"
        Me.PalTLPLabelFilterType.Size = New System.Drawing.Size(24, 13)
        Me.PalTLPLabelFilterType.TabIndex = 19
        Me.PalTLPLabelFilterType.Text = "&Type"
        Me.DXTabPageDistribution.Controls.Add(Me.DXGridPredefinedDistributions)
        Me.DXTabPageDistribution.Controls.Add(Me.DXPanelEstimatedParameters)
        Me.DXTabPageDistribution.Controls.Add(Me.TLPanelFittingMethod)
        Me.DXTabPageDistribution.Name = "DXTabPageDistribution"
        Me.DXTabPageDistribution.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageDistribution.Size = New System.Drawing.Size(772, 467)
        Me.DXTabPageDistribution.Text = "D&istributions"
        Me.DXGridPredefinedDistributions.Location = New System.Drawing.Point(166, 179)
        Me.DXGridPredefinedDistributions.MainView = Me.DXGridViewPredefinedDistributions
        Me.DXGridPredefinedDistributions.Name = "DXGridPredefinedDistributions"
        Me.DXGridPredefinedDistributions.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DXRepItemCheck, Me.DXRepItemText})
        Me.DXGridPredefinedDistributions.Size = New System.Drawing.Size(188, 248)
        Me.DXGridPredefinedDistributions.TabIndex = 62
        Me.DXGridPredefinedDistributions.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewPredefinedDistributions})
        Me.DXGridViewPredefinedDistributions.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DXGridColumnCheck, Me.DXGridColumnName, Me.DXGridColumnDistribution})
        Me.DXGridViewPredefinedDistributions.GridControl = Me.DXGridPredefinedDistributions
        Me.DXGridViewPredefinedDistributions.Name = "DXGridViewPredefinedDistributions"
        Me.DXGridViewPredefinedDistributions.OptionsCustomization.AllowFilter = False
        Me.DXGridViewPredefinedDistributions.OptionsCustomization.AllowGroup = False
        Me.DXGridViewPredefinedDistributions.OptionsCustomization.AllowSort = False
        Me.DXGridViewPredefinedDistributions.OptionsMenu.EnableColumnMenu = False
        Me.DXGridViewPredefinedDistributions.OptionsNavigation.EnterMoveNextColumn = True
        Me.DXGridViewPredefinedDistributions.OptionsView.ShowGroupPanel = False
        Me.DXGridViewPredefinedDistributions.OptionsView.ShowIndicator = False
        Me.DXGridColumnCheck.Caption = " "
        Me.DXGridColumnCheck.ColumnEdit = Me.DXRepItemCheck
        Me.DXGridColumnCheck.FieldName = "Enabled"
        Me.DXGridColumnCheck.Name = "DXGridColumnCheck"
        Me.DXGridColumnCheck.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnCheck.OptionsColumn.AllowMove = False
        Me.DXGridColumnCheck.OptionsColumn.AllowShowHide = False
        Me.DXGridColumnCheck.OptionsColumn.AllowSize = False
        Me.DXGridColumnCheck.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnCheck.UnboundType = DevExpress.Data.UnboundColumnType.[Boolean]
        Me.DXGridColumnCheck.Visible = True
        Me.DXGridColumnCheck.VisibleIndex = 0
        Me.DXGridColumnCheck.Width = 35
        Me.DXRepItemCheck.AutoHeight = False
        Me.DXRepItemCheck.Name = "DXRepItemCheck"
        Me.DXGridColumnName.Caption = "Name"
        Me.DXGridColumnName.ColumnEdit = Me.DXRepItemText
        Me.DXGridColumnName.FieldName = "Name"
        Me.DXGridColumnName.Name = "DXGridColumnName"
        Me.DXGridColumnName.OptionsColumn.AllowMove = False
        Me.DXGridColumnName.OptionsColumn.AllowShowHide = False
        Me.DXGridColumnName.OptionsColumn.AllowSize = False
        Me.DXGridColumnName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnName.Visible = True
        Me.DXGridColumnName.VisibleIndex = 1
        Me.DXRepItemText.AutoHeight = False
        Me.DXRepItemText.Name = "DXRepItemText"
        Me.DXGridColumnDistribution.Caption = "Distribution"
        Me.DXGridColumnDistribution.ColumnEdit = Me.DXRepItemText
        Me.DXGridColumnDistribution.FieldName = "DistributionFunction"
        Me.DXGridColumnDistribution.Name = "DXGridColumnDistribution"
        Me.DXGridColumnDistribution.OptionsColumn.AllowIncrementalSearch = False
        Me.DXGridColumnDistribution.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnDistribution.OptionsColumn.AllowMove = False
        Me.DXGridColumnDistribution.OptionsColumn.AllowShowHide = False
        Me.DXGridColumnDistribution.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnDistribution.Visible = True
        Me.DXGridColumnDistribution.VisibleIndex = 2
        Me.DXGridColumnDistribution.Width = 196
        Me.DXPanelEstimatedParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXPanelEstimatedParameters.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelEstimatedParameters.Controls.Add(Me.DXLabelDistributionListWarning)
        Me.DXPanelEstimatedParameters.Controls.Add(Me.DXDropButtonSelect)
        Me.DXPanelEstimatedParameters.Controls.Add(Me.DXCheckedListSelectedFits)
        Me.DXPanelEstimatedParameters.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelEstimatedParameters.Location = New System.Drawing.Point(6, 43)
        Me.DXPanelEstimatedParameters.Name = "DXPanelEstimatedParameters"
        Me.DXPanelEstimatedParameters.Size = New System.Drawing.Size(372, 376)
        Me.DXPanelEstimatedParameters.TabIndex = 36
        Me.DXLabelDistributionListWarning.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DXLabelDistributionListWarning.Location = New System.Drawing.Point(226, 349)
        Me.DXLabelDistributionListWarning.Name = "DXLabelDistributionListWarning"
        Me.DXLabelDistributionListWarning.Size = New System.Drawing.Size(50, 23)
        Me.DXLabelDistributionListWarning.TabIndex = 60
        Me.DXDropButtonSelect.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropButtonSelect.Location = New System.Drawing.Point(281, 349)
        Me.DXDropButtonSelect.Name = "DXDropButtonSelect"
        Me.DXDropButtonSelect.Size = New System.Drawing.Size(90, 23)
        Me.DXDropButtonSelect.TabIndex = 61
        Me.DXDropButtonSelect.Text = "S&elect"
        Me.DXCheckedListSelectedFits.CheckOnClick = True
        Me.DXCheckedListSelectedFits.Location = New System.Drawing.Point(226, 0)
        Me.DXCheckedListSelectedFits.Name = "DXCheckedListSelectedFits"
        Me.DXCheckedListSelectedFits.Size = New System.Drawing.Size(145, 343)
        Me.DXCheckedListSelectedFits.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.DXCheckedListSelectedFits.TabIndex = 37
        Me.TLPanelOuter.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.PalGroupAdvancedOptions, 0, 2)
        Me.TLPanelOuter.Controls.Add(Me.PalGroupUpperLimit, 0, 1)
        Me.TLPanelOuter.Controls.Add(Me.PalGroupLowerLimit, 0, 0)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Left
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 3
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(220, 376)
        Me.TLPanelOuter.TabIndex = 38
        Me.PalGroupAdvancedOptions.AutoSize = True
        Me.PalGroupAdvancedOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupAdvancedOptions.Controls.Add(Me.TLPanelAdvancedOptions)
        Me.PalGroupAdvancedOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupAdvancedOptions.Location = New System.Drawing.Point(0, 298)
        Me.PalGroupAdvancedOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupAdvancedOptions.Name = "PalGroupAdvancedOptions"
        Me.PalGroupAdvancedOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupAdvancedOptions.Size = New System.Drawing.Size(220, 78)
        Me.PalGroupAdvancedOptions.TabIndex = 55
        Me.PalGroupAdvancedOptions.Text = "Advanced Options"
        Me.TLPanelAdvancedOptions.AutoSize = True
        Me.TLPanelAdvancedOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelAdvancedOptions.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelAdvancedOptions.ColumnCount = 2
        Me.TLPanelAdvancedOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.TLPanelAdvancedOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelAdvancedOptions.Controls.Add(Me.PalTLPCheckFixedParameters, 0, 0)
        Me.TLPanelAdvancedOptions.Controls.Add(Me.PalTLPCheckSuppressQuestionableFits, 0, 1)
        Me.TLPanelAdvancedOptions.Controls.Add(Me.DXButtonSpecifyFixedParameters, 1, 0)
        Me.TLPanelAdvancedOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelAdvancedOptions.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelAdvancedOptions.Name = "TLPanelAdvancedOptions"
        Me.TLPanelAdvancedOptions.RowCount = 2
        Me.TLPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelAdvancedOptions.Size = New System.Drawing.Size(202, 43)
        Me.TLPanelAdvancedOptions.TabIndex = 56
        Me.PalTLPCheckFixedParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckFixedParameters.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckFixedParameters.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckFixedParameters.Name = "PalTLPCheckFixedParameters"
        Me.PalTLPCheckFixedParameters.Properties.Caption = "Fixed P&arameters"
        Me.PalTLPCheckFixedParameters.Size = New System.Drawing.Size(119, 21)
        Me.PalTLPCheckFixedParameters.TabIndex = 57
        Me.TLPanelAdvancedOptions.SetColumnSpan(Me.PalTLPCheckSuppressQuestionableFits, 2)
        Me.PalTLPCheckSuppressQuestionableFits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckSuppressQuestionableFits.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPCheckSuppressQuestionableFits.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckSuppressQuestionableFits.Name = "PalTLPCheckSuppressQuestionableFits"
        Me.PalTLPCheckSuppressQuestionableFits.Properties.Caption = "Suppress &Questionable Fits"
        Me.PalTLPCheckSuppressQuestionableFits.Size = New System.Drawing.Size(196, 20)
        Me.PalTLPCheckSuppressQuestionableFits.TabIndex = 59
        Me.DXButtonSpecifyFixedParameters.AutoSize = True
        Me.DXButtonSpecifyFixedParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonSpecifyFixedParameters.Location = New System.Drawing.Point(128, 3)
        Me.DXButtonSpecifyFixedParameters.Name = "DXButtonSpecifyFixedParameters"
        Me.DXButtonSpecifyFixedParameters.Size = New System.Drawing.Size(71, 22)
        Me.DXButtonSpecifyFixedParameters.TabIndex = 58
        Me.DXButtonSpecifyFixedParameters.Text = "Specify..."
        Me.PalGroupUpperLimit.AutoSize = True
        Me.PalGroupUpperLimit.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupUpperLimit.Controls.Add(Me.TLPanelUpperLimit)
        Me.PalGroupUpperLimit.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupUpperLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupUpperLimit.Location = New System.Drawing.Point(0, 149)
        Me.PalGroupUpperLimit.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupUpperLimit.Name = "PalGroupUpperLimit"
        Me.PalGroupUpperLimit.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupUpperLimit.Size = New System.Drawing.Size(220, 139)
        Me.PalGroupUpperLimit.TabIndex = 47
        Me.PalGroupUpperLimit.Text = "Upper Limit"
        Me.TLPanelUpperLimit.AutoSize = True
        Me.TLPanelUpperLimit.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelUpperLimit.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelUpperLimit.ColumnCount = 2
        Me.TLPanelUpperLimit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 111.0!))
        Me.TLPanelUpperLimit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelUpperLimit.Controls.Add(Me.DXCheckUpperLimitUnsure, 0, 3)
        Me.TLPanelUpperLimit.Controls.Add(Me.DXCheckUpperLimitUnknownBound, 0, 1)
        Me.TLPanelUpperLimit.Controls.Add(Me.DXCheckUpperLimitFixed, 0, 0)
        Me.TLPanelUpperLimit.Controls.Add(Me.DXCheckUpperLimitOpen, 0, 2)
        Me.TLPanelUpperLimit.Controls.Add(Me.PalTextUpperLimitValue, 1, 0)
        Me.TLPanelUpperLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelUpperLimit.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelUpperLimit.Name = "TLPanelUpperLimit"
        Me.TLPanelUpperLimit.RowCount = 4
        Me.TLPanelUpperLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelUpperLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelUpperLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelUpperLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelUpperLimit.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelUpperLimit.Size = New System.Drawing.Size(202, 104)
        Me.TLPanelUpperLimit.TabIndex = 48
        Me.TLPanelUpperLimit.SetColumnSpan(Me.DXCheckUpperLimitUnsure, 2)
        Me.DXCheckUpperLimitUnsure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckUpperLimitUnsure.Location = New System.Drawing.Point(3, 81)
        Me.DXCheckUpperLimitUnsure.Name = "DXCheckUpperLimitUnsure"
        Me.DXCheckUpperLimitUnsure.Properties.Caption = "U&nsure"
        Me.DXCheckUpperLimitUnsure.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckUpperLimitUnsure.Properties.RadioGroupIndex = 1
        Me.DXCheckUpperLimitUnsure.Size = New System.Drawing.Size(196, 20)
        Me.DXCheckUpperLimitUnsure.TabIndex = 54
        Me.DXCheckUpperLimitUnsure.TabStop = False
        Me.TLPanelUpperLimit.SetColumnSpan(Me.DXCheckUpperLimitUnknownBound, 2)
        Me.DXCheckUpperLimitUnknownBound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckUpperLimitUnknownBound.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckUpperLimitUnknownBound.Name = "DXCheckUpperLimitUnknownBound"
        Me.DXCheckUpperLimitUnknownBound.Properties.Caption = "Bounded, But Un&known"
        Me.DXCheckUpperLimitUnknownBound.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckUpperLimitUnknownBound.Properties.RadioGroupIndex = 1
        Me.DXCheckUpperLimitUnknownBound.Size = New System.Drawing.Size(196, 20)
        Me.DXCheckUpperLimitUnknownBound.TabIndex = 52
        Me.DXCheckUpperLimitUnknownBound.TabStop = False
        Me.DXCheckUpperLimitFixed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckUpperLimitFixed.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckUpperLimitFixed.Name = "DXCheckUpperLimitFixed"
        Me.DXCheckUpperLimitFixed.Properties.Caption = "Fi&xed Bound"
        Me.DXCheckUpperLimitFixed.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckUpperLimitFixed.Properties.RadioGroupIndex = 1
        Me.DXCheckUpperLimitFixed.Size = New System.Drawing.Size(105, 20)
        Me.DXCheckUpperLimitFixed.TabIndex = 49
        Me.DXCheckUpperLimitFixed.TabStop = False
        Me.TLPanelUpperLimit.SetColumnSpan(Me.DXCheckUpperLimitOpen, 2)
        Me.DXCheckUpperLimitOpen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckUpperLimitOpen.Location = New System.Drawing.Point(3, 55)
        Me.DXCheckUpperLimitOpen.Name = "DXCheckUpperLimitOpen"
        Me.DXCheckUpperLimitOpen.Properties.Caption = "O&pen (Extends to +Infinity)"
        Me.DXCheckUpperLimitOpen.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckUpperLimitOpen.Properties.RadioGroupIndex = 1
        Me.DXCheckUpperLimitOpen.Size = New System.Drawing.Size(196, 20)
        Me.DXCheckUpperLimitOpen.TabIndex = 53
        Me.DXCheckUpperLimitOpen.TabStop = False
        Me.PalTextUpperLimitValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextUpperLimitValue.Location = New System.Drawing.Point(114, 3)
        Me.PalTextUpperLimitValue.Name = "PalTextUpperLimitValue"
        Me.PalTextUpperLimitValue.Size = New System.Drawing.Size(85, 20)
        Me.PalTextUpperLimitValue.TabIndex = 50
        Me.PalGroupLowerLimit.AutoSize = True
        Me.PalGroupLowerLimit.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupLowerLimit.Controls.Add(Me.TLPanelLowerLimit)
        Me.PalGroupLowerLimit.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLowerLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupLowerLimit.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupLowerLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupLowerLimit.Name = "PalGroupLowerLimit"
        Me.PalGroupLowerLimit.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupLowerLimit.Size = New System.Drawing.Size(220, 139)
        Me.PalGroupLowerLimit.TabIndex = 39
        Me.PalGroupLowerLimit.Text = "Lower Limit"
        Me.TLPanelLowerLimit.AutoSize = True
        Me.TLPanelLowerLimit.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelLowerLimit.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelLowerLimit.ColumnCount = 2
        Me.TLPanelLowerLimit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.TLPanelLowerLimit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelLowerLimit.Controls.Add(Me.DXCheckLowerLimitUnsure, 0, 3)
        Me.TLPanelLowerLimit.Controls.Add(Me.DXCheckLowerLimitUnknownBound, 0, 1)
        Me.TLPanelLowerLimit.Controls.Add(Me.DXCheckLowerLimitFixed, 0, 0)
        Me.TLPanelLowerLimit.Controls.Add(Me.DXCheckLowerLimitOpen, 0, 2)
        Me.TLPanelLowerLimit.Controls.Add(Me.PalTextLowerLimitValue, 1, 0)
        Me.TLPanelLowerLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelLowerLimit.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelLowerLimit.Name = "TLPanelLowerLimit"
        Me.TLPanelLowerLimit.RowCount = 4
        Me.TLPanelLowerLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLowerLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLowerLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLowerLimit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLowerLimit.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelLowerLimit.Size = New System.Drawing.Size(202, 104)
        Me.TLPanelLowerLimit.TabIndex = 40
        Me.TLPanelLowerLimit.SetColumnSpan(Me.DXCheckLowerLimitUnsure, 2)
        Me.DXCheckLowerLimitUnsure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckLowerLimitUnsure.Location = New System.Drawing.Point(3, 81)
        Me.DXCheckLowerLimitUnsure.Name = "DXCheckLowerLimitUnsure"
        Me.DXCheckLowerLimitUnsure.Properties.Caption = "&Unsure"
        Me.DXCheckLowerLimitUnsure.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckLowerLimitUnsure.Properties.RadioGroupIndex = 0
        Me.DXCheckLowerLimitUnsure.Size = New System.Drawing.Size(196, 20)
        Me.DXCheckLowerLimitUnsure.TabIndex = 46
        Me.DXCheckLowerLimitUnsure.TabStop = False
        Me.TLPanelLowerLimit.SetColumnSpan(Me.DXCheckLowerLimitUnknownBound, 2)
        Me.DXCheckLowerLimitUnknownBound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckLowerLimitUnknownBound.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckLowerLimitUnknownBound.Name = "DXCheckLowerLimitUnknownBound"
        Me.DXCheckLowerLimitUnknownBound.Properties.Caption = "Bounded, Bu&t Unknown"
        Me.DXCheckLowerLimitUnknownBound.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckLowerLimitUnknownBound.Properties.RadioGroupIndex = 0
        Me.DXCheckLowerLimitUnknownBound.Size = New System.Drawing.Size(196, 20)
        Me.DXCheckLowerLimitUnknownBound.TabIndex = 44
        Me.DXCheckLowerLimitUnknownBound.TabStop = False
        Me.DXCheckLowerLimitFixed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckLowerLimitFixed.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckLowerLimitFixed.Name = "DXCheckLowerLimitFixed"
        Me.DXCheckLowerLimitFixed.Properties.Caption = "&Fixed Bound"
        Me.DXCheckLowerLimitFixed.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckLowerLimitFixed.Properties.RadioGroupIndex = 0
        Me.DXCheckLowerLimitFixed.Size = New System.Drawing.Size(108, 20)
        Me.DXCheckLowerLimitFixed.TabIndex = 41
        Me.DXCheckLowerLimitFixed.TabStop = False
        Me.TLPanelLowerLimit.SetColumnSpan(Me.DXCheckLowerLimitOpen, 2)
        Me.DXCheckLowerLimitOpen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckLowerLimitOpen.Location = New System.Drawing.Point(3, 55)
        Me.DXCheckLowerLimitOpen.Name = "DXCheckLowerLimitOpen"
        Me.DXCheckLowerLimitOpen.Properties.Caption = "&Open (Extends to -Infinity)"
        Me.DXCheckLowerLimitOpen.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.DXCheckLowerLimitOpen.Properties.RadioGroupIndex = 0
        Me.DXCheckLowerLimitOpen.Size = New System.Drawing.Size(196, 20)
        Me.DXCheckLowerLimitOpen.TabIndex = 45
        Me.DXCheckLowerLimitOpen.TabStop = False
        Me.PalTextLowerLimitValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextLowerLimitValue.Location = New System.Drawing.Point(117, 3)
        Me.PalTextLowerLimitValue.Name = "PalTextLowerLimitValue"
        Me.PalTextLowerLimitValue.Size = New System.Drawing.Size(82, 20)
        Me.PalTextLowerLimitValue.TabIndex = 42
        Me.TLPanelFittingMethod.AutoSize = True
        Me.TLPanelFittingMethod.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelFittingMethod.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelFittingMethod.ColumnCount = 2
        Me.TLPanelFittingMethod.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.TLPanelFittingMethod.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelFittingMethod.Controls.Add(Me.PalTLPLabelFittingMethod, 0, 0)
        Me.TLPanelFittingMethod.Controls.Add(Me.PalEnumComboFittingMethod, 1, 0)
        Me.TLPanelFittingMethod.Location = New System.Drawing.Point(6, 11)
        Me.TLPanelFittingMethod.Name = "TLPanelFittingMethod"
        Me.TLPanelFittingMethod.RowCount = 1
        Me.TLPanelFittingMethod.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelFittingMethod.Size = New System.Drawing.Size(375, 26)
        Me.TLPanelFittingMethod.TabIndex = 32
        Me.PalTLPLabelFittingMethod.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelFittingMethod.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelFittingMethod.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFittingMethod.Name = "PalTLPLabelFittingMethod"
        Me.PalTLPLabelFittingMethod.Size = New System.Drawing.Size(69, 13)
        Me.PalTLPLabelFittingMethod.TabIndex = 33
        Me.PalTLPLabelFittingMethod.Text = "Fitting &Method"
        Me.PalEnumComboFittingMethod.Location = New System.Drawing.Point(129, 3)
        Me.PalEnumComboFittingMethod.Name = "PalEnumComboFittingMethod"
        Me.PalEnumComboFittingMethod.Properties.AutoComplete = False
        Me.PalEnumComboFittingMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboFittingMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboFittingMethod.SelectedEnum = Integer.MinValue
        Me.PalEnumComboFittingMethod.Size = New System.Drawing.Size(243, 20)
        Me.PalEnumComboFittingMethod.TabIndex = 34
        Me.DXTabPageBootstrap.Controls.Add(Me.TLPanelBootstrap)
        Me.DXTabPageBootstrap.Name = "DXTabPageBootstrap"
        Me.DXTabPageBootstrap.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageBootstrap.Size = New System.Drawing.Size(772, 467)
        Me.DXTabPageBootstrap.Text = "&Bootstrap"
        Me.TLPanelBootstrap.AutoSize = True
        Me.TLPanelBootstrap.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBootstrap.ColumnCount = 5
        Me.TLPanelBootstrap.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TLPanelBootstrap.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelBootstrap.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.TLPanelBootstrap.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBootstrap.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TLPanelBootstrap.Controls.Add(Me.PalTLPLabelBootstrapWarning, 3, 0)
        Me.TLPanelBootstrap.Controls.Add(Me.PalTLPLabelBootstrapNumResamples, 1, 2)
        Me.TLPanelBootstrap.Controls.Add(Me.PalTLPLabelBootstrapConfidenceLevel, 1, 3)
        Me.TLPanelBootstrap.Controls.Add(Me.PalTextBootstrapNumResamples, 2, 2)
        Me.TLPanelBootstrap.Controls.Add(Me.PalTextBootstrapConfidenceLevel, 2, 3)
        Me.TLPanelBootstrap.Controls.Add(Me.PalTLPCheckRunParametricBootstrap, 0, 0)
        Me.TLPanelBootstrap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelBootstrap.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelBootstrap.Name = "TLPanelBootstrap"
        Me.TLPanelBootstrap.RowCount = 5
        Me.TLPanelBootstrap.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBootstrap.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TLPanelBootstrap.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBootstrap.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBootstrap.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TLPanelBootstrap.Size = New System.Drawing.Size(762, 457)
        Me.TLPanelBootstrap.TabIndex = 69
        Me.PalTLPLabelBootstrapWarning.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelBootstrapWarning.Location = New System.Drawing.Point(733, 6)
        Me.PalTLPLabelBootstrapWarning.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelBootstrapWarning.Name = "PalTLPLabelBootstrapWarning"
        Me.PalTLPLabelBootstrapWarning.Size = New System.Drawing.Size(26, 23)
        Me.PalTLPLabelBootstrapWarning.TabIndex = 71
        Me.PalTLPLabelBootstrapNumResamples.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelBootstrapNumResamples.Location = New System.Drawing.Point(31, 47)
        Me.PalTLPLabelBootstrapNumResamples.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelBootstrapNumResamples.Name = "PalTLPLabelBootstrapNumResamples"
        Me.PalTLPLabelBootstrapNumResamples.Size = New System.Drawing.Size(104, 13)
        Me.PalTLPLabelBootstrapNumResamples.TabIndex = 72
        Me.PalTLPLabelBootstrapNumResamples.Text = "&Number of Resamples"
        Me.PalTLPLabelBootstrapConfidenceLevel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelBootstrapConfidenceLevel.Location = New System.Drawing.Point(31, 73)
        Me.PalTLPLabelBootstrapConfidenceLevel.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelBootstrapConfidenceLevel.Name = "PalTLPLabelBootstrapConfidenceLevel"
        Me.PalTLPLabelBootstrapConfidenceLevel.Size = New System.Drawing.Size(135, 13)
        Me.PalTLPLabelBootstrapConfidenceLevel.TabIndex = 75
        Me.PalTLPLabelBootstrapConfidenceLevel.Text = "&Parameter Confidence Level"
        Me.PalTextBootstrapNumResamples.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextBootstrapNumResamples.Location = New System.Drawing.Point(172, 44)
        Me.PalTextBootstrapNumResamples.Name = "PalTextBootstrapNumResamples"
        Me.PalTextBootstrapNumResamples.Size = New System.Drawing.Size(72, 20)
        Me.PalTextBootstrapNumResamples.TabIndex = 73
        Me.PalTextBootstrapConfidenceLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextBootstrapConfidenceLevel.Location = New System.Drawing.Point(172, 70)
        Me.PalTextBootstrapConfidenceLevel.Name = "PalTextBootstrapConfidenceLevel"
        Me.PalTextBootstrapConfidenceLevel.Size = New System.Drawing.Size(72, 20)
        Me.PalTextBootstrapConfidenceLevel.TabIndex = 76
        Me.TLPanelBootstrap.SetColumnSpan(Me.PalTLPCheckRunParametricBootstrap, 4)
        Me.PalTLPCheckRunParametricBootstrap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckRunParametricBootstrap.Location = New System.Drawing.Point(3, 10)
        Me.PalTLPCheckRunParametricBootstrap.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.PalTLPCheckRunParametricBootstrap.Name = "PalTLPCheckRunParametricBootstrap"
        Me.PalTLPCheckRunParametricBootstrap.Properties.Caption = "R&un Parametric Bootstrap"
        Me.PalTLPCheckRunParametricBootstrap.Size = New System.Drawing.Size(724, 20)
        Me.PalTLPCheckRunParametricBootstrap.TabIndex = 70
        Me.DXTabPageChiSqBinning.Controls.Add(Me.TLPanelChiSqBinning)
        Me.DXTabPageChiSqBinning.Name = "DXTabPageChiSqBinning"
        Me.DXTabPageChiSqBinning.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageChiSqBinning.Size = New System.Drawing.Size(772, 467)
        Me.DXTabPageChiSqBinning.Text = "&Chi-Sq Binning"
        Me.TLPanelChiSqBinning.AutoSize = True
        Me.TLPanelChiSqBinning.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelChiSqBinning.ColumnCount = 1
        Me.TLPanelChiSqBinning.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelChiSqBinning.Controls.Add(Me.DXGroupChiSqEqualIntervalOptions, 0, 1)
        Me.TLPanelChiSqBinning.Controls.Add(Me.DXGroupChiSqBinArrangement, 0, 0)
        Me.TLPanelChiSqBinning.Controls.Add(Me.DXGridChiSqCustomBins, 0, 2)
        Me.TLPanelChiSqBinning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelChiSqBinning.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelChiSqBinning.Name = "TLPanelChiSqBinning"
        Me.TLPanelChiSqBinning.RowCount = 3
        Me.TLPanelChiSqBinning.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelChiSqBinning.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelChiSqBinning.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelChiSqBinning.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelChiSqBinning.Size = New System.Drawing.Size(762, 457)
        Me.TLPanelChiSqBinning.TabIndex = 79
        Me.DXGroupChiSqEqualIntervalOptions.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.DXGroupChiSqEqualIntervalOptions.Appearance.Options.UseBackColor = True
        Me.DXGroupChiSqEqualIntervalOptions.AutoSize = True
        Me.DXGroupChiSqEqualIntervalOptions.Controls.Add(Me.TLPanelEqualIntervalBinningOptions)
        Me.DXGroupChiSqEqualIntervalOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupChiSqEqualIntervalOptions.Location = New System.Drawing.Point(0, 129)
        Me.DXGroupChiSqEqualIntervalOptions.Margin = New System.Windows.Forms.Padding(0, 5, 0, 10)
        Me.DXGroupChiSqEqualIntervalOptions.Name = "DXGroupChiSqEqualIntervalOptions"
        Me.DXGroupChiSqEqualIntervalOptions.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.DXGroupChiSqEqualIntervalOptions.Size = New System.Drawing.Size(762, 158)
        Me.DXGroupChiSqEqualIntervalOptions.TabIndex = 86
        Me.DXGroupChiSqEqualIntervalOptions.Text = "Equal Interval Binning Options"
        Me.TLPanelEqualIntervalBinningOptions.AutoSize = True
        Me.TLPanelEqualIntervalBinningOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelEqualIntervalBinningOptions.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelEqualIntervalBinningOptions.ColumnCount = 4
        Me.TLPanelEqualIntervalBinningOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TLPanelEqualIntervalBinningOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TLPanelEqualIntervalBinningOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 102.0!))
        Me.TLPanelEqualIntervalBinningOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTLPCheckChiSqExtendLastBin, 0, 4)
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTLPCheckChiSqExtendFirstBin, 0, 3)
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTLPCheckChiSqAutoBoundaryLimits, 0, 0)
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTLPLabelChiSqMinimumLimit, 1, 1)
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTLPLabelChiSqMaximumLimit, 1, 2)
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTextChiSqMaximumLimit, 2, 2)
        Me.TLPanelEqualIntervalBinningOptions.Controls.Add(Me.PalTextChiSqMinimumLimit, 2, 1)
        Me.TLPanelEqualIntervalBinningOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelEqualIntervalBinningOptions.Location = New System.Drawing.Point(7, 23)
        Me.TLPanelEqualIntervalBinningOptions.Name = "TLPanelEqualIntervalBinningOptions"
        Me.TLPanelEqualIntervalBinningOptions.RowCount = 5
        Me.TLPanelEqualIntervalBinningOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelEqualIntervalBinningOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelEqualIntervalBinningOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelEqualIntervalBinningOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelEqualIntervalBinningOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelEqualIntervalBinningOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelEqualIntervalBinningOptions.Size = New System.Drawing.Size(753, 133)
        Me.TLPanelEqualIntervalBinningOptions.TabIndex = 87
        Me.TLPanelEqualIntervalBinningOptions.SetColumnSpan(Me.PalTLPCheckChiSqExtendLastBin, 4)
        Me.PalTLPCheckChiSqExtendLastBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckChiSqExtendLastBin.Location = New System.Drawing.Point(3, 110)
        Me.PalTLPCheckChiSqExtendLastBin.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckChiSqExtendLastBin.Name = "PalTLPCheckChiSqExtendLastBin"
        Me.PalTLPCheckChiSqExtendLastBin.Properties.Caption = "Extend &Last Bin From Maximum to +Infinity"
        Me.PalTLPCheckChiSqExtendLastBin.Size = New System.Drawing.Size(747, 20)
        Me.PalTLPCheckChiSqExtendLastBin.TabIndex = 96
        Me.TLPanelEqualIntervalBinningOptions.SetColumnSpan(Me.PalTLPCheckChiSqExtendFirstBin, 4)
        Me.PalTLPCheckChiSqExtendFirstBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckChiSqExtendFirstBin.Location = New System.Drawing.Point(3, 83)
        Me.PalTLPCheckChiSqExtendFirstBin.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckChiSqExtendFirstBin.Name = "PalTLPCheckChiSqExtendFirstBin"
        Me.PalTLPCheckChiSqExtendFirstBin.Properties.Caption = "Extend &First Bin From Minimum to -Infinity"
        Me.PalTLPCheckChiSqExtendFirstBin.Size = New System.Drawing.Size(747, 20)
        Me.PalTLPCheckChiSqExtendFirstBin.TabIndex = 95
        Me.TLPanelEqualIntervalBinningOptions.SetColumnSpan(Me.PalTLPCheckChiSqAutoBoundaryLimits, 4)
        Me.PalTLPCheckChiSqAutoBoundaryLimits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckChiSqAutoBoundaryLimits.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckChiSqAutoBoundaryLimits.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckChiSqAutoBoundaryLimits.Name = "PalTLPCheckChiSqAutoBoundaryLimits"
        Me.PalTLPCheckChiSqAutoBoundaryLimits.Properties.Caption = "&Automatic Minimum and Maximum Based on Input Data"
        Me.PalTLPCheckChiSqAutoBoundaryLimits.Size = New System.Drawing.Size(747, 20)
        Me.PalTLPCheckChiSqAutoBoundaryLimits.TabIndex = 88
        Me.PalTLPLabelChiSqMinimumLimit.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelChiSqMinimumLimit.Location = New System.Drawing.Point(25, 33)
        Me.PalTLPLabelChiSqMinimumLimit.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelChiSqMinimumLimit.Name = "PalTLPLabelChiSqMinimumLimit"
        Me.PalTLPLabelChiSqMinimumLimit.Size = New System.Drawing.Size(40, 13)
        Me.PalTLPLabelChiSqMinimumLimit.TabIndex = 89
        Me.PalTLPLabelChiSqMinimumLimit.Text = "&Minimum"
        Me.PalTLPLabelChiSqMaximumLimit.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelChiSqMaximumLimit.Location = New System.Drawing.Point(25, 59)
        Me.PalTLPLabelChiSqMaximumLimit.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelChiSqMaximumLimit.Name = "PalTLPLabelChiSqMaximumLimit"
        Me.PalTLPLabelChiSqMaximumLimit.Size = New System.Drawing.Size(44, 13)
        Me.PalTLPLabelChiSqMaximumLimit.TabIndex = 92
        Me.PalTLPLabelChiSqMaximumLimit.Text = "Ma&ximum"
        Me.PalTextChiSqMaximumLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextChiSqMaximumLimit.Location = New System.Drawing.Point(85, 56)
        Me.PalTextChiSqMaximumLimit.Name = "PalTextChiSqMaximumLimit"
        Me.PalTextChiSqMaximumLimit.Size = New System.Drawing.Size(96, 20)
        Me.PalTextChiSqMaximumLimit.TabIndex = 93
        Me.PalTextChiSqMinimumLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextChiSqMinimumLimit.Location = New System.Drawing.Point(85, 30)
        Me.PalTextChiSqMinimumLimit.Name = "PalTextChiSqMinimumLimit"
        Me.PalTextChiSqMinimumLimit.Size = New System.Drawing.Size(96, 20)
        Me.PalTextChiSqMinimumLimit.TabIndex = 90
        Me.DXGroupChiSqBinArrangement.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.DXGroupChiSqBinArrangement.Appearance.Options.UseBackColor = True
        Me.DXGroupChiSqBinArrangement.AutoSize = True
        Me.DXGroupChiSqBinArrangement.Controls.Add(Me.TLPanelBinArrangement)
        Me.DXGroupChiSqBinArrangement.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupChiSqBinArrangement.Location = New System.Drawing.Point(0, 5)
        Me.DXGroupChiSqBinArrangement.Margin = New System.Windows.Forms.Padding(0, 5, 0, 10)
        Me.DXGroupChiSqBinArrangement.Name = "DXGroupChiSqBinArrangement"
        Me.DXGroupChiSqBinArrangement.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.DXGroupChiSqBinArrangement.Size = New System.Drawing.Size(762, 109)
        Me.DXGroupChiSqBinArrangement.TabIndex = 80
        Me.DXGroupChiSqBinArrangement.Text = "Bin Arrangement"
        Me.TLPanelBinArrangement.AutoSize = True
        Me.TLPanelBinArrangement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBinArrangement.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBinArrangement.ColumnCount = 3
        Me.TLPanelBinArrangement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 164.0!))
        Me.TLPanelBinArrangement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 119.0!))
        Me.TLPanelBinArrangement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBinArrangement.Controls.Add(Me.PalRadioGroupChiSqBinArrangement, 0, 0)
        Me.TLPanelBinArrangement.Controls.Add(Me.PalTLPLabelChiSqNumBins, 1, 0)
        Me.TLPanelBinArrangement.Controls.Add(Me.PalComboChiSqNumBins, 2, 0)
        Me.TLPanelBinArrangement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelBinArrangement.Location = New System.Drawing.Point(7, 23)
        Me.TLPanelBinArrangement.Name = "TLPanelBinArrangement"
        Me.TLPanelBinArrangement.RowCount = 1
        Me.TLPanelBinArrangement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
        Me.TLPanelBinArrangement.Size = New System.Drawing.Size(753, 84)
        Me.TLPanelBinArrangement.TabIndex = 81
        Me.PalRadioGroupChiSqBinArrangement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupChiSqBinArrangement.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioGroupChiSqBinArrangement.Margin = New System.Windows.Forms.Padding(0)
        Me.PalRadioGroupChiSqBinArrangement.Name = "PalRadioGroupChiSqBinArrangement"
        Me.PalRadioGroupChiSqBinArrangement.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupChiSqBinArrangement.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupChiSqBinArrangement.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupChiSqBinArrangement.Properties.Columns = 1
        Me.PalRadioGroupChiSqBinArrangement.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Equal Intervals"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "E&qual Probabilities"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "C&ustom")})
        Me.PalRadioGroupChiSqBinArrangement.Size = New System.Drawing.Size(164, 84)
        Me.PalRadioGroupChiSqBinArrangement.TabIndex = 82
        Me.PalTLPLabelChiSqNumBins.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelChiSqNumBins.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelChiSqNumBins.Location = New System.Drawing.Point(167, 10)
        Me.PalTLPLabelChiSqNumBins.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.PalTLPLabelChiSqNumBins.Name = "PalTLPLabelChiSqNumBins"
        Me.PalTLPLabelChiSqNumBins.Size = New System.Drawing.Size(72, 13)
        Me.PalTLPLabelChiSqNumBins.TabIndex = 83
        Me.PalTLPLabelChiSqNumBins.Text = "&Number of Bins"
        Me.PalComboChiSqNumBins.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboChiSqNumBins.Location = New System.Drawing.Point(286, 7)
        Me.PalComboChiSqNumBins.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.PalComboChiSqNumBins.Name = "PalComboChiSqNumBins"
        Me.PalComboChiSqNumBins.Properties.AutoComplete = False
        Me.PalComboChiSqNumBins.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboChiSqNumBins.Size = New System.Drawing.Size(464, 20)
        Me.PalComboChiSqNumBins.TabIndex = 84
        Me.DXGridChiSqCustomBins.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridChiSqCustomBins.Location = New System.Drawing.Point(0, 297)
        Me.DXGridChiSqCustomBins.MainView = Me.DXGridViewChiSqCustomBins
        Me.DXGridChiSqCustomBins.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridChiSqCustomBins.Name = "DXGridChiSqCustomBins"
        Me.DXGridChiSqCustomBins.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEditBinLimit})
        Me.DXGridChiSqCustomBins.Size = New System.Drawing.Size(762, 160)
        Me.DXGridChiSqCustomBins.TabIndex = 97
        Me.DXGridChiSqCustomBins.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewChiSqCustomBins})
        Me.DXGridViewChiSqCustomBins.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DXGridColumnChiSqBinIndex, Me.DXGridColumnChiSqBinBoundary, Me.DXGridColumnChiSqBinDescription})
        Me.DXGridViewChiSqCustomBins.GridControl = Me.DXGridChiSqCustomBins
        Me.DXGridViewChiSqCustomBins.Name = "DXGridViewChiSqCustomBins"
        Me.DXGridViewChiSqCustomBins.OptionsCustomization.AllowFilter = False
        Me.DXGridViewChiSqCustomBins.OptionsCustomization.AllowGroup = False
        Me.DXGridViewChiSqCustomBins.OptionsCustomization.AllowSort = False
        Me.DXGridViewChiSqCustomBins.OptionsMenu.EnableColumnMenu = False
        Me.DXGridViewChiSqCustomBins.OptionsNavigation.EnterMoveNextColumn = True
        Me.DXGridViewChiSqCustomBins.OptionsView.ShowGroupPanel = False
        Me.DXGridViewChiSqCustomBins.OptionsView.ShowIndicator = False
        Me.DXGridColumnChiSqBinIndex.AppearanceCell.BackColor = System.Drawing.Color.Beige
        Me.DXGridColumnChiSqBinIndex.AppearanceCell.Options.UseBackColor = True
        Me.DXGridColumnChiSqBinIndex.AppearanceCell.Options.UseTextOptions = True
        Me.DXGridColumnChiSqBinIndex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DXGridColumnChiSqBinIndex.Caption = " "
        Me.DXGridColumnChiSqBinIndex.FieldName = "Index"
        Me.DXGridColumnChiSqBinIndex.Name = "DXGridColumnChiSqBinIndex"
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowEdit = False
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowFocus = False
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowMove = False
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowShowHide = False
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowSize = False
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnChiSqBinIndex.OptionsColumn.ReadOnly = True
        Me.DXGridColumnChiSqBinIndex.Visible = True
        Me.DXGridColumnChiSqBinIndex.VisibleIndex = 0
        Me.DXGridColumnChiSqBinIndex.Width = 41
        Me.DXGridColumnChiSqBinBoundary.Caption = "Bin Limits"
        Me.DXGridColumnChiSqBinBoundary.ColumnEdit = Me.RepositoryItemTextEditBinLimit
        Me.DXGridColumnChiSqBinBoundary.FieldName = "BoundaryValueText"
        Me.DXGridColumnChiSqBinBoundary.Name = "DXGridColumnChiSqBinBoundary"
        Me.DXGridColumnChiSqBinBoundary.OptionsColumn.AllowMove = False
        Me.DXGridColumnChiSqBinBoundary.OptionsColumn.AllowShowHide = False
        Me.DXGridColumnChiSqBinBoundary.OptionsColumn.AllowSize = False
        Me.DXGridColumnChiSqBinBoundary.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnChiSqBinBoundary.Visible = True
        Me.DXGridColumnChiSqBinBoundary.VisibleIndex = 1
        Me.DXGridColumnChiSqBinBoundary.Width = 110
        Me.RepositoryItemTextEditBinLimit.AutoHeight = False
        Me.RepositoryItemTextEditBinLimit.Name = "RepositoryItemTextEditBinLimit"
        Me.DXGridColumnChiSqBinDescription.AppearanceCell.ForeColor = System.Drawing.Color.DarkGray
        Me.DXGridColumnChiSqBinDescription.AppearanceCell.Options.UseForeColor = True
        Me.DXGridColumnChiSqBinDescription.Caption = "Bin Description"
        Me.DXGridColumnChiSqBinDescription.FieldName = "BinDescription"
        Me.DXGridColumnChiSqBinDescription.Name = "DXGridColumnChiSqBinDescription"
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowEdit = False
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowFocus = False
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowIncrementalSearch = False
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowMove = False
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowShowHide = False
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnChiSqBinDescription.OptionsColumn.ReadOnly = True
        Me.DXGridColumnChiSqBinDescription.Visible = True
        Me.DXGridColumnChiSqBinDescription.VisibleIndex = 2
        Me.DXGridColumnChiSqBinDescription.Width = 228
        Me.DXTabPageResults.Controls.Add(Me.TLPanelResults)
        Me.DXTabPageResults.Name = "DXTabPageResults"
        Me.DXTabPageResults.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageResults.Size = New System.Drawing.Size(391, 428)
        Me.DXTabPageResults.Text = "&Results"
        Me.TLPanelResults.AutoSize = True
        Me.TLPanelResults.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelResults.ColumnCount = 1
        Me.TLPanelResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelResults.Controls.Add(Me.DXGroupBatchFitReportOptions, 0, 2)
        Me.TLPanelResults.Controls.Add(Me.DXGroupBatchFitReportStyle, 0, 1)
        Me.TLPanelResults.Controls.Add(Me.PalGroupBestFitSelection, 0, 0)
        Me.TLPanelResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelResults.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelResults.Name = "TLPanelResults"
        Me.TLPanelResults.RowCount = 3
        Me.TLPanelResults.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelResults.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelResults.Size = New System.Drawing.Size(381, 418)
        Me.TLPanelResults.TabIndex = 104
        Me.DXGroupBatchFitReportOptions.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.DXGroupBatchFitReportOptions.Appearance.Options.UseBackColor = True
        Me.DXGroupBatchFitReportOptions.AutoSize = True
        Me.DXGroupBatchFitReportOptions.Controls.Add(Me.TLPanelBatchFitReportOptions)
        Me.DXGroupBatchFitReportOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupBatchFitReportOptions.Location = New System.Drawing.Point(0, 279)
        Me.DXGroupBatchFitReportOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupBatchFitReportOptions.Name = "DXGroupBatchFitReportOptions"
        Me.DXGroupBatchFitReportOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupBatchFitReportOptions.Size = New System.Drawing.Size(381, 139)
        Me.DXGroupBatchFitReportOptions.TabIndex = 111
        Me.DXGroupBatchFitReportOptions.Text = "Batch Fit Report Options"
        Me.TLPanelBatchFitReportOptions.AutoSize = True
        Me.TLPanelBatchFitReportOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBatchFitReportOptions.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBatchFitReportOptions.ColumnCount = 1
        Me.TLPanelBatchFitReportOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 363.0!))
        Me.TLPanelBatchFitReportOptions.Controls.Add(Me.PalTLPCheckBatchFitReportInNewWorkbook, 0, 2)
        Me.TLPanelBatchFitReportOptions.Controls.Add(Me.PalTLPCheckBatchFitIncludeCorrelations, 0, 1)
        Me.TLPanelBatchFitReportOptions.Controls.Add(Me.PalTLPCheckBatchFitIncludeDetailWorksheets, 0, 0)
        Me.TLPanelBatchFitReportOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelBatchFitReportOptions.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelBatchFitReportOptions.Name = "TLPanelBatchFitReportOptions"
        Me.TLPanelBatchFitReportOptions.RowCount = 4
        Me.TLPanelBatchFitReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBatchFitReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBatchFitReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBatchFitReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelBatchFitReportOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelBatchFitReportOptions.Size = New System.Drawing.Size(363, 104)
        Me.TLPanelBatchFitReportOptions.TabIndex = 112
        Me.PalTLPCheckBatchFitReportInNewWorkbook.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckBatchFitReportInNewWorkbook.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckBatchFitReportInNewWorkbook.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckBatchFitReportInNewWorkbook.Name = "PalTLPCheckBatchFitReportInNewWorkbook"
        Me.PalTLPCheckBatchFitReportInNewWorkbook.Properties.Caption = "&Place Report in New Workbook"
        Me.PalTLPCheckBatchFitReportInNewWorkbook.Size = New System.Drawing.Size(357, 20)
        Me.PalTLPCheckBatchFitReportInNewWorkbook.TabIndex = 115
        Me.PalTLPCheckBatchFitIncludeCorrelations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckBatchFitIncludeCorrelations.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckBatchFitIncludeCorrelations.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckBatchFitIncludeCorrelations.Name = "PalTLPCheckBatchFitIncludeCorrelations"
        Me.PalTLPCheckBatchFitIncludeCorrelations.Properties.Caption = "Include C&orrelations"
        Me.PalTLPCheckBatchFitIncludeCorrelations.Size = New System.Drawing.Size(357, 20)
        Me.PalTLPCheckBatchFitIncludeCorrelations.TabIndex = 114
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Name = "PalTLPCheckBatchFitIncludeDetailWorksheets"
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Properties.Caption = "Include Detailed Report &Worksheet for Each Fit"
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Size = New System.Drawing.Size(357, 20)
        Me.PalTLPCheckBatchFitIncludeDetailWorksheets.TabIndex = 113
        Me.DXGroupBatchFitReportStyle.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.DXGroupBatchFitReportStyle.Appearance.Options.UseBackColor = True
        Me.DXGroupBatchFitReportStyle.AutoSize = True
        Me.DXGroupBatchFitReportStyle.Controls.Add(Me.TLPanelBatchFitReportStyle)
        Me.DXGroupBatchFitReportStyle.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupBatchFitReportStyle.Location = New System.Drawing.Point(0, 190)
        Me.DXGroupBatchFitReportStyle.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupBatchFitReportStyle.Name = "DXGroupBatchFitReportStyle"
        Me.DXGroupBatchFitReportStyle.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.DXGroupBatchFitReportStyle.Size = New System.Drawing.Size(381, 79)
        Me.DXGroupBatchFitReportStyle.TabIndex = 108
        Me.DXGroupBatchFitReportStyle.Text = "Batch Fit Report Style"
        Me.TLPanelBatchFitReportStyle.AutoSize = True
        Me.TLPanelBatchFitReportStyle.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBatchFitReportStyle.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBatchFitReportStyle.ColumnCount = 1
        Me.TLPanelBatchFitReportStyle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 610.0!))
        Me.TLPanelBatchFitReportStyle.Controls.Add(Me.PalRadioGroupBatchFitReportStyle, 0, 0)
        Me.TLPanelBatchFitReportStyle.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelBatchFitReportStyle.Location = New System.Drawing.Point(7, 23)
        Me.TLPanelBatchFitReportStyle.Name = "TLPanelBatchFitReportStyle"
        Me.TLPanelBatchFitReportStyle.RowCount = 1
        Me.TLPanelBatchFitReportStyle.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBatchFitReportStyle.Size = New System.Drawing.Size(372, 54)
        Me.TLPanelBatchFitReportStyle.TabIndex = 109
        Me.PalRadioGroupBatchFitReportStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupBatchFitReportStyle.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioGroupBatchFitReportStyle.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.PalRadioGroupBatchFitReportStyle.Name = "PalRadioGroupBatchFitReportStyle"
        Me.PalRadioGroupBatchFitReportStyle.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupBatchFitReportStyle.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupBatchFitReportStyle.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupBatchFitReportStyle.Properties.Columns = 1
        Me.PalRadioGroupBatchFitReportStyle.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Standard Report"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Live Report (Updates When Fitted Data Changes)")})
        Me.PalRadioGroupBatchFitReportStyle.Size = New System.Drawing.Size(607, 54)
        Me.PalRadioGroupBatchFitReportStyle.TabIndex = 110
        Me.PalGroupBestFitSelection.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.PalGroupBestFitSelection.Appearance.Options.UseBackColor = True
        Me.PalGroupBestFitSelection.AutoSize = True
        Me.PalGroupBestFitSelection.Controls.Add(Me.TLPanelBestFitSelection)
        Me.PalGroupBestFitSelection.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupBestFitSelection.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupBestFitSelection.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupBestFitSelection.Margin = New System.Windows.Forms.Padding(0, 5, 0, 10)
        Me.PalGroupBestFitSelection.Name = "PalGroupBestFitSelection"
        Me.PalGroupBestFitSelection.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.PalGroupBestFitSelection.Size = New System.Drawing.Size(381, 175)
        Me.PalGroupBestFitSelection.TabIndex = 105
        Me.PalGroupBestFitSelection.Text = "Best Fit Selection"
        Me.TLPanelBestFitSelection.AutoSize = True
        Me.TLPanelBestFitSelection.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBestFitSelection.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBestFitSelection.ColumnCount = 1
        Me.TLPanelBestFitSelection.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 610.0!))
        Me.TLPanelBestFitSelection.Controls.Add(Me.PalRadioGroupBestFitStatistic, 0, 0)
        Me.TLPanelBestFitSelection.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelBestFitSelection.Location = New System.Drawing.Point(7, 23)
        Me.TLPanelBestFitSelection.Name = "TLPanelBestFitSelection"
        Me.TLPanelBestFitSelection.RowCount = 1
        Me.TLPanelBestFitSelection.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBestFitSelection.Size = New System.Drawing.Size(372, 150)
        Me.TLPanelBestFitSelection.TabIndex = 106
        Me.PalRadioGroupBestFitStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupBestFitStatistic.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioGroupBestFitStatistic.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.PalRadioGroupBestFitStatistic.Name = "PalRadioGroupBestFitStatistic"
        Me.PalRadioGroupBestFitStatistic.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupBestFitStatistic.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupBestFitStatistic.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupBestFitStatistic.Properties.Columns = 1
        Me.PalRadioGroupBestFitStatistic.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Akaike Information Criteria (AIC)"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Ba&yesian Information Criteria (BIC)"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "A&verage Log-Likelihood"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "C&hi-Squared Statistic"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Kolmogorov-Smirnov Statistic"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "A&nderson-Darling Statistic")})
        Me.PalRadioGroupBestFitStatistic.Size = New System.Drawing.Size(607, 150)
        Me.PalRadioGroupBestFitStatistic.TabIndex = 107
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 118
        Me.DXDropDownButtonSettings.Text = vbCrLf & " "
        Me.DXPanelSeparator5.AutoSize = True
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator5.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 121
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(403, 492)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "FitDefinitionDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXTabCtrl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabCtrl.ResumeLayout(False)
        Me.DXTabPageData.ResumeLayout(False)
        Me.DXTabPageData.PerformLayout()
        Me.TableLayoutPanelData.ResumeLayout(False)
        Me.TableLayoutPanelData.PerformLayout()
        CType(Me.DXGroupDataType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDataType.ResumeLayout(False)
        Me.DXGroupDataType.PerformLayout()
        Me.TLPanelRadioGroup.ResumeLayout(False)
        CType(Me.PalRadioGroupDataType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupDataSet.ResumeLayout(False)
        Me.PalGroupDataSet.PerformLayout()
        Me.TableLayoutPanelDataSet.ResumeLayout(False)
        Me.TableLayoutPanelDataSet.PerformLayout()
        CType(Me.PalTextName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckValuesAreDates.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFilter.ResumeLayout(False)
        Me.PalGroupFilter.PerformLayout()
        Me.TableLayoutPanelFilter.ResumeLayout(False)
        Me.TableLayoutPanelFilter.PerformLayout()
        CType(Me.PalTextFilterStdDeviation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextFilterMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboFilterType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextFilterMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageDistribution.ResumeLayout(False)
        Me.DXTabPageDistribution.PerformLayout()
        CType(Me.DXGridPredefinedDistributions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewPredefinedDistributions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRepItemCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRepItemText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelEstimatedParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelEstimatedParameters.ResumeLayout(False)
        CType(Me.DXCheckedListSelectedFits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelOuter.ResumeLayout(False)
        Me.TLPanelOuter.PerformLayout()
        CType(Me.PalGroupAdvancedOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupAdvancedOptions.ResumeLayout(False)
        Me.PalGroupAdvancedOptions.PerformLayout()
        Me.TLPanelAdvancedOptions.ResumeLayout(False)
        Me.TLPanelAdvancedOptions.PerformLayout()
        CType(Me.PalTLPCheckFixedParameters.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckSuppressQuestionableFits.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupUpperLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupUpperLimit.ResumeLayout(False)
        Me.PalGroupUpperLimit.PerformLayout()
        Me.TLPanelUpperLimit.ResumeLayout(False)
        CType(Me.DXCheckUpperLimitUnsure.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckUpperLimitUnknownBound.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckUpperLimitFixed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckUpperLimitOpen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextUpperLimitValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupLowerLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLowerLimit.ResumeLayout(False)
        Me.PalGroupLowerLimit.PerformLayout()
        Me.TLPanelLowerLimit.ResumeLayout(False)
        CType(Me.DXCheckLowerLimitUnsure.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckLowerLimitUnknownBound.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckLowerLimitFixed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckLowerLimitOpen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextLowerLimitValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelFittingMethod.ResumeLayout(False)
        Me.TLPanelFittingMethod.PerformLayout()
        CType(Me.PalEnumComboFittingMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageBootstrap.ResumeLayout(False)
        Me.DXTabPageBootstrap.PerformLayout()
        Me.TLPanelBootstrap.ResumeLayout(False)
        Me.TLPanelBootstrap.PerformLayout()
        CType(Me.PalTextBootstrapNumResamples.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextBootstrapConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckRunParametricBootstrap.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageChiSqBinning.ResumeLayout(False)
        Me.DXTabPageChiSqBinning.PerformLayout()
        Me.TLPanelChiSqBinning.ResumeLayout(False)
        Me.TLPanelChiSqBinning.PerformLayout()
        CType(Me.DXGroupChiSqEqualIntervalOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupChiSqEqualIntervalOptions.ResumeLayout(False)
        Me.DXGroupChiSqEqualIntervalOptions.PerformLayout()
        Me.TLPanelEqualIntervalBinningOptions.ResumeLayout(False)
        Me.TLPanelEqualIntervalBinningOptions.PerformLayout()
        CType(Me.PalTLPCheckChiSqExtendLastBin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckChiSqExtendFirstBin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckChiSqAutoBoundaryLimits.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextChiSqMaximumLimit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextChiSqMinimumLimit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupChiSqBinArrangement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupChiSqBinArrangement.ResumeLayout(False)
        Me.DXGroupChiSqBinArrangement.PerformLayout()
        Me.TLPanelBinArrangement.ResumeLayout(False)
        Me.TLPanelBinArrangement.PerformLayout()
        CType(Me.PalRadioGroupChiSqBinArrangement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboChiSqNumBins.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridChiSqCustomBins, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewChiSqCustomBins, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEditBinLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageResults.ResumeLayout(False)
        Me.DXTabPageResults.PerformLayout()
        Me.TLPanelResults.ResumeLayout(False)
        Me.TLPanelResults.PerformLayout()
        CType(Me.DXGroupBatchFitReportOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupBatchFitReportOptions.ResumeLayout(False)
        Me.DXGroupBatchFitReportOptions.PerformLayout()
        Me.TLPanelBatchFitReportOptions.ResumeLayout(False)
        CType(Me.PalTLPCheckBatchFitReportInNewWorkbook.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckBatchFitIncludeCorrelations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckBatchFitIncludeDetailWorksheets.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupBatchFitReportStyle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupBatchFitReportStyle.ResumeLayout(False)
        Me.DXGroupBatchFitReportStyle.PerformLayout()
        Me.TLPanelBatchFitReportStyle.ResumeLayout(False)
        CType(Me.PalRadioGroupBatchFitReportStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupBestFitSelection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupBestFitSelection.ResumeLayout(False)
        Me.PalGroupBestFitSelection.PerformLayout()
        Me.TLPanelBestFitSelection.ResumeLayout(False)
        CType(Me.PalRadioGroupBestFitStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
	''' Control declarations section.
	''' </summary>
	Private WithEvents DXTabCtrl As XtraTabControl
    Private WithEvents DXTabPageData As XtraTabPage
    Private WithEvents DXTabPageDistribution As XtraTabPage
    Private WithEvents DXTabPageBootstrap As XtraTabPage
    Private WithEvents DXTabPageChiSqBinning As XtraTabPage
    Private WithEvents DXTabPageResults As XtraTabPage

    Private WithEvents TableLayoutPanelData As TableLayoutPanel
    Friend WithEvents DXGroupDataType As DevExpress.XtraEditors.GroupControl
    Private WithEvents TLPanelRadioGroup As TableLayoutPanel
    Friend WithEvents PalRadioGroupDataType As PalRadioGroup

    Friend WithEvents PalGroupDataSet As PalGroupControl
    Friend WithEvents TableLayoutPanelDataSet As TableLayoutPanel
    Friend WithEvents PalTLPLabelRange As PalTLPLabel
    Friend WithEvents PalTLPLabelName As PalTLPLabel
    Friend WithEvents PalTextName As PalTextEdit
    Friend WithEvents PalTLPCheckValuesAreDates As PalTLPCheckEdit
    Friend WithEvents ExcelTextRange As ExcelTextEdit

    Friend WithEvents PalGroupFilter As PalGroupControl
    Friend WithEvents TableLayoutPanelFilter As TableLayoutPanel
    Friend WithEvents PalTextFilterStdDeviation As PalTextEdit
    Friend WithEvents PalTLPLabelFilterStdDeviation As PalTLPLabel
    Friend WithEvents PalTextFilterMaximum As PalTextEdit
    Friend WithEvents PalEnumComboFilterType As PalEnumCombo
    Friend WithEvents PalTextFilterMinimum As PalTextEdit
    Friend WithEvents PalTLPLabelFilterMaximum As PalTLPLabel
    Friend WithEvents PalTLPLabelFilterMinimum As PalTLPLabel
    Friend WithEvents PalTLPLabelFilterType As PalTLPLabel

    Friend WithEvents DXGridPredefinedDistributions As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewPredefinedDistributions As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXGridColumnCheck As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXRepItemCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents DXGridColumnName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXRepItemText As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents DXGridColumnDistribution As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXPanelEstimatedParameters As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXLabelDistributionListWarning As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXDropButtonSelect As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXCheckedListSelectedFits As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupAdvancedOptions As PalGroupControl
    Friend WithEvents TLPanelAdvancedOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckFixedParameters As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckSuppressQuestionableFits As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXButtonSpecifyFixedParameters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalGroupUpperLimit As PalGroupControl
    Friend WithEvents TLPanelUpperLimit As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckUpperLimitUnsure As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckUpperLimitUnknownBound As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckUpperLimitFixed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckUpperLimitOpen As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextUpperLimitValue As DT.CoreUI.PalTextEdit
    Friend WithEvents PalGroupLowerLimit As PalGroupControl
    Friend WithEvents TLPanelLowerLimit As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckLowerLimitUnsure As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckLowerLimitUnknownBound As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckLowerLimitFixed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckLowerLimitOpen As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextLowerLimitValue As DT.CoreUI.PalTextEdit
    Friend WithEvents TLPanelFittingMethod As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelFittingMethod As PalTLPLabel
    Friend WithEvents PalEnumComboFittingMethod As PalEnumCombo
    Friend WithEvents TLPanelBootstrap As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelBootstrapWarning As PalTLPLabel
    Friend WithEvents PalTLPLabelBootstrapNumResamples As PalTLPLabel
    Friend WithEvents PalTLPLabelBootstrapConfidenceLevel As PalTLPLabel
    Friend WithEvents PalTextBootstrapNumResamples As PalTextEdit
    Friend WithEvents PalTextBootstrapConfidenceLevel As PalTextEdit
    Friend WithEvents PalTLPCheckRunParametricBootstrap As PalTLPCheckEdit
    Friend WithEvents DXGroupChiSqEqualIntervalOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelChiSqBinning As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TLPanelEqualIntervalBinningOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckChiSqExtendLastBin As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckChiSqExtendFirstBin As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckChiSqAutoBoundaryLimits As PalTLPCheckEdit
    Friend WithEvents PalTLPLabelChiSqMinimumLimit As PalTLPLabel
    Friend WithEvents PalTLPLabelChiSqMaximumLimit As PalTLPLabel
    Friend WithEvents PalTextChiSqMaximumLimit As PalTextEdit
    Friend WithEvents PalTextChiSqMinimumLimit As PalTextEdit
    Friend WithEvents DXGroupChiSqBinArrangement As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelBinArrangement As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalRadioGroupChiSqBinArrangement As PalRadioGroup
    Friend WithEvents PalTLPLabelChiSqNumBins As PalTLPLabel
    Friend WithEvents PalComboChiSqNumBins As PalComboEdit
    Friend WithEvents DXGridChiSqCustomBins As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewChiSqCustomBins As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXGridColumnChiSqBinIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXGridColumnChiSqBinBoundary As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEditBinLimit As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents DXGridColumnChiSqBinDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TLPanelResults As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupBatchFitReportOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelBatchFitReportOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckBatchFitReportInNewWorkbook As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckBatchFitIncludeCorrelations As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckBatchFitIncludeDetailWorksheets As PalTLPCheckEdit
    Friend WithEvents DXGroupBatchFitReportStyle As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelBatchFitReportStyle As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalRadioGroupBatchFitReportStyle As PalRadioGroup
    Friend WithEvents PalGroupBestFitSelection As PalGroupControl
    Friend WithEvents TLPanelBestFitSelection As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalRadioGroupBestFitStatistic As PalRadioGroup
    End Class
