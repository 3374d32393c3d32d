Partial Class GraphingPreferencesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements MainUI.IGraphingPreferencesDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        DXTabMain = New DevExpress.XtraTab.XtraTabControl()
        DXTabPageDistribution = New DevExpress.XtraTab.XtraTabPage()
        TLPanelDistribution = New System.Windows.Forms.TableLayoutPanel()
        DXGroupDistributionCurves = New DevExpress.XtraEditors.GroupControl()
        TLPanelDistributionCurves = New System.Windows.Forms.TableLayoutPanel()
        PalEnumComboDistributionNumHistogramBins = New Galvator.DT.CoreUI.PalComboEdit()
        PalEnumComboDistributionPreferredFormat = New Galvator.DT.CoreUI.PalEnumCombo()
        DXLabelDistributionPreferredFormat = New DevExpress.XtraEditors.LabelControl()
        DXLabelDistributionNumHistogramBins = New DevExpress.XtraEditors.LabelControl()
        DXLabelDistributionCumulativeOverlay = New DevExpress.XtraEditors.LabelControl()
        PalEnumComboDistributionCumulativeOverlay = New Galvator.DT.CoreUI.PalEnumCombo()
        DXGroupDistributionDisplay = New DevExpress.XtraEditors.GroupControl()
        TLPanelDistributionDisplay = New System.Windows.Forms.TableLayoutPanel()
        DXLabelDistributionLegendStatistics = New DevExpress.XtraEditors.LabelControl()
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs = New DevExpress.XtraEditors.CheckEdit()
        DXCheckDistributionDisplayMarkers = New DevExpress.XtraEditors.CheckEdit()
        DXCheckDistributionDisplayLegend = New DevExpress.XtraEditors.CheckEdit()
        DXCheckDistributionDisplayDelimiters = New DevExpress.XtraEditors.CheckEdit()
        PalEnumComboDistributionLegendView = New Galvator.DT.CoreUI.PalEnumCombo()
        PalDistDelimiterEditor = New PalDistDelimiterPopupEditor()
        PalDistMarkedValuesEditor = New PalDistMarkedValuesPopupEditor()
        PalDistLegendStatisticsEditor = New PalDistLegendStatisticsPopupEditor()
        DXGroupDistributionAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelDistributionAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        PalColorDistributionRISKOptimizerOriginal = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelDistributionRISKOptimizerOriginal = New DevExpress.XtraEditors.LabelControl()
        DXLabelDistributionSimulatedOutputColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelDistributionSimulatedInputColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelDistributionInputOverlayColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelDistributionTheoreticalColor = New DevExpress.XtraEditors.LabelControl()
        PalColorDistributionSimulatedOutput = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorDistributionSimulatedInput = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorDistributionInputOverlay = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorDistributionTheoretical = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageTornado = New DevExpress.XtraTab.XtraTabPage()
        TLPanelTornado = New System.Windows.Forms.TableLayoutPanel()
        DXGroupTornadoSensitivityCalculations = New Galvator.DT.CoreUI.PalGroupControl()
        TLPanelTornadoSensitivityCalculations = New System.Windows.Forms.TableLayoutPanel()
        PalEnumComboTornadoSensitivityCalculationMethod = New Galvator.DT.CoreUI.PalEnumCombo()
        DXLabelTornadoSensitivityCalculationMethod = New DevExpress.XtraEditors.LabelControl()
        DXButtonTornadoSensitivityDetails = New DevExpress.XtraEditors.SimpleButton()
        DXGroupTornadoScenarioCalculations = New DevExpress.XtraEditors.GroupControl()
        TLPanelTornadoScenarioCalculations = New System.Windows.Forms.TableLayoutPanel()
        PalLabelTornadoScenario3 = New Galvator.DT.CoreUI.PalTLPLabel()
        PalLabelTornadoScenario2 = New Galvator.DT.CoreUI.PalTLPLabel()
        DXButtonTornadoEditScenarios = New DevExpress.XtraEditors.SimpleButton()
        PalLabelTornadoScenario1 = New Galvator.DT.CoreUI.PalTLPLabel()
        DXGroupTornadoAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelTornadoAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        PalColorTornadoSensitivityBarComplementary = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelTornadoSensitivityBarColorComplementary = New DevExpress.XtraEditors.LabelControl()
        DXLabelTornadoSensitivityBarColorPrimary = New DevExpress.XtraEditors.LabelControl()
        DXLabelTornadoScenarioBarColor = New DevExpress.XtraEditors.LabelControl()
        PalColorTornadoSensitivityBarPrimary = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorTornadoScenarioBar = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageScatter = New DevExpress.XtraTab.XtraTabPage()
        TLPanelScatter = New System.Windows.Forms.TableLayoutPanel()
        DXGroupScatterDisplay = New DevExpress.XtraEditors.GroupControl()
        TLPanelScatterDisplay = New System.Windows.Forms.TableLayoutPanel()
        DXCheckScatterDisplayDelimiters = New DevExpress.XtraEditors.CheckEdit()
        PalEnumComboScatterLegendView = New Galvator.DT.CoreUI.PalEnumCombo()
        DXCheckScatterDisplayLegend = New DevExpress.XtraEditors.CheckEdit()
        DXGroupScatterAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelScatterAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        DXLabelScatterNormalColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelScatterHighlightPrimaryColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelScatterHighlightSecondaryColor = New DevExpress.XtraEditors.LabelControl()
        PalColorScatterNormal = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorScatterHighlightPrimary = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorScatterHighlightSecondary = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageTrend = New DevExpress.XtraTab.XtraTabPage()
        TLPanelTrend = New System.Windows.Forms.TableLayoutPanel()
        DXGroupTrendStatistics = New DevExpress.XtraEditors.GroupControl()
        TLPanelTrendStatistics = New System.Windows.Forms.TableLayoutPanel()
        PalEnumComboTrendOuterBandStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        PalEnumComboTrendCenterlineStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        DXLabelTrendCenterlineStatistic = New DevExpress.XtraEditors.LabelControl()
        DXLabelTrendOuterBandStatistic = New DevExpress.XtraEditors.LabelControl()
        DXLabelTrendInnerBandStatistic = New DevExpress.XtraEditors.LabelControl()
        PalEnumComboTrendInnerBandStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        DXGroupTrendDisplay = New DevExpress.XtraEditors.GroupControl()
        TLPanelTrendDisplay = New System.Windows.Forms.TableLayoutPanel()
        DXCheckTrendDisplayLegend = New DevExpress.XtraEditors.CheckEdit()
        DXGroupTrendAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelTrendAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        DXLabelTrendHistoricalDataColor = New DevExpress.XtraEditors.LabelControl()
        PalColorTrendHistoricalData = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelTrendSamplePathColor = New DevExpress.XtraEditors.LabelControl()
        PalColorTrendSamplePath = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelTrendCenterlineColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelTrendInnerBandColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelTrendOuterBandColor = New DevExpress.XtraEditors.LabelControl()
        PalColorTrendCenterline = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorTrendInnerBand = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorTrendOuterBand = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageBoxplot = New DevExpress.XtraTab.XtraTabPage()
        TLPanelBoxplot = New System.Windows.Forms.TableLayoutPanel()
        DXGroupBoxplotStatistics = New DevExpress.XtraEditors.GroupControl()
        TLPanelBoxplotStatistics = New System.Windows.Forms.TableLayoutPanel()
        PalEnumComboBoxplotOuterBandStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        PalEnumComboBoxplotCenterlineStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        DXLabelBoxplotCenterlineStatistic = New DevExpress.XtraEditors.LabelControl()
        DXLabelBoxplotOuterBandStatistic = New DevExpress.XtraEditors.LabelControl()
        DXLabelBoxplotInnerBandStatistic = New DevExpress.XtraEditors.LabelControl()
        PalEnumComboBoxplotInnerBandStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        DXGroupBoxplotDisplay = New DevExpress.XtraEditors.GroupControl()
        TLPanelBoxplotDisplay = New System.Windows.Forms.TableLayoutPanel()
        PalEnumComboBoxplotLegendView = New Galvator.DT.CoreUI.PalEnumCombo()
        DXCheckBoxplotDisplayOutliers = New DevExpress.XtraEditors.CheckEdit()
        DXCheckBoxplotDisplayCenterlineLabels = New DevExpress.XtraEditors.CheckEdit()
        DXCheckBoxplotDisplayLegend = New DevExpress.XtraEditors.CheckEdit()
        DXGroupBoxplotAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelBoxplotAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        DXLabelBoxplotBoxFillColor = New DevExpress.XtraEditors.LabelControl()
        PalColorBoxplotBoxFill = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageLetterValue = New DevExpress.XtraTab.XtraTabPage()
        TLPanelLetterValue = New System.Windows.Forms.TableLayoutPanel()
        DXGroupLetterValueDisplay = New DevExpress.XtraEditors.GroupControl()
        TLPanelLetter = New System.Windows.Forms.TableLayoutPanel()
        PalEnumComboLetterValueLegendView = New Galvator.DT.CoreUI.PalEnumCombo()
        DXCheckLetterValueDisplayCenterlineLabels = New DevExpress.XtraEditors.CheckEdit()
        DXCheckLetterValueDisplayLegend = New DevExpress.XtraEditors.CheckEdit()
        DXGroupLetterValueAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelLetterValueAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        DXLabelLetterValueBoxFillColor = New DevExpress.XtraEditors.LabelControl()
        PalColorLetterValueBoxFill = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageGantt = New DevExpress.XtraTab.XtraTabPage()
        TLPanelGantt = New System.Windows.Forms.TableLayoutPanel()
        DXGroupCriticalPath = New DevExpress.XtraEditors.GroupControl()
        tableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        DXLabelCriticalPathColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelCriticalPathPattern = New DevExpress.XtraEditors.LabelControl()
        PalColorCriticalPathIterationTasks = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorCriticalPathOriginalTasks = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelCriticalPathIterationTasks = New DevExpress.XtraEditors.LabelControl()
        DXLabelCriticalPathOriginalTasks = New DevExpress.XtraEditors.LabelControl()
        PalFillStyleOriginalTasksPattern = New Galvator.DT.CoreUI.PalFillStyleCombo()
        PalFillStyleIterationTasksPattern = New Galvator.DT.CoreUI.PalFillStyleCombo()
        DXGroupGanttStatistics = New DevExpress.XtraEditors.GroupControl()
        TLPanelGanttStatistics = New System.Windows.Forms.TableLayoutPanel()
        PalComboGanttFinishPTail = New Galvator.DT.CoreUI.PalComboEdit()
        DXLabelGanttPTails = New DevExpress.XtraEditors.LabelControl()
        PalComboGanttStartPTail = New Galvator.DT.CoreUI.PalComboEdit()
        DXLabelGanttMiddlePoint = New DevExpress.XtraEditors.LabelControl()
        PalEnumComboGanttMiddlePoint = New Galvator.DT.CoreUI.PalEnumCombo()
        DXGroupGanttDisplay = New DevExpress.XtraEditors.GroupControl()
        TLPanelGanttDisplay = New System.Windows.Forms.TableLayoutPanel()
        DXCheckGanttDisplayCriticalPath = New DevExpress.XtraEditors.CheckEdit()
        DXCheckGanttDisplaySemiTransparentColors = New DevExpress.XtraEditors.CheckEdit()
        DXCheckGanttDisplayTaskNames = New DevExpress.XtraEditors.CheckEdit()
        DXGroupGanttAutomaticColors = New DevExpress.XtraEditors.GroupControl()
        TLPanelGanttAutomaticColors = New System.Windows.Forms.TableLayoutPanel()
        PalColorGanttTaskProbabilisticIteration = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorGanttTaskProbabilisticOriginal = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorGanttSummaryTaskProbabilisticIteration = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorGanttTaskProbabilisticBar = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorGanttTaskStandardIteration = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorGanttTaskStandardOriginal = New Galvator.DT.CoreUI.PalColorPicker()
        PalColorGanttSummaryTaskProbabilisticOriginal = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelGanttProbabilisticBarColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttTaskProbabilisticColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttSummaryTaskProbabilisticColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttModeProbabilistic = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttTaskStandardColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttModeStandard = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttSummaryTaskStandardColor = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttModeStandardIteration = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttModeProbabilisticIteration = New DevExpress.XtraEditors.LabelControl()
        PalColorGanttTaskProbabilisticMarkers = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelGanttTaskProbabilisticMarkersColor = New DevExpress.XtraEditors.LabelControl()
        PalColorGanttTaskProbabilisticTails = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelGanttTaskProbabilisticTailsColor = New DevExpress.XtraEditors.LabelControl()
        PalColorGanttTaskBaselineOriginal = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelGanttBaselineStandardColor = New DevExpress.XtraEditors.LabelControl()
        PalColorGanttSummaryTaskStandardIteration = New Galvator.DT.CoreUI.PalColorPicker()
        DXLabelGanttModeProbabilisticOriginal = New DevExpress.XtraEditors.LabelControl()
        DXLabelGanttModeStandardOriginal = New DevExpress.XtraEditors.LabelControl()
        PalColorGanttSummaryTaskStandardOriginal = New Galvator.DT.CoreUI.PalColorPicker()
        DXTabPageCommon = New DevExpress.XtraTab.XtraTabPage()
        TLPanelCommon = New System.Windows.Forms.TableLayoutPanel()
        DXGroupCommonTickOrientation = New DevExpress.XtraEditors.GroupControl()
        TLPanelCommonTickOrientation = New System.Windows.Forms.TableLayoutPanel()
        PalRadioGroupCommonTickOrientation = New Galvator.DT.CoreUI.PalRadioGroup()
        BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager()
        CType(DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        DXPanelMain.SuspendLayout()
        CType(DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        DXPanelRoot.SuspendLayout()
        CType(DXTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabMain.SuspendLayout()
        DXTabPageDistribution.SuspendLayout()
        TLPanelDistribution.SuspendLayout()
        CType(DXGroupDistributionCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupDistributionCurves.SuspendLayout()
        TLPanelDistributionCurves.SuspendLayout()
        CType(PalEnumComboDistributionNumHistogramBins.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboDistributionPreferredFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboDistributionCumulativeOverlay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupDistributionDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupDistributionDisplay.SuspendLayout()
        TLPanelDistributionDisplay.SuspendLayout()
        CType(DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckDistributionDisplayMarkers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckDistributionDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckDistributionDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboDistributionLegendView.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalDistDelimiterEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalDistMarkedValuesEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalDistLegendStatisticsEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupDistributionAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupDistributionAutomaticColors.SuspendLayout()
        TLPanelDistributionAutomaticColors.SuspendLayout()
        CType(PalColorDistributionRISKOptimizerOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorDistributionSimulatedOutput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorDistributionSimulatedInput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorDistributionInputOverlay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorDistributionTheoretical.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageTornado.SuspendLayout()
        TLPanelTornado.SuspendLayout()
        CType(DXGroupTornadoSensitivityCalculations, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupTornadoSensitivityCalculations.SuspendLayout()
        TLPanelTornadoSensitivityCalculations.SuspendLayout()
        CType(PalEnumComboTornadoSensitivityCalculationMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupTornadoScenarioCalculations, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupTornadoScenarioCalculations.SuspendLayout()
        TLPanelTornadoScenarioCalculations.SuspendLayout()
        CType(DXGroupTornadoAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupTornadoAutomaticColors.SuspendLayout()
        TLPanelTornadoAutomaticColors.SuspendLayout()
        CType(PalColorTornadoSensitivityBarComplementary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorTornadoSensitivityBarPrimary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorTornadoScenarioBar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageScatter.SuspendLayout()
        TLPanelScatter.SuspendLayout()
        CType(DXGroupScatterDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupScatterDisplay.SuspendLayout()
        TLPanelScatterDisplay.SuspendLayout()
        CType(DXCheckScatterDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboScatterLegendView.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckScatterDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupScatterAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupScatterAutomaticColors.SuspendLayout()
        TLPanelScatterAutomaticColors.SuspendLayout()
        CType(PalColorScatterNormal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorScatterHighlightPrimary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorScatterHighlightSecondary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageTrend.SuspendLayout()
        TLPanelTrend.SuspendLayout()
        CType(DXGroupTrendStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupTrendStatistics.SuspendLayout()
        TLPanelTrendStatistics.SuspendLayout()
        CType(PalEnumComboTrendOuterBandStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboTrendCenterlineStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboTrendInnerBandStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupTrendDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupTrendDisplay.SuspendLayout()
        TLPanelTrendDisplay.SuspendLayout()
        CType(DXCheckTrendDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupTrendAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupTrendAutomaticColors.SuspendLayout()
        TLPanelTrendAutomaticColors.SuspendLayout()
        CType(PalColorTrendHistoricalData.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorTrendSamplePath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorTrendCenterline.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorTrendInnerBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorTrendOuterBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageBoxplot.SuspendLayout()
        TLPanelBoxplot.SuspendLayout()
        CType(DXGroupBoxplotStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupBoxplotStatistics.SuspendLayout()
        TLPanelBoxplotStatistics.SuspendLayout()
        CType(PalEnumComboBoxplotOuterBandStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboBoxplotCenterlineStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboBoxplotInnerBandStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupBoxplotDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupBoxplotDisplay.SuspendLayout()
        TLPanelBoxplotDisplay.SuspendLayout()
        CType(PalEnumComboBoxplotLegendView.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckBoxplotDisplayOutliers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckBoxplotDisplayCenterlineLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckBoxplotDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupBoxplotAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupBoxplotAutomaticColors.SuspendLayout()
        TLPanelBoxplotAutomaticColors.SuspendLayout()
        CType(PalColorBoxplotBoxFill.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageLetterValue.SuspendLayout()
        TLPanelLetterValue.SuspendLayout()
        CType(DXGroupLetterValueDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupLetterValueDisplay.SuspendLayout()
        TLPanelLetter.SuspendLayout()
        CType(PalEnumComboLetterValueLegendView.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckLetterValueDisplayCenterlineLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckLetterValueDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupLetterValueAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupLetterValueAutomaticColors.SuspendLayout()
        TLPanelLetterValueAutomaticColors.SuspendLayout()
        CType(PalColorLetterValueBoxFill.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageGantt.SuspendLayout()
        TLPanelGantt.SuspendLayout()
        CType(DXGroupCriticalPath, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupCriticalPath.SuspendLayout()
        tableLayoutPanel1.SuspendLayout()
        CType(PalColorCriticalPathIterationTasks.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorCriticalPathOriginalTasks.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalFillStyleOriginalTasksPattern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalFillStyleIterationTasksPattern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupGanttStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupGanttStatistics.SuspendLayout()
        TLPanelGanttStatistics.SuspendLayout()
        CType(PalComboGanttFinishPTail.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalComboGanttStartPTail.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboGanttMiddlePoint.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupGanttDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupGanttDisplay.SuspendLayout()
        TLPanelGanttDisplay.SuspendLayout()
        CType(DXCheckGanttDisplayCriticalPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckGanttDisplaySemiTransparentColors.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckGanttDisplayTaskNames.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupGanttAutomaticColors, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupGanttAutomaticColors.SuspendLayout()
        TLPanelGanttAutomaticColors.SuspendLayout()
        CType(PalColorGanttTaskProbabilisticIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskProbabilisticOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttSummaryTaskProbabilisticIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskProbabilisticBar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskStandardIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskStandardOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttSummaryTaskProbabilisticOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskProbabilisticMarkers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskProbabilisticTails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttTaskBaselineOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttSummaryTaskStandardIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalColorGanttSummaryTaskStandardOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageCommon.SuspendLayout()
        TLPanelCommon.SuspendLayout()
        CType(DXGroupCommonTickOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupCommonTickOrientation.SuspendLayout()
        TLPanelCommonTickOrientation.SuspendLayout()
        CType(PalRadioGroupCommonTickOrientation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' DXPanelBottom
        ' 
        DXPanelBottom.Location = New Point(5, 623)
        DXPanelBottom.Size = New Size(379, 24)
        DXPanelBottom.TabIndex = 240
        ' 
        ' DXPanelMain
        ' 
        DXPanelMain.Controls.Add(DXTabMain)
        DXPanelMain.Size = New Size(379, 613)
        ' 
        ' DXPanelRoot
        ' 
        DXPanelRoot.Size = New Size(389, 652)
        ' 
        ' DXTabMain
        ' 
        DXTabMain.Dock = DockStyle.Fill
        DXTabMain.Location = New Point(0, 0)
        DXTabMain.Name = "DXTabMain"
        DXTabMain.SelectedTabPage = DXTabPageDistribution
        DXTabMain.Size = New Size(379, 613)
        DXTabMain.TabIndex = 3
        DXTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {DXTabPageDistribution, DXTabPageTornado, DXTabPageScatter, DXTabPageTrend, DXTabPageBoxplot, DXTabPageLetterValue, DXTabPageGantt, DXTabPageCommon})
        ' 
        ' DXTabPageDistribution
        ' 
        DXTabPageDistribution.Controls.Add(TLPanelDistribution)
        DXTabPageDistribution.Name = "DXTabPageDistribution"
        DXTabPageDistribution.Padding = New Padding(5)
        DXTabPageDistribution.Size = New Size(377, 588)
        DXTabPageDistribution.Text = "&Distribution"
        ' 
        ' TLPanelDistribution
        ' 
        TLPanelDistribution.BackColor = Color.Transparent
        TLPanelDistribution.ColumnCount = 1
        TLPanelDistribution.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TLPanelDistribution.Controls.Add(DXGroupDistributionCurves, 0, 1)
        TLPanelDistribution.Controls.Add(DXGroupDistributionDisplay, 0, 2)
        TLPanelDistribution.Controls.Add(DXGroupDistributionAutomaticColors, 0, 0)
        TLPanelDistribution.Dock = DockStyle.Fill
        TLPanelDistribution.Location = New Point(5, 5)
        TLPanelDistribution.Margin = New Padding(0)
        TLPanelDistribution.Name = "TLPanelDistribution"
        TLPanelDistribution.RowCount = 4
        TLPanelDistribution.RowStyles.Add(New RowStyle())
        TLPanelDistribution.RowStyles.Add(New RowStyle())
        TLPanelDistribution.RowStyles.Add(New RowStyle())
        TLPanelDistribution.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TLPanelDistribution.Size = New Size(367, 578)
        TLPanelDistribution.TabIndex = 5
        ' 
        ' DXGroupDistributionCurves
        ' 
        DXGroupDistributionCurves.Appearance.BackColor = Color.FromArgb(CByte(235), CByte(236), CByte(239))
        DXGroupDistributionCurves.Appearance.Options.UseBackColor = True
        DXGroupDistributionCurves.AutoSize = True
        DXGroupDistributionCurves.Controls.Add(TLPanelDistributionCurves)
        DXGroupDistributionCurves.Dock = DockStyle.Top
        DXGroupDistributionCurves.Location = New Point(0, 183)
        DXGroupDistributionCurves.Margin = New Padding(0, 0, 0, 10)
        DXGroupDistributionCurves.Name = "DXGroupDistributionCurves"
        DXGroupDistributionCurves.Padding = New Padding(7, 5, 7, 5)
        DXGroupDistributionCurves.Size = New Size(367, 113)
        DXGroupDistributionCurves.TabIndex = 23
        DXGroupDistributionCurves.Text = "Distribution Curves"
        ' 
        ' TLPanelDistributionCurves
        ' 
        TLPanelDistributionCurves.AutoSize = True
        TLPanelDistributionCurves.AutoSizeMode = AutoSizeMode.GrowAndShrink
        TLPanelDistributionCurves.ColumnCount = 2
        TLPanelDistributionCurves.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 43F))
        TLPanelDistributionCurves.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 57F))
        TLPanelDistributionCurves.Controls.Add(PalEnumComboDistributionNumHistogramBins, 1, 2)
        TLPanelDistributionCurves.Controls.Add(PalEnumComboDistributionPreferredFormat, 1, 0)
        TLPanelDistributionCurves.Controls.Add(DXLabelDistributionPreferredFormat, 0, 0)
        TLPanelDistributionCurves.Controls.Add(DXLabelDistributionNumHistogramBins, 0, 2)
        TLPanelDistributionCurves.Controls.Add(DXLabelDistributionCumulativeOverlay, 0, 1)
        TLPanelDistributionCurves.Controls.Add(PalEnumComboDistributionCumulativeOverlay, 1, 1)
        TLPanelDistributionCurves.Dock = DockStyle.Top
        TLPanelDistributionCurves.Location = New Point(9, 28)
        TLPanelDistributionCurves.Name = "TLPanelDistributionCurves"
        TLPanelDistributionCurves.RowCount = 3
        TLPanelDistributionCurves.RowStyles.Add(New RowStyle())
        TLPanelDistributionCurves.RowStyles.Add(New RowStyle())
        TLPanelDistributionCurves.RowStyles.Add(New RowStyle())
        TLPanelDistributionCurves.Size = New Size(349, 78)
        TLPanelDistributionCurves.TabIndex = 24
        ' 
        ' PalEnumComboDistributionNumHistogramBins
        ' 
        PalEnumComboDistributionNumHistogramBins.Dock = DockStyle.Fill
        PalEnumComboDistributionNumHistogramBins.Location = New Point(153, 55)
        PalEnumComboDistributionNumHistogramBins.Name = "PalEnumComboDistributionNumHistogramBins"
        PalEnumComboDistributionNumHistogramBins.Properties.AutoComplete = False
        PalEnumComboDistributionNumHistogramBins.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboDistributionNumHistogramBins.Size = New Size(193, 20)
        PalEnumComboDistributionNumHistogramBins.TabIndex = 32
        ' 
        ' PalEnumComboDistributionPreferredFormat
        ' 
        PalEnumComboDistributionPreferredFormat.Dock = DockStyle.Fill
        PalEnumComboDistributionPreferredFormat.Location = New Point(153, 3)
        PalEnumComboDistributionPreferredFormat.Name = "PalEnumComboDistributionPreferredFormat"
        PalEnumComboDistributionPreferredFormat.Properties.AutoComplete = False
        PalEnumComboDistributionPreferredFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboDistributionPreferredFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        PalEnumComboDistributionPreferredFormat.SelectedEnum = Integer.MinValue
        PalEnumComboDistributionPreferredFormat.Size = New Size(193, 20)
        PalEnumComboDistributionPreferredFormat.TabIndex = 26
        ' 
        ' DXLabelDistributionPreferredFormat
        ' 
        DXLabelDistributionPreferredFormat.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        DXLabelDistributionPreferredFormat.Dock = DockStyle.Top
        DXLabelDistributionPreferredFormat.Location = New Point(3, 6)
        DXLabelDistributionPreferredFormat.Margin = New Padding(3, 6, 3, 3)
        DXLabelDistributionPreferredFormat.Name = "DXLabelDistributionPreferredFormat"
        DXLabelDistributionPreferredFormat.Size = New Size(83, 13)
        DXLabelDistributionPreferredFormat.TabIndex = 25
        DXLabelDistributionPreferredFormat.Text = "&Preferred Format"
        ' 
        ' DXLabelDistributionNumHistogramBins
        ' 
        DXLabelDistributionNumHistogramBins.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        DXLabelDistributionNumHistogramBins.Dock = DockStyle.Top
        DXLabelDistributionNumHistogramBins.Location = New Point(3, 58)
        DXLabelDistributionNumHistogramBins.Margin = New Padding(3, 6, 3, 3)
        DXLabelDistributionNumHistogramBins.Name = "DXLabelDistributionNumHistogramBins"
        DXLabelDistributionNumHistogramBins.Size = New Size(94, 13)
        DXLabelDistributionNumHistogramBins.TabIndex = 31
        DXLabelDistributionNumHistogramBins.Text = "&Num Histogram Bins"
        ' 
        ' DXLabelDistributionCumulativeOverlay
        ' 
        DXLabelDistributionCumulativeOverlay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        DXLabelDistributionCumulativeOverlay.Dock = DockStyle.Top
        DXLabelDistributionCumulativeOverlay.Location = New Point(3, 32)
        DXLabelDistributionCumulativeOverlay.Margin = New Padding(3, 6, 3, 3)
        DXLabelDistributionCumulativeOverlay.Name = "DXLabelDistributionCumulativeOverlay"
        DXLabelDistributionCumulativeOverlay.Size = New Size(94, 13)
        DXLabelDistributionCumulativeOverlay.TabIndex = 28
        DXLabelDistributionCumulativeOverlay.Text = "C&umulative Overlay"
        ' 
        ' PalEnumComboDistributionCumulativeOverlay
        ' 
        PalEnumComboDistributionCumulativeOverlay.Dock = DockStyle.Fill
        PalEnumComboDistributionCumulativeOverlay.Location = New Point(153, 29)
        PalEnumComboDistributionCumulativeOverlay.Name = "PalEnumComboDistributionCumulativeOverlay"
        PalEnumComboDistributionCumulativeOverlay.Properties.AutoComplete = False
        PalEnumComboDistributionCumulativeOverlay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboDistributionCumulativeOverlay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        PalEnumComboDistributionCumulativeOverlay.SelectedEnum = Integer.MinValue
        PalEnumComboDistributionCumulativeOverlay.Size = New Size(193, 20)
        PalEnumComboDistributionCumulativeOverlay.TabIndex = 29
        ' 
        ' DXGroupDistributionDisplay
        ' 
        DXGroupDistributionDisplay.Appearance.BackColor = Color.FromArgb(CByte(235), CByte(236), CByte(239))
        DXGroupDistributionDisplay.Appearance.Options.UseBackColor = True
        DXGroupDistributionDisplay.Controls.Add(TLPanelDistributionDisplay)
        DXGroupDistributionDisplay.Dock = DockStyle.Fill
        DXGroupDistributionDisplay.Location = New Point(0, 306)
        DXGroupDistributionDisplay.Margin = New Padding(0)
        DXGroupDistributionDisplay.Name = "DXGroupDistributionDisplay"
        DXGroupDistributionDisplay.Padding = New Padding(7, 5, 7, 5)
        DXGroupDistributionDisplay.Size = New Size(367, 165)
        DXGroupDistributionDisplay.TabIndex = 34
        DXGroupDistributionDisplay.Text = "Display"
        ' 
        ' TLPanelDistributionDisplay
        ' 
        TLPanelDistributionDisplay.AutoSize = True
        TLPanelDistributionDisplay.AutoSizeMode = AutoSizeMode.GrowAndShrink
        TLPanelDistributionDisplay.ColumnCount = 2
        TLPanelDistributionDisplay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 43F))
        TLPanelDistributionDisplay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 57F))
        TLPanelDistributionDisplay.Controls.Add(DXLabelDistributionLegendStatistics, 0, 3)
        TLPanelDistributionDisplay.Controls.Add(DXCheckDistributionSuppressYAxisForNonCumulativeGraphs, 0, 5)
        TLPanelDistributionDisplay.Controls.Add(DXCheckDistributionDisplayMarkers, 0, 4)
        TLPanelDistributionDisplay.Controls.Add(DXCheckDistributionDisplayLegend, 0, 2)
        TLPanelDistributionDisplay.Controls.Add(DXCheckDistributionDisplayDelimiters, 0, 0)
        TLPanelDistributionDisplay.Controls.Add(PalEnumComboDistributionLegendView, 1, 2)
        TLPanelDistributionDisplay.Controls.Add(PalDistDelimiterEditor, 1, 0)
        TLPanelDistributionDisplay.Controls.Add(PalDistMarkedValuesEditor, 1, 4)
        TLPanelDistributionDisplay.Controls.Add(PalDistLegendStatisticsEditor, 1, 3)
        TLPanelDistributionDisplay.Dock = DockStyle.Top
        TLPanelDistributionDisplay.Location = New Point(9, 28)
        TLPanelDistributionDisplay.Name = "TLPanelDistributionDisplay"
        TLPanelDistributionDisplay.RowCount = 6
        TLPanelDistributionDisplay.RowStyles.Add(New RowStyle())
        TLPanelDistributionDisplay.RowStyles.Add(New RowStyle())
        TLPanelDistributionDisplay.RowStyles.Add(New RowStyle())
        TLPanelDistributionDisplay.RowStyles.Add(New RowStyle())
        TLPanelDistributionDisplay.RowStyles.Add(New RowStyle())
        TLPanelDistributionDisplay.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TLPanelDistributionDisplay.Size = New Size(349, 130)
        TLPanelDistributionDisplay.TabIndex = 35
        ' 
        ' DXLabelDistributionLegendStatistics
        ' 
        DXLabelDistributionLegendStatistics.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        DXLabelDistributionLegendStatistics.Dock = DockStyle.Top
        DXLabelDistributionLegendStatistics.Location = New Point(21, 58)
        DXLabelDistributionLegendStatistics.Margin = New Padding(21, 6, 3, 3)
        DXLabelDistributionLegendStatistics.Name = "DXLabelDistributionLegendStatistics"
        DXLabelDistributionLegendStatistics.Size = New Size(81, 13)
        DXLabelDistributionLegendStatistics.TabIndex = 42
        DXLabelDistributionLegendStatistics.Text = "Le&gend Statistics"
        ' 
        ' DXCheckDistributionSuppressYAxisForNonCumulativeGraphs
        ' 
        TLPanelDistributionDisplay.SetColumnSpan(DXCheckDistributionSuppressYAxisForNonCumulativeGraphs, 2)
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Dock = DockStyle.Top
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Location = New Point(3, 107)
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Name = "DXCheckDistributionSuppressYAxisForNonCumulativeGraphs"
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Properties.Caption = "Suppress &Y-Axis for Non-Cumulative Graphs"
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Size = New Size(343, 20)
        DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.TabIndex = 48
        ' 
        ' DXCheckDistributionDisplayMarkers
        ' 
        DXCheckDistributionDisplayMarkers.Dock = DockStyle.Fill
        DXCheckDistributionDisplayMarkers.Location = New Point(3, 81)
        DXCheckDistributionDisplayMarkers.Name = "DXCheckDistributionDisplayMarkers"
        DXCheckDistributionDisplayMarkers.Properties.Caption = "&Markers"
        DXCheckDistributionDisplayMarkers.Size = New Size(144, 20)
        DXCheckDistributionDisplayMarkers.TabIndex = 45
        ' 
        ' DXCheckDistributionDisplayLegend
        ' 
        DXCheckDistributionDisplayLegend.Dock = DockStyle.Fill
        DXCheckDistributionDisplayLegend.Location = New Point(3, 29)
        DXCheckDistributionDisplayLegend.Name = "DXCheckDistributionDisplayLegend"
        DXCheckDistributionDisplayLegend.Properties.Caption = "&Legend"
        DXCheckDistributionDisplayLegend.Size = New Size(144, 20)
        DXCheckDistributionDisplayLegend.TabIndex = 39
        ' 
        ' DXCheckDistributionDisplayDelimiters
        ' 
        DXCheckDistributionDisplayDelimiters.Dock = DockStyle.Fill
        DXCheckDistributionDisplayDelimiters.Location = New Point(3, 3)
        DXCheckDistributionDisplayDelimiters.Name = "DXCheckDistributionDisplayDelimiters"
        DXCheckDistributionDisplayDelimiters.Properties.Caption = "D&elimiters"
        DXCheckDistributionDisplayDelimiters.Size = New Size(144, 20)
        DXCheckDistributionDisplayDelimiters.TabIndex = 36
        ' 
        ' PalEnumComboDistributionLegendView
        ' 
        PalEnumComboDistributionLegendView.Dock = DockStyle.Fill
        PalEnumComboDistributionLegendView.Location = New Point(153, 29)
        PalEnumComboDistributionLegendView.Name = "PalEnumComboDistributionLegendView"
        PalEnumComboDistributionLegendView.Properties.AutoComplete = False
        PalEnumComboDistributionLegendView.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboDistributionLegendView.SelectedEnum = Integer.MinValue
        PalEnumComboDistributionLegendView.Size = New Size(193, 20)
        PalEnumComboDistributionLegendView.TabIndex = 40
        ' 
        ' PalDistDelimiterEditor
        ' 
        PalDistDelimiterEditor.Dock = DockStyle.Fill
        PalDistDelimiterEditor.Location = New Point(153, 3)
        PalDistDelimiterEditor.Name = "PalDistDelimiterEditor"
        PalDistDelimiterEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalDistDelimiterEditor.Size = New Size(193, 20)
        PalDistDelimiterEditor.TabIndex = 37
        ' 
        ' PalDistMarkedValuesEditor
        ' 
        PalDistMarkedValuesEditor.Dock = DockStyle.Fill
        PalDistMarkedValuesEditor.Location = New Point(153, 81)
        PalDistMarkedValuesEditor.Name = "PalDistMarkedValuesEditor"
        PalDistMarkedValuesEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalDistMarkedValuesEditor.Size = New Size(193, 20)
        PalDistMarkedValuesEditor.TabIndex = 46
        ' 
        ' PalDistLegendStatisticsEditor
        ' 
        PalDistLegendStatisticsEditor.Dock = DockStyle.Fill
        PalDistLegendStatisticsEditor.Location = New Point(153, 55)
        PalDistLegendStatisticsEditor.Name = "PalDistLegendStatisticsEditor"
        PalDistLegendStatisticsEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalDistLegendStatisticsEditor.Size = New Size(193, 20)
        PalDistLegendStatisticsEditor.TabIndex = 43
        ' 
        ' DXGroupDistributionAutomaticColors
        ' 
        DXGroupDistributionAutomaticColors.Appearance.BackColor = Color.FromArgb(CByte(235), CByte(236), CByte(239))
        DXGroupDistributionAutomaticColors.Appearance.Options.UseBackColor = True
        DXGroupDistributionAutomaticColors.AutoSize = True
        DXGroupDistributionAutomaticColors.Controls.Add(TLPanelDistributionAutomaticColors)
        DXGroupDistributionAutomaticColors.Dock = DockStyle.Top
        DXGroupDistributionAutomaticColors.Location = New Point(0, 8)
        DXGroupDistributionAutomaticColors.Margin = New Padding(0, 8, 0, 10)
        DXGroupDistributionAutomaticColors.Name = "DXGroupDistributionAutomaticColors"
        DXGroupDistributionAutomaticColors.Padding = New Padding(7, 5, 7, 5)
        DXGroupDistributionAutomaticColors.Size = New Size(367, 165)
        DXGroupDistributionAutomaticColors.TabIndex = 6
        DXGroupDistributionAutomaticColors.Text = "Automatic Colors"
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub

End Class
