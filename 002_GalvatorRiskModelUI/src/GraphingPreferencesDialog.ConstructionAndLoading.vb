Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class GraphingPreferencesDialog
    Inherits GalvatorDialog
    Implements IGraphingPreferencesDialog

#Region "Construction And Loading"
    ''' <summary>
    ''' DefaultTabName is compared with the localized tab caption, not with a control name. Pass
    ''' "" to keep the designer's initial tab.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, Optional DefaultTabName As String = "")
        ' The base dialog receives the same context that this class stores in m_Context.
        MyBase.New(p_Context)
        m_PreventEvents = False
        ' m_Context is stored before InitializeComponent, and every step below reads it. That
        ' includes the display-text delegates, which capture it, and the licensing checks.
        m_Context = p_Context
        InitializeComponent()
        ' The default sensitivity settings are built from the context once, when the dialog is
        ' constructed.
        m_DefaultSensitivitySettings = New SensitivitySettings(m_Context)
        ' The default scenario settings are likewise built once, from the same context.
        m_DefaultScenarioSettings = New ScenarioSettings(m_Context)

        'Set up the localized control attributes
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        ' Tab captions are localized here, before any lookup by caption. The DefaultTabName
        ' match at the end of the constructor depends on these localized captions.
        Localizer.SetTabCaptions(DXTabMain, Nothing)

        'DX For each property, the "order" in which we use the control is reflected by the 'DXTabIndex' property.

        'DX Distribution Tab page (Display tab, DXTabIndex = 0)
        'DX Controls are added to the tab page in the expected order

        'DX Distribution Automatic Colors (DX-Name = Group-Distribution-Automatic-Colors)
        Localizer.SetControlText(DXGroupDistributionAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Primary sim output (DX-Name = Label-Distribution-Simulated-Output-Color)
        'DX double-click on text to get to the identifier: TheoryDist, DistSensBar, DistTrend, ComboProfileDistNEW
        Localizer.SetControlText(DXLabelDistributionSimulatedOutputColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Primary sim input (DX-Name = Label-Distribution-Simulated-Input-Color)
        'DX double-click on text to get to the identifier: DistSensBar, DistTrend
        Localizer.SetControlText(DXLabelDistributionSimulatedInputColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Sim input overlay (DX-Name = Label-Distribution-Input-Overlay)
        'DX double-click on text to get to the identifier: TheoryDist, DistSensBar, DistTrend, ComboProfileDistNEW, CumOverlay
        Localizer.SetControlText(DXLabelDistributionInputOverlayColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Pdf theoretical dist (DX-Name = Label-Distribution-Theoretical-Color)
        'DX double-click on text to get to the identifier: ColoursDist
        Localizer.SetControlText(DXLabelDistributionTheoreticalColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX RISKOptimizer Original distribution (DX-Name = Label-Distribution-RISKOptimizer-Original)
        Localizer.SetControlText(DXLabelDistributionRISKOptimizerOriginal, Nothing, Nothing, Nothing, Nothing, Nothing)

        'DX Distribution Curves (DX-Name = Group-Distribution-Curves)
        Localizer.SetControlText(DXGroupDistributionCurves, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Primary Display Format (DX-Name = Label-Distribution-Preferred-Format)
        'DX double-click on text to get to the identifier: ProbViewDist
        Localizer.SetControlText(DXLabelDistributionPreferredFormat, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalEnumComboDistributionPreferredFormat.ConfigureLocalizedEnumItems(m_Context, New Object() {DistDisplayFormat.Automatic, DistDisplayFormat.Density, DistDisplayFormat.RelativeFrequency, DistDisplayFormat.DiscreteProbability, DistDisplayFormat.CumulativeAscending, DistDisplayFormat.CumulativeDescending})
        'DX Display Fitted as (DX-Name = Label-Distribution-Cumulative-Overlay)
        'DX double-click on text to get to the identifier: CumOverlay
        Localizer.SetControlText(DXLabelDistributionCumulativeOverlay, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalEnumComboDistributionCumulativeOverlay.ConfigureLocalizedEnumItems(m_Context, New Object() {DistSecondaryAxisOverlay.CumulativeAscending, DistSecondaryAxisOverlay.CumulativeDescending, DistSecondaryAxisOverlay.None})

        'DX Number of histogram bins (DX-Name = Label-Distribution-Num-Histogram-Bins)
        'DX double-click on text to get to the identifier: DistBins
        Localizer.SetControlText(DXLabelDistributionNumHistogramBins, Nothing, Nothing, Nothing, Nothing, Nothing)
        'Add-in Combo
        PalComboDistNumHistogramBins_Initialize()

        'DX Distribution Display (DX-Name = Group-Distribution-Display)
        Localizer.SetControlText(DXGroupDistributionDisplay, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Display delimiters (DX-Name = Check-Distribution-Display-Delimiters)
        Localizer.SetControlText(DXCheckDistributionDisplayDelimiters, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalDistDelimiterEditor.Initialize(m_Context, BarManager)

        'DX Display legend (DX-Name = Check-Distribution-DisplayLegend)
        'DX double-click on text to get to the identifier: ColoursDist, DistSensBar
        Localizer.SetControlText(DXCheckDistributionDisplayLegend, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalEnumComboDistributionLegendView.ConfigureLocalizedEnumItems(m_Context, New Object() {GraphLegendView.Simple, GraphLegendView.StatisticsTable, GraphLegendView.StatisticsGrid, GraphLegendView.DataGrid})
        'DX Display legend statistics (DX-Name = Label-Distribution-Legend-Statistics)
        'DX double-click on text to get to the identifier: ColoursDist, DistSensBar
        Localizer.SetControlText(DXLabelDistributionLegendStatistics, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalDistLegendStatisticsEditor.Initialize(m_Context, BarManager)


        'DX Display markers for (DX-Name = Check-Distribution-Display-Markers for)
        Localizer.SetControlText(DXCheckDistributionDisplayMarkers, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalDistMarkedValuesEditor.Initialize(m_Context, BarManager)

        'DX cumulative etc (DX-Name = Check-Distribution-Suppress-Y-Axis-For-Non-Cumulative-Graphs)
        Localizer.SetControlText(DXCheckDistributionSuppressYAxisForNonCumulativeGraphs, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The caption is fetched once and reused for the default button of every colour picker
        ' in the dialog, including the pickers on the licence-gated pages.
        Dim DefaultButtonCaption As String = Localizer.MiscText("FactoryDefaultLabel")
        PalColorDistributionSimulatedOutput.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorDistributionSimulatedInput.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorDistributionInputOverlay.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorDistributionTheoretical.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorDistributionRISKOptimizerOriginal.SetDefaultColorButtonCaption(DefaultButtonCaption)


        'DX Sensitivity tab page (Display tab, DXTabIndex = 1)
        'DX Controls are added to the tab page in the expected order
        'DX Tornado Automatic Colors (DX-Name = Group-Tornado-Display)
        Localizer.SetControlText(DXGroupTornadoAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX 1st sensitivity bar (DX-Name = Label-Tornado-Sensitivity-Bar-Color-Primary)
        Localizer.SetControlText(DXLabelTornadoSensitivityBarColorPrimary, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX 2nd senstivity bar (DX-Name = Label-Tornado-Sensitivity-Bar-Color-Complementary)
        'DX double-click on text to get to the identifier: DistSensBar
        Localizer.SetControlText(DXLabelTornadoSensitivityBarColorComplementary, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Scenario comparison bar (DX-Name = Label-Tornado-Scenario-Bar-Color)
        'DX double-click on text to get to the identifier: TornScenBar
        Localizer.SetControlText(DXLabelTornadoScenarioBarColor, Nothing, Nothing, Nothing, Nothing, Nothing)

        'DX Sensitivity Statistics (DX-Name = Group-Tornado-Sensitivity-Calculations)
        Localizer.SetControlText(DXGroupTornadoSensitivityCalculations, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Besides its caption, the sensitivity-statistics group gets a warning tooltip title
        ' and body, set by two separate calls.
        Localizer.SetGroupWarningToolTipTitle(DXGroupTornadoSensitivityCalculations)
        ' The tooltip body is set on the same group as the title above it.
        Localizer.SetGroupWarningToolTip(DXGroupTornadoSensitivityCalculations)
        'DX Method of calculation (DX-Name = Label-Tornado-Sensitivity-Calculation-Method)
        'DX double-click on text to get to the identifier: TornSensStatsView
        Localizer.SetControlText(DXLabelTornadoSensitivityCalculationMethod, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in combos
        PalEnumComboTornadoSensitivityCalculationMethod.ConfigureLocalizedEnumItems(m_Context, New Object() {SensitivityTornadoFormat.RegressionCoefficients, SensitivityTornadoFormat.RegressionMappedValues, SensitivityTornadoFormat.CorrelationCoefficients, SensitivityTornadoFormat.ChangeInOutputStatistic, SensitivityTornadoFormat.ContributionToVariance})
        'DX Sensitivity Details (DX-Name = Button-Tornado-Sensitivity-Details)
        'DX double-click on text to get to the identifier: TornSensRankDist
        Localizer.SetControlText(DXButtonTornadoSensitivityDetails, Nothing, Nothing, Nothing, Nothing, Nothing)



        'DX Scenario Statistics (DX-Name = Group-Tornado-Scenario-Calculations)
        Localizer.SetControlText(DXGroupTornadoScenarioCalculations, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Scenarios (DX-Name = Button-Tornado-Edit-Scenarios)
        Localizer.SetControlText(DXButtonTornadoEditScenarios, Nothing, Nothing, Nothing, Nothing, Nothing)

        'DX Add-in Colors
        PalColorTornadoSensitivityBarPrimary.SetDefaultColorButtonCaption(DefaultButtonCaption)
        ' The complementary sensitivity bar has its own picker and its own default caption,
        ' separate from the primary bar.
        PalColorTornadoSensitivityBarComplementary.SetDefaultColorButtonCaption(DefaultButtonCaption)
        ' The scenario comparison bar colour is independent of both sensitivity bar colours.
        PalColorTornadoScenarioBar.SetDefaultColorButtonCaption(DefaultButtonCaption)

        'DX Trend tab page (Appearance tab, DXTabIndex = 2)
        'DX Controls are added to the tab page in the expected order

        'DX Add-in combos
        Dim trendCenterlineStatisticDisplayTextDelegate As PalEnumCombo.DisplayTextDelegate = Function(p_Value As Integer) EnumText.SummaryGraphCenterlineStatistic(m_Context, CType(p_Value, SummaryGraphCenterlineStatistic))
        ' Both delegates are created once and shared by the trend and box-plot combos. The
        ' combos store plain integers, and each delegate casts the value back to its enum to
        ' get the localized text. An integer with no matching enum member still reaches the
        ' text function as a cast value.
        Dim summaryGraphRangeDisplayTextDelegate As PalEnumCombo.DisplayTextDelegate = Function(p_Value As Integer) EnumText.SummaryGraphRange(m_Context, CType(p_Value, SummaryGraphRange))

        'DX Trend Automatic Colors (DX-Name = Group-Trend-Automatic-Colors)
        Localizer.SetControlText(DXGroupTrendAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Centerline (DX-Name = Label-Trend-Centerline-Color)
        'DX double-click on text to get to the identifier: TrendCenter
        Localizer.SetControlText(DXLabelTrendCenterlineColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Inner band (DX-Name = Label-Trend-Inner-Band-Color)
        'DX double-click on text to get to the identifier: TrendInner
        Localizer.SetControlText(DXLabelTrendInnerBandColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Outer band (DX-Name = Label-Trend-Outer-Band-Color)
        'DX double-click on text to get to the identifier: TrendOuter
        Localizer.SetControlText(DXLabelTrendOuterBandColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Sample path (DX-Name = Label-Trend-Sample-Path-Color)
        'DX double-click on text to get to the identifier: TrendSample
        Localizer.SetControlText(DXLabelTrendSamplePathColor, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Historical (DX-Name = Label-Trend-Historical-Data-Color)
        'DX double-click on text to get to the identifier: TrendHist
        Localizer.SetControlText(DXLabelTrendHistoricalDataColor, Nothing, Nothing, Nothing, Nothing, Nothing)

        'DX Trend Statistics (DX-Name = Group-Trend-Statistics)
        Localizer.SetControlText(DXGroupTrendStatistics, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Centerline Statistic(DX-Name = Label-Trend-Centerline-Statistic)
        'DX double-click on text to get to the identifier: TrendCenter
        Localizer.SetControlText(DXLabelTrendCenterlineStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalEnumComboTrendCenterlineStatistic.ConfigureEnumItems(trendCenterlineStatisticDisplayTextDelegate, New Integer() {SummaryGraphCenterlineStatistic.Mean, SummaryGraphCenterlineStatistic.Median, SummaryGraphCenterlineStatistic.Mode})
        'DX Inner Band (DX-Name = Label-Trend-Inner-Band-Statistic)
        'DX double-click on text to get to the identifier: TrendInner
        Localizer.SetControlText(DXLabelTrendInnerBandStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalEnumComboTrendInnerBandStatistic.ConfigureEnumItems(summaryGraphRangeDisplayTextDelegate, New Integer() {SummaryGraphRange.P25P75, SummaryGraphRange.P10P90, SummaryGraphRange.P5P95, SummaryGraphRange.P1P99, SummaryGraphRange.MinMax, SummaryGraphRange.SD1, SummaryGraphRange.SD2, SummaryGraphRange.SD3})
        'DX Outer Band (DX-Name = Label-Trend-Outer-Band-Statistic)
        'DX double-click on text to get to the identifier: TrendOuter
        Localizer.SetControlText(DXLabelTrendOuterBandStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Add-in Combos
        PalEnumComboTrendOuterBandStatistic.ConfigureEnumItems(summaryGraphRangeDisplayTextDelegate, New Integer() {SummaryGraphRange.P25P75, SummaryGraphRange.P10P90, SummaryGraphRange.P5P95, SummaryGraphRange.P1P99, SummaryGraphRange.MinMax, SummaryGraphRange.SD1, SummaryGraphRange.SD2, SummaryGraphRange.SD3})

        'DX Trend Display (DX-Name = Group-Trend-Display)
        Localizer.SetControlText(DXGroupTrendDisplay, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Display Legend (DX-Name = Check-Trend-Display-Legend)
        'DX double-click on text to get to the identifier: TrendHist
        Localizer.SetControlText(DXCheckTrendDisplayLegend, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The five trend colour pickers correspond one to one with the five colour labels
        ' localized above.
        PalColorTrendCenterline.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorTrendInnerBand.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorTrendOuterBand.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorTrendSamplePath.SetDefaultColorButtonCaption(DefaultButtonCaption)
        PalColorTrendHistoricalData.SetDefaultColorButtonCaption(DefaultButtonCaption)


        'DX Common Appearance tab page (Appearance tab, DXTabIndex = 3)
        'DX Controls are added to the tab page in the expected order

        'DX Tick Orientation (DX-Name = GroupCommon-Tick-Orientation)
        Localizer.SetControlText(DXGroupCommonTickOrientation, Nothing, Nothing, Nothing, Nothing, Nothing)
        'DX Radio Choices (DX-Name = RadioGroup-Common-Tick-Orientation)
        Localizer.SetRadioButtonItems(PalRadioGroupCommonTickOrientation, New String() {"Horizontal", "Vertical"})

        'DX Scatter tab page (Scatter tab, DXTabIndex = 4)
        'DX Note that the Scatter tab page is licensed under PalPack feature 34 (Pack_ScatterPlot). Accordingly:
        DXTabPageScatter.PageEnabled = m_Context.PackFeatureIsLicensed(PackFeature.PackScatterPlots)
        ' On an unlicensed page none of the captions, legend combos or default-colour captions
        ' below are set. The only change is the licensing note. Code that later reads these
        ' controls cannot assume they were configured.
        If DXTabPageScatter.PageEnabled Then
            'DX Scatter Automatic Colors (DX-Name = Group-Scatter-Automatic-Colors)
            Localizer.SetControlText(DXGroupScatterAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Scatter Normal Color (DX-Name = Label-Scatter-Noraml-Color)
            'DX double-click on text to get to the identifier: ScatterNorm
            Localizer.SetControlText(DXLabelScatterNormalColor, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Scatter Highlight Primary Color (DX-Name = Label-Scatter-Hightlight-Primary-Color)
            'DX double-click on text to get to the identifier: ScatterHigh
            Localizer.SetControlText(DXLabelScatterHighlightPrimaryColor, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Scatter Highlight Secondary Color (DX-Name = Label-Scatter-Highlight-Secondary-Color)
            'DX double-click on text to get to the identifier: ScatterSecondarys
            Localizer.SetControlText(DXLabelScatterHighlightSecondaryColor, Nothing, Nothing, Nothing, Nothing, Nothing)

            'DX Display (DX-Name = Group-Scatter-Display)
            Localizer.SetControlText(DXGroupScatterDisplay, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Scatter Display Delimiters (DX-Name = Check-Scatter-Display-Delimiters)
            Localizer.SetControlText(DXCheckScatterDisplayDelimiters, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Display Legend (DX-Name = Check-Scatter-Display-Legend)
            'DX double-click on text to get to the identifier: ScatterLegend
            Localizer.SetControlText(DXCheckScatterDisplayLegend, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Add-in combos
            PalEnumComboScatterLegendView.ConfigureLocalizedEnumItems(m_Context, New Object() {GraphLegendView.Simple, GraphLegendView.StatisticsTable, GraphLegendView.StatisticsGrid, GraphLegendView.DataGrid})

            'DX Add-in Colors
            PalColorScatterNormal.SetDefaultColorButtonCaption(DefaultButtonCaption)
            PalColorScatterHighlightPrimary.SetDefaultColorButtonCaption(DefaultButtonCaption)
            PalColorScatterHighlightSecondary.SetDefaultColorButtonCaption(DefaultButtonCaption)
        Else
            ' The page stays in the tab strip but is disabled, and a note is added to explain
            ' why it is unavailable.
            AddLicensingNoteToTabPage(DXTabPageScatter)
        End If

        'DX BoxPlot tab page (BoxPlot tab, DXTabIndex = 5)
        'DX Note that the Boxplot tab page is licensed under PalPack feature 15 (Pack_RISKGraphing). Accordingly:
        DXTabPageBoxplot.PageEnabled = m_Context.PackFeatureIsLicensed(PackFeature.Pack_RISKGraphing)

        ' Box plot and letter value are both gated on Pack_RISKGraphing, so the two pages are
        ' always enabled or disabled together.
        If DXTabPageBoxplot.PageEnabled Then

            'DX Controls are added to the tab page in the expected order

            'DX BoxPlot Automatic Colors (DX-Name = Group-Boxplot-Automatic-Colors)
            Localizer.SetControlText(DXGroupBoxplotAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Color of boxes (DX-Name = Label-Boxplot-Box-Fill_Color)
            'DX double-click on text to get to the identifier: BoxplotBox
            Localizer.SetControlText(DXLabelBoxplotBoxFillColor, Nothing, Nothing, Nothing, Nothing, Nothing)

            'DX BoxPlot Statistics (DX-Name = Group-Boxplot-Statistics)
            Localizer.SetControlText(DXGroupBoxplotStatistics, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Centerline (DX-Name = Label-Boxplot-Centerline-Statistic)
            'DX double-click on text to get to the identifier: BoxplotCenter
            Localizer.SetControlText(DXLabelBoxplotCenterlineStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Add-in comnbos
            PalEnumComboBoxplotCenterlineStatistic.ConfigureEnumItems(trendCenterlineStatisticDisplayTextDelegate, New Integer() {SummaryGraphCenterlineStatistic.Mean, SummaryGraphCenterlineStatistic.Median, SummaryGraphCenterlineStatistic.Mode})

            'DX Inner band (DX-Name = Label-Boxplot-Inner-Band-Statistic)
            'DX double-click on text to get to the identifier: BoxplotInner
            Localizer.SetControlText(DXLabelBoxplotInnerBandStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Add-in comnbos
            PalEnumComboBoxplotInnerBandStatistic.ConfigureEnumItems(summaryGraphRangeDisplayTextDelegate, New Integer() {0, 1, 2, 3, 4})

            'DX Outer Range (DX-Name = Label-Boxplot-Outer-Band-Statistic)
            'DX double-click on text to get to the identifier: BoxplotOuter
            Localizer.SetControlText(DXLabelBoxplotOuterBandStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Add-in comnbos
            PalEnumComboBoxplotOuterBandStatistic.ConfigureEnumItems(summaryGraphRangeDisplayTextDelegate, New Integer() {0, 1, 2, 3, 4})

            'DX Boxplot Display (DX-Name = Group-Boxplot-Display)
            Localizer.SetControlText(DXGroupBoxplotDisplay, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Display Legend(DX-Name = Check-Boxplot-Display-Legend)
            'DX double-click on text to get to the identifier: BoxplotLegend
            Localizer.SetControlText(DXCheckBoxplotDisplayLegend, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Show labels near centerline (DX-Name = Check-Boxplot-Display-Centerline-Labels)
            'DX double-click on text to get to the identifier: BoxplotCenter
            Localizer.SetControlText(DXCheckBoxplotDisplayCenterlineLabels, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Display outliers (DX-Name = Check-Boxplot-Display-Outliers)
            'DX double-click on text to get to the identifier: BoxplotOut
            Localizer.SetControlText(DXCheckBoxplotDisplayOutliers, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Add-in comnbos
            'DX for the Legend View combo, the first enum value when combined with a legend title is squeezing out all the detailed information.
            PalEnumComboBoxplotLegendView.ConfigureLocalizedEnumItems(m_Context, New Object() {GraphLegendView.Simple, GraphLegendView.StatisticsTable, GraphLegendView.StatisticsGrid})

            'DX Add-in Colors
            PalColorBoxplotBoxFill.SetDefaultColorButtonCaption(DefaultButtonCaption)
        Else
            ' The unlicensed box-plot page is kept and disabled, with the licensing note
            ' added, in the same way as the scatter page.
            AddLicensingNoteToTabPage(DXTabPageBoxplot)
        End If


        'DX LetterValue tab page (LetterValue tab, DXTabIndex = 6)
        'DX Note that the Letter Value tab page is licensed under PalPack feature 16 (Pack_RISKGraphing). Accordingly:
        DXTabPageLetterValue.PageEnabled = m_Context.PackFeatureIsLicensed(PackFeature.Pack_RISKGraphing)
        ' This is the same feature flag as the box-plot page, so this branch is taken exactly
        ' when the box-plot branch above was.
        If DXTabPageLetterValue.PageEnabled Then

            'DX Controls are added to the tab page in the expected order

            'DX Letter Value Automatic Colors (DX-Name = Group-LetterValue-Automatic-Colors)
            Localizer.SetControlText(DXGroupLetterValueAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Color of boxes (DX-Name = Label-LetterValue-Box-Fill-Color)
            'DX double-click on text to get to the identifier: LetterValueBox
            Localizer.SetControlText(DXLabelLetterValueBoxFillColor, Nothing, Nothing, Nothing, Nothing, Nothing)

            'DX Letter Value Display (DX-Name = Group-LetterValue-Display)
            Localizer.SetControlText(DXGroupLetterValueDisplay, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Display Legend (DX-Name = Check-LetterValue-Display-legend)
            'DX double-click on text to get to the identifier: LetterValueLegend
            Localizer.SetControlText(DXCheckLetterValueDisplayLegend, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Show labels near centerline (DX-Name = Check-LetterValue-Display-Centerline-Labels)
            'DX double-click on text to get to the identifier: LetterValueCenter
            Localizer.SetControlText(DXCheckLetterValueDisplayCenterlineLabels, Nothing, Nothing, Nothing, Nothing, Nothing)
            'DX Add-in comnbos
            'DX for the Legend View combo, the first enum value when combined with a legend title is squeezing out all the detailed information.
            PalEnumComboLetterValueLegendView.ConfigureLocalizedEnumItems(m_Context, New Object() {GraphLegendView.Simple, GraphLegendView.StatisticsTable, GraphLegendView.StatisticsGrid})

            'DX Add-in Colors
            PalColorLetterValueBoxFill.SetDefaultColorButtonCaption(DefaultButtonCaption)
        Else
            ' The unlicensed letter-value page is handled the same way as the box-plot and
            ' scatter pages.
            AddLicensingNoteToTabPage(DXTabPageLetterValue)
        End If

        'DX Gantt Tab page (Gantt tab, DXTabIndex = 7)
        'DX Note that the Gantt tab is only visible when in the SRA context

        If m_Context.IsVisibleSRA() Then

            'DX Note that the Gantt chart is licensed under PalPack feature 27 (Pack_SRAProject). Accordingly:
            DXTabPageGantt.PageEnabled = m_Context.PackFeatureIsLicensed(PackFeature.Pack_SRAProject)
            ' The Gantt controls are localized and configured only when the page is both
            ' visible in this edition and licensed. Otherwise they keep their designer state.
            If DXTabPageGantt.PageEnabled Then
                'DX Controls are added to the tab page in the expected order

                'DX Gantt Automatic Colors(DX-Name = Group-Gantt-Automatic-Colors)
                Localizer.SetControlText(DXGroupGanttAutomaticColors, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Standard mode original task colour (DX-Name = Label-Gantt-Mode-Standard)
                Localizer.SetControlText(DXLabelGanttModeStandard, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Standard mode original header (DX-Name = Label-Gantt-Standard-Original-Task-Color)
                Localizer.SetControlText(DXLabelGanttModeStandardOriginal, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Standard mode iteration header (DX-Name = Label-Gantt-Standard-Iteration-Task-Color)
                Localizer.SetControlText(DXLabelGanttModeStandardIteration, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Standard Summary task (DX-Name = Label-Gantt-Summary-Task-Standard-Color)
                Localizer.SetControlText(DXLabelGanttSummaryTaskStandardColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Standard task(DX-Name = Label-Gantt-Task-Standard-Color)
                Localizer.SetControlText(DXLabelGanttTaskStandardColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Baseline color task(DX-Name = Label-Gantt-Baseline-Standard-Color)
                Localizer.SetControlText(DXLabelGanttBaselineStandardColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Probabilistic mode original task colour (DX-Name = Label-Gantt-Mode-Probabilistic)
                Localizer.SetControlText(DXLabelGanttModeProbabilistic, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Probabilistic mode original header (DX-Name = Label-Gantt-Probabilistic-Original-Task-Color)
                Localizer.SetControlText(DXLabelGanttModeProbabilisticOriginal, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Probabilistic mode iteration header (DX-Name = Label-Gantt-Probabilistic-Iteration-Task-Color)
                Localizer.SetControlText(DXLabelGanttModeProbabilisticIteration, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Probabilistic Summary task (DX-Name = Label-Gantt-Summary-Task-Probabilistic-Color)
                Localizer.SetControlText(DXLabelGanttSummaryTaskProbabilisticColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Probabilistic task(DX-Name = Label-Gantt-Task-Probabilistic-Color)
                Localizer.SetControlText(DXLabelGanttTaskProbabilisticColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX Probabilistic bar color (DX-Name = Label-Gantt-Probabilistic---Bar-Color)
                'DX double-click on text to get to the identifier: GanttProbAutoBar
                Localizer.SetControlText(DXLabelGanttProbabilisticBarColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX probabilistic tails color (Label-Gantt-Task-Probabilistic-Tails-Color)
                Localizer.SetControlText(DXLabelGanttTaskProbabilisticTailsColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX probabilistic markers color (Label-Gantt-Task-Probabilistic-Markers-Color)
                Localizer.SetControlText(DXLabelGanttTaskProbabilisticMarkersColor, Nothing, Nothing, Nothing, Nothing, Nothing)
                'Critical Path group
                Localizer.SetControlText(DXGroupCriticalPath, Nothing, Nothing, Nothing, Nothing, Nothing)
                'original header (DX-Name = Label-Gantt-Original-Task-Color)
                Localizer.SetControlText(DXLabelCriticalPathOriginalTasks, Nothing, Nothing, Nothing, Nothing, Nothing)
                'iteration header (DX-Name = Label-Gantt-Iteration-Task-Color)
                Localizer.SetControlText(DXLabelCriticalPathIterationTasks, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The critical-path pattern label has no designer name comment. It is
                ' localized together with the rest of the critical-path group.
                Localizer.SetControlText(DXLabelCriticalPathPattern, Nothing, Nothing, Nothing, Nothing, Nothing)
                Localizer.SetControlText(DXLabelCriticalPathColor, Nothing, Nothing, Nothing, Nothing, Nothing)

                'DX Gantt Statistics (DX-Name = Group-Gantt-Statistics)
                Localizer.SetControlText(DXGroupGanttStatistics, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The midpoint label belongs to the Gantt statistics group localized just
                ' above it.
                Localizer.SetControlText(DXLabelGanttMiddlePoint, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The Gantt midpoint can only be the mean or the mode.
                PalEnumComboGanttMiddlePoint.ConfigureLocalizedEnumItems(m_Context, New Object() {DistributionStatistic.Mean, DistributionStatistic.Mode})
                ' Mean is preselected so the combo starts with a value before anything else
                ' sets it.
                PalEnumComboGanttMiddlePoint.SelectedEnum = DistributionStatistic.Mean
                ' One label serves both the start tail combo and the finish tail combo that
                ' follow.
                Localizer.SetControlText(DXLabelGanttPTails, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The preset start tails run from 1% to 50%, and the finish presets below run
                ' from 50% to 99%, so 50% appears in both lists.
                PalComboGanttStartPTail.Properties.Items.AddRange(New Object() {"1%", "5%", "10%", "25%", "50%"})
                ' The text is read as a fraction bounded to 0–1 and shown as a percentage, so
                ' "5%" stands for 0.05. Percent entry is always accepted for this field.
                PalComboGanttStartPTail.Manager.ConfigureDoubleField(m_Context, Localizer.ValidationName(PalComboGanttStartPTail), TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False)
                ' The finish presets begin at 50%, the value where the start presets end.
                PalComboGanttFinishPTail.Properties.Items.AddRange(New Object() {"50%", "75%", "90%", "95%", "99%"})
                ' The finish tail has the same 0–1 fractional range and percent handling as
                ' the start tail. The bounds are configured separately on each field.
                PalComboGanttFinishPTail.Manager.ConfigureDoubleField(m_Context, Localizer.ValidationName(PalComboGanttFinishPTail), TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False)

                'DX Gantt Display (DX-Name = Group-Gantt-Display)
                Localizer.SetControlText(DXGroupGanttDisplay, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX semi-transparent colors (DX-Name = Check-Gantt-Display-Semi-Transparent-Colors)
                Localizer.SetControlText(DXCheckGanttDisplaySemiTransparentColors, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX task names (DX-Name = Check-Gantt-Display-Task-Names)
                Localizer.SetControlText(DXCheckGanttDisplayTaskNames, Nothing, Nothing, Nothing, Nothing, Nothing)
                'DX critical path (DX-Name = Check-Gantt-Display-Critical-Path)
                Localizer.SetControlText(DXCheckGanttDisplayCriticalPath, Nothing, Nothing, Nothing, Nothing, Nothing)

                'DX Add-in Colors
                PalColorGanttSummaryTaskStandardOriginal.SetDefaultColorButtonCaption(DefaultButtonCaption)
                ' The Gantt pickers come in standard and probabilistic pairs, each for
                ' original and iteration tasks, followed by the baseline, probabilistic bar,
                ' tails, markers and critical-path colours. Every one of them gets the same
                ' default caption.
                PalColorGanttSummaryTaskProbabilisticOriginal.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttSummaryTaskStandardIteration.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttSummaryTaskProbabilisticIteration.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskStandardOriginal.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskProbabilisticOriginal.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskStandardIteration.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskProbabilisticIteration.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskBaselineOriginal.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskProbabilisticBar.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskProbabilisticTails.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorGanttTaskProbabilisticMarkers.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorCriticalPathOriginalTasks.SetDefaultColorButtonCaption(DefaultButtonCaption)
                PalColorCriticalPathIterationTasks.SetDefaultColorButtonCaption(DefaultButtonCaption)

            Else
                ' Inside the project-schedule edition an unlicensed Gantt page stays in the
                ' tab strip, disabled and carrying the licensing note. This differs from the
                ' other editions, where the page is removed.
                AddLicensingNoteToTabPage(DXTabPageGantt)
            End If
        Else
            'Gantt Charts are part of SRA only, make tab invisible
            DXTabPageGantt.PageEnabled = False
            ' Outside the project-schedule edition the Gantt page is taken out of TabPages,
            ' not just disabled, so it never appears in the tab strip. Because this runs
            ' before the DefaultTabName lookup below, that lookup cannot select a removed
            ' Gantt page.
            DXTabMain.TabPages.Remove(DXTabPageGantt)
        End If

        ' The default "" and any whitespace-only name skip the lookup entirely, so callers
        ' that pass no tab name get the designer's initial selection.
        If Not String.IsNullOrWhiteSpace(DefaultTabName) Then
            ' When two pages share a caption, FirstOrDefault takes the first one in TabPages
            ' order. When none matches it returns Nothing, and the selection is left alone.
            Dim defaultTab As DevExpress.XtraTab.XtraTabPage = DXTabMain.TabPages.FirstOrDefault(Function(t) t.Text = DefaultTabName)
            ' The lookup matches the displayed caption, which SetTabCaptions has already
            ' localized, so DefaultTabName must be the caption in the current UI language. The
            ' comparison is exact and case-sensitive. If no page matches, the tab the designer
            ' left selected stays selected.
            If defaultTab IsNot Nothing Then DXTabMain.SelectedTabPage = defaultTab
        End If

    End Sub
#End Region

End Class
