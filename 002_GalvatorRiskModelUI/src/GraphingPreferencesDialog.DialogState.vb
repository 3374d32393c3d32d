Imports Galvator.DT.Core.Extensions
Imports Galvator.DT.CoreUI.Extensions
Imports Galvator.Risk.Main.Extensions
Imports DevExpress.XtraGrid.Native

'// NOTE:
'// Read/write to GraphingPreferences object was split up into the three methods below
'//(rather than using a single "OnRead/WriteFromGraphingPreferences" method because the
'// latter was too long)
Partial Public Class GraphingPreferencesDialog

    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IGraphingPreferencesDialog

#Region " Get/Set Dialog State "

    '// Read values from the specified GraphingPreferences object and display them in this dialog box
    Sub SetDialogState(ByVal p_Preferences As Main.GraphingPreferences) Implements MainUI.IGraphingPreferencesDialog.SetDialogState

        With p_Preferences
            Try
                ' The flag is raised inside the Try so the Finally always clears it, even if a
                ' SelectedEnum setter throws part way through. While it is set, change
                ' handlers that check it do not react to the values being loaded here.
                m_PreventEvents = True

                '// --------------------------------------------
                '// Distribution page
                '// --------------------------------------------

                '// AutomaticColor and color pickers
                PalColorDistributionSimulatedOutput.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.DistSimulatedOutput)
                ' Each color picker takes two values. DefaultColor gets the one-argument
                ' AutomaticColor, and Color gets the form called with False. Only the False
                ' form is written back in GetDialogState, so DefaultColor is display-only in
                ' this dialog.
                PalColorDistributionSimulatedInput.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.DistSimulatedInput)
                PalColorDistributionInputOverlay.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.DistInputOverlay)
                PalColorDistributionTheoretical.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.DistTheoreticalDistribution)
                PalColorDistributionRISKOptimizerOriginal.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.DistRISKOptimizerOriginal)

                '// Explicit color
                PalColorDistributionSimulatedOutput.Color = .AutomaticColor(Main.AutomaticGraphColor.DistSimulatedOutput, False)
                PalColorDistributionSimulatedInput.Color = .AutomaticColor(Main.AutomaticGraphColor.DistSimulatedInput, False)
                PalColorDistributionInputOverlay.Color = .AutomaticColor(Main.AutomaticGraphColor.DistInputOverlay, False)
                PalColorDistributionTheoretical.Color = .AutomaticColor(Main.AutomaticGraphColor.DistTheoreticalDistribution, False)
                PalColorDistributionRISKOptimizerOriginal.Color = .AutomaticColor(Main.AutomaticGraphColor.DistRISKOptimizerOriginal, False)

                PalEnumComboDistributionPreferredFormat.SelectedEnum = .DistPreferredFormat
                PalEnumComboDistributionCumulativeOverlay.SelectedEnum = .DistSecondaryAxisOverlay

                '// 353 Developer Suppression
                PalComboDistNumHistogramBins_Value = .DistNumHistogramBins

                DXCheckDistributionDisplayDelimiters.Checked = .DistDisplayDelimiters
                ' Inside this nested With, a leading dot refers to PopupInfo, not to the
                ' preferences. That is why the preference properties are qualified with
                ' p_Preferences here.
                With PalDistDelimiterEditor.PopupInfo
                    .LeftPercentile = p_Preferences.DistLeftDelimiter
                    .RightPercentile = p_Preferences.DistRightDelimiter
                    .MaxNumCurves = p_Preferences.DistNumDelimitedCurves
                End With

                '// 1983 -- If DistLegendView is disabled using the ConfigurationManager, the value
                '// of DistLegendView could be GraphLegendView.None, which is not one of the
                '// allowed values for the PalEnumComboGraphLegendView combo box and will cause
                '// an exception within the SelectedEnum setter.  So, to be safe, if the value is
                '// not one of the allowed values, then set the combo box to the default value
                '// (GraphLegendView.Top), which is the same default value that would have been
                '// set if the legend were disabled within the configuration file.
                DXCheckDistributionDisplayLegend.Checked = (.DistLegendView <> Main.GraphLegendView.None)
                ' The legend check box and combo together encode one value. None clears the
                ' check box and shows Top in the combo. For example, a stored DistLegendView
                ' of None shows an unchecked box with Top selected, and saving without changes
                ' writes None back.
                PalEnumComboDistributionLegendView.SelectedEnum = If(.DistLegendView = Main.GraphLegendView.None,
                                                                     CInt(Main.GraphLegendView.StatisticsGrid), CInt(.DistLegendView))

                PalDistLegendStatisticsEditor.PopupInfo.LegendStatisticsDefinition = .DistLegendTableDefinition
                DXCheckDistributionDisplayMarkers.Checked = .DistMarkersEnabled
                PalDistMarkedValuesEditor.PopupInfo.MarkerDefinition = .DistMarkerDefinition
                '// CHANGED 453.. had this check box in PalGraphSettingsEditor.. moved to here
                DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Checked = .DistSuppressNonCumulativeYAxis

                '// --------------------------------------------
                '// Tornado page
                '// --------------------------------------------

                PalColorTornadoSensitivityBarPrimary.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TornadoSensitivityBarPrimary)
                PalColorTornadoSensitivityBarComplementary.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TornadoSensitivityBarComplementary)
                PalColorTornadoScenarioBar.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TornadoScenarioBar)

                PalColorTornadoSensitivityBarPrimary.Color = .AutomaticColor(Main.AutomaticGraphColor.TornadoSensitivityBarPrimary, False)
                PalColorTornadoSensitivityBarComplementary.Color = .AutomaticColor(Main.AutomaticGraphColor.TornadoSensitivityBarComplementary, False)
                PalColorTornadoScenarioBar.Color = .AutomaticColor(Main.AutomaticGraphColor.TornadoScenarioBar, False)

                ' This value comes from m_DefaultSensitivitySettings, not from p_Preferences.
                ' GetDialogState does not copy it into the preferences. That store is saved
                ' only by CommitChangesToSensitivityAndScenarioDefaults.
                PalEnumComboTornadoSensitivityCalculationMethod.SelectedEnum = m_DefaultSensitivitySettings.CalculationMethod

                '// --------------------------------------------
                '// Trend page
                '// --------------------------------------------

                PalColorTrendCenterline.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TrendCenterline)
                PalColorTrendInnerBand.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TrendInnerBand)
                PalColorTrendOuterBand.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TrendOuterBand)
                PalColorTrendSamplePath.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TrendSamplePath)
                PalColorTrendHistoricalData.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.TrendHistoricalData)

                PalColorTrendCenterline.Color = .AutomaticColor(Main.AutomaticGraphColor.TrendCenterline, False)
                PalColorTrendInnerBand.Color = .AutomaticColor(Main.AutomaticGraphColor.TrendInnerBand, False)
                PalColorTrendOuterBand.Color = .AutomaticColor(Main.AutomaticGraphColor.TrendOuterBand, False)
                PalColorTrendSamplePath.Color = .AutomaticColor(Main.AutomaticGraphColor.TrendSamplePath, False)
                PalColorTrendHistoricalData.Color = .AutomaticColor(Main.AutomaticGraphColor.TrendHistoricalData, False)

                PalEnumComboTrendCenterlineStatistic.SelectedEnum = .TrendCenterline
                PalEnumComboTrendInnerBandStatistic.SelectedEnum = .TrendInnerRange
                PalEnumComboTrendOuterBandStatistic.SelectedEnum = .TrendOuterRange
                DXCheckTrendDisplayLegend.Checked = .TrendDisplayLegend

                '// --------------------------------------------
                '// Scatterplot page
                '// (because this page happens to not be a tab page,
                '// these elements can exist even without a scenario
                '// window, and therefore we need to check for null references)
                If DXTabPageScatter.PageEnabled Then
                    '//Scatterplot colors
                    PalColorScatterNormal.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.ScatterNormal)
                    PalColorScatterHighlightPrimary.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.ScatterHighlightPrimary)
                    PalColorScatterHighlightSecondary.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.ScatterHighlightSecondary)
                    PalColorScatterNormal.Color = .AutomaticColor(Main.AutomaticGraphColor.ScatterNormal, False)
                    PalColorScatterHighlightPrimary.Color = .AutomaticColor(Main.AutomaticGraphColor.ScatterHighlightPrimary, False)
                    PalColorScatterHighlightSecondary.Color = .AutomaticColor(Main.AutomaticGraphColor.ScatterHighlightSecondary, False)

                    DXCheckScatterDisplayDelimiters.Checked = .ScatterDisplayDelimiters
                    '//2356 Remove allowance for iteration numbers and relative iteration numbers in scatterplot legends
                    '// If ScatterDelimLegendView is disabled using the ConfigurationManager, the value of
                    '// ScatterDelimLegendView could be GraphLegendView.None, which is not one of the
                    '// allowed values for the PalEnumComboGraphLegendView combo box and will cause
                    '// an exception within the SelectedEnum setter.  So, to be safe, if the value is
                    '// not one of the allowed values, then set the combo box to the default value
                    '// (GraphLegendView.Top), which is the same default value that would have been
                    '// set if the legend were disabled within the configuration file.
                    DXCheckScatterDisplayLegend.Checked = (.ScatterLegendView <> Main.GraphLegendView.None)
                    ' Same mapping as the distribution legend: None clears the check box and
                    ' shows Top.
                    PalEnumComboScatterLegendView.SelectedEnum = If(.ScatterLegendView = Main.GraphLegendView.None,
                                                                    CInt(Main.GraphLegendView.StatisticsGrid),
                                                                    CInt(.ScatterLegendView))
                End If

                '// --------------------------------------------
                '// Box plot
                If DXTabPageBoxplot.PageEnabled Then
                    ' Box plot and letter value pages each have a single fill color, read in
                    ' the same default and explicit pair as the other pages.
                    PalColorBoxplotBoxFill.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.Boxplot)
                    PalColorBoxplotBoxFill.Color = .AutomaticColor(Main.AutomaticGraphColor.Boxplot, False)

                    PalEnumComboBoxplotCenterlineStatistic.SelectedEnum = .BoxPlotCenterline
                    PalEnumComboBoxplotInnerBandStatistic.SelectedEnum = .BoxPlotInnerRange
                    PalEnumComboBoxplotOuterBandStatistic.SelectedEnum = .BoxPlotOuterRange

                    DXCheckBoxplotDisplayLegend.Checked = .BoxPlotDisplayLegend
                    DXCheckBoxplotDisplayCenterlineLabels.Checked = .BoxPlotDisplayCenterlineLabels
                    DXCheckBoxplotDisplayOutliers.Checked = .BoxPlotDisplayOutliers
                    ' Unlike the distribution and scatter legends, None falls back to Bottom
                    ' here. The check box is read from BoxPlotDisplayLegend, not derived from
                    ' the legend view.
                    PalEnumComboBoxplotLegendView.SelectedEnum =
                        If(.BoxPlotLegendView = Main.GraphLegendView.None,
                           CInt(Main.GraphLegendView.Simple),
                           CInt(.BoxPlotLegendView))
                End If

                '// --------------------------------------------
                '// Letter value box plot
                If DXTabPageLetterValue.PageEnabled Then
                    PalColorLetterValueBoxFill.DefaultColor = .AutomaticColor(Main.AutomaticGraphColor.LetterValue)
                    PalColorLetterValueBoxFill.Color = .AutomaticColor(Main.AutomaticGraphColor.LetterValue, False)

                    DXCheckLetterValueDisplayCenterlineLabels.Checked = .LetterValueDisplayCenterlineLabels
                    DXCheckLetterValueDisplayLegend.Checked = .LetterValueDisplayLegend
                    ' Falls back to Bottom, like the box plot. The check box is read from
                    ' LetterValueDisplayLegend.
                    PalEnumComboLetterValueLegendView.SelectedEnum =
                        If(.LetterValueLegendView = Main.GraphLegendView.None,
                           CInt(Main.GraphLegendView.Simple),
                           CInt(.LetterValueLegendView))
                End If

                '//--------------------------------------------
                '// Gantt page
                '// (because this page happens to not be a tab page,
                '// these elements can exist even without a scenario
                '// window, and therefore we need to check for null references)
                If DXTabPageGantt.PageEnabled Then

                    ' GanttSemiTransparentColors is captured before the SetGanttColors calls.
                    ' It is applied to its check box only after every Gantt color is in place.
                    Dim verifiedOriginalSemiTransparentColorsDisplay As Boolean
                    verifiedOriginalSemiTransparentColorsDisplay = .GanttSemiTransparentColors
                    m_GanttPreferences = p_Preferences

                    '// Because of the need to verify original SemiTransparentColorsDisplay,
                    '// this procedure cannot be called before verification of semitransparency

                    SetGanttColors(PalColorGanttSummaryTaskStandardOriginal, Main.AutomaticGraphColor.GanttSummaryTaskStandardOriginal)
                    SetGanttColors(PalColorGanttSummaryTaskProbabilisticOriginal, Main.AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal)
                    SetGanttColors(PalColorGanttSummaryTaskStandardIteration, Main.AutomaticGraphColor.GanttSummaryTaskStandardIteration)
                    SetGanttColors(PalColorGanttSummaryTaskProbabilisticIteration, Main.AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration)
                    SetGanttColors(PalColorGanttTaskStandardOriginal, Main.AutomaticGraphColor.GanttTaskStandardOriginal)
                    SetGanttColors(PalColorGanttTaskProbabilisticOriginal, Main.AutomaticGraphColor.GanttTaskProbabilisticOriginal)
                    SetGanttColors(PalColorGanttTaskStandardIteration, Main.AutomaticGraphColor.GanttTaskStandardIteration)
                    SetGanttColors(PalColorGanttTaskProbabilisticIteration, Main.AutomaticGraphColor.GanttTaskProbabilisticIteration)
                    SetGanttColors(PalColorGanttTaskBaselineOriginal, Main.AutomaticGraphColor.GanttTaskBaselineOriginal)
                    SetGanttColors(PalColorGanttTaskProbabilisticBar, Main.AutomaticGraphColor.GanttTaskProbabilisticBar)
                    SetGanttColors(PalColorGanttTaskProbabilisticTails, Main.AutomaticGraphColor.GanttTaskProbabilisticTails)
                    SetGanttColors(PalColorGanttTaskProbabilisticMarkers, Main.AutomaticGraphColor.GanttTaskProbabilisticMarkers)

                    ' Critical path colors use their own properties rather than an
                    ' AutomaticGraphColor entry. They follow the same pattern: DefaultColor
                    ' from the plain read, Color from the read with False.
                    PalColorCriticalPathOriginalTasks.DefaultColor = .GanttCriticalPathOriginalTasksColor
                    PalColorCriticalPathOriginalTasks.Color = .GanttCriticalPathOriginalTasksColor(False)
                    PalColorCriticalPathIterationTasks.DefaultColor = .GanttCriticalPathIterationTasksColor
                    PalColorCriticalPathIterationTasks.Color = .GanttCriticalPathIterationTasksColor(False)
                    PalFillStyleOriginalTasksPattern.SelectedItem = .GanttCriticalPathOriginalTasksPattern
                    PalFillStyleIterationTasksPattern.SelectedItem = .GanttCriticalPathIterationTasksPattern

                    PalEnumComboGanttMiddlePoint.SelectedEnum = .GanttMiddlePointMarker
                    ' The tails go through the combo's Manager as doubles. They are read back
                    ' with ReadDoubleFromControl in GetDialogState, so both directions use the
                    ' same conversion.
                    PalComboGanttStartPTail.Manager().WriteDoubleToControl(.GanttLowerPTail)
                    PalComboGanttFinishPTail.Manager().WriteDoubleToControl(.GanttUpperPTail)
                    ' Uses the value captured before the color calls, not a fresh read of
                    ' GanttSemiTransparentColors.
                    DXCheckGanttDisplaySemiTransparentColors.Checked = verifiedOriginalSemiTransparentColorsDisplay
                    DXCheckGanttDisplayTaskNames.Checked = .GanttDisplayTaskNames
                    DXCheckGanttDisplayCriticalPath.Checked = .GanttDisplayCriticalPath
                End If
                '// End Gantt

                '// --------------------------------------------
                '// All graphs page
                '// --------------------------------------------

                PalRadioGroupCommonTickOrientation.SelectedIndex = CInt(.XAxisTickLabelOrientation)
                ' The tick orientation above uses the TextOrientation value directly as the
                ' radio group index, so the radio items must stay in enum order. UpdateDialog
                ' runs while m_PreventEvents is still raised, after every control has its
                ' value.
                UpdateDialog()
            Finally
                ' This must stay in the Finally. If the flag stayed raised after an exception,
                ' the dialog would stop responding to user edits.
                m_PreventEvents = False
            End Try
        End With

    End Sub

    '// Read values from this dialog box and save them in the specified GraphingPreferences object
    Sub GetDialogState(ByVal p_Preferences As Main.GraphingPreferences) Implements MainUI.IGraphingPreferencesDialog.GetDialogState

        ' Only explicit colors, the AutomaticColor form with False, are written here. Default
        ' colors are never written back. No event guard is set because this method only reads
        ' controls.
        With p_Preferences

            '// --------------------------------------------
            '// Distribution page
            '// --------------------------------------------

            '// Explicit colors
            .AutomaticColor(Main.AutomaticGraphColor.DistSimulatedOutput, False) = PalColorDistributionSimulatedOutput.Color
            .AutomaticColor(Main.AutomaticGraphColor.DistSimulatedInput, False) = PalColorDistributionSimulatedInput.Color
            .AutomaticColor(Main.AutomaticGraphColor.DistInputOverlay, False) = PalColorDistributionInputOverlay.Color
            .AutomaticColor(Main.AutomaticGraphColor.DistTheoreticalDistribution, False) = PalColorDistributionTheoretical.Color
            .AutomaticColor(Main.AutomaticGraphColor.DistRISKOptimizerOriginal, False) = PalColorDistributionRISKOptimizerOriginal.Color

            ' CType from the combo's integer to an enum does not check that the value is a
            ' defined member. Whatever SelectedEnum holds is stored as it is.
            .DistPreferredFormat = CType(PalEnumComboDistributionPreferredFormat.SelectedEnum, Main.DistDisplayFormat)
            .DistSecondaryAxisOverlay = CType(PalEnumComboDistributionCumulativeOverlay.SelectedEnum, Main.DistSecondaryAxisOverlay)

            '// 353 Developer Suppression
            .DistNumHistogramBins = PalComboDistNumHistogramBins_Value

            .DistDisplayDelimiters = DXCheckDistributionDisplayDelimiters.Checked
            ' As in SetDialogState, the leading dot here refers to PopupInfo, so the
            ' preference properties are qualified by name.
            With PalDistDelimiterEditor.PopupInfo
                p_Preferences.DistLeftDelimiter = .LeftPercentile
                p_Preferences.DistRightDelimiter = .RightPercentile
                p_Preferences.DistNumDelimitedCurves = .MaxNumCurves
            End With
            ' This is the inverse of the mapping in SetDialogState. An unchecked box stores
            ' None whatever the combo shows, so the combo choice is kept only while the box is
            ' checked.
            .DistLegendView =
                If(DXCheckDistributionDisplayLegend.Checked,
                   CType(PalEnumComboDistributionLegendView.SelectedEnum, Main.GraphLegendView),
                   Main.GraphLegendView.None)
            .DistLegendTableDefinition = PalDistLegendStatisticsEditor.PopupInfo.LegendStatisticsDefinition
            .DistMarkersEnabled = DXCheckDistributionDisplayMarkers.Checked
            .DistMarkerDefinition = PalDistMarkedValuesEditor.PopupInfo.MarkerDefinition

            '// CHANGED 453.. had this check box in PalGraphSettingsEditor.. moved to here
            .DistSuppressNonCumulativeYAxis = DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Checked


            '// --------------------------------------------
            '// Tornado page
            '// --------------------------------------------

            .AutomaticColor(Main.AutomaticGraphColor.TornadoSensitivityBarPrimary, False) = PalColorTornadoSensitivityBarPrimary.Color
            .AutomaticColor(Main.AutomaticGraphColor.TornadoSensitivityBarComplementary, False) = PalColorTornadoSensitivityBarComplementary.Color
            .AutomaticColor(Main.AutomaticGraphColor.TornadoScenarioBar, False) = PalColorTornadoScenarioBar.Color

            '// --------------------------------------------
            '// Trend page
            '// --------------------------------------------

            .AutomaticColor(Main.AutomaticGraphColor.TrendCenterline, False) = PalColorTrendCenterline.Color
            .AutomaticColor(Main.AutomaticGraphColor.TrendInnerBand, False) = PalColorTrendInnerBand.Color
            .AutomaticColor(Main.AutomaticGraphColor.TrendOuterBand, False) = PalColorTrendOuterBand.Color
            .AutomaticColor(Main.AutomaticGraphColor.TrendSamplePath, False) = PalColorTrendSamplePath.Color
            .AutomaticColor(Main.AutomaticGraphColor.TrendHistoricalData, False) = PalColorTrendHistoricalData.Color

            ' These casts must match the enum types used when the combos were filled in
            ' SetDialogState: SummaryGraphCenterlineStatistic for the centerline and
            ' SummaryGraphRange for both bands.
            .TrendCenterline = CType(PalEnumComboTrendCenterlineStatistic.SelectedEnum, Main.SummaryGraphCenterlineStatistic)
            .TrendInnerRange = CType(PalEnumComboTrendInnerBandStatistic.SelectedEnum, Main.SummaryGraphRange)
            .TrendOuterRange = CType(PalEnumComboTrendOuterBandStatistic.SelectedEnum, Main.SummaryGraphRange)
            .TrendDisplayLegend = DXCheckTrendDisplayLegend.Checked


            '// --------------------------------------------
            '// Scatterplot page
            '// (because this page happens to not be a tab page,
            '// these elements can exist even without a scenario
            '// window, and therefore we need to check for null references)
            If DXTabPageScatter.PageEnabled Then
                ' When this page is disabled, nothing is read or written for it. The scatter
                ' preferences in p_Preferences keep their previous values and are not
                ' overwritten by unloaded control defaults.
                .AutomaticColor(Main.AutomaticGraphColor.ScatterNormal, False) = PalColorScatterNormal.Color
                .AutomaticColor(Main.AutomaticGraphColor.ScatterHighlightPrimary, False) = PalColorScatterHighlightPrimary.Color
                .AutomaticColor(Main.AutomaticGraphColor.ScatterHighlightSecondary, False) = PalColorScatterHighlightSecondary.Color

                .ScatterDisplayDelimiters = DXCheckScatterDisplayDelimiters.Checked
                ' An unchecked legend box stores None, which SetDialogState turns back into an
                ' unchecked box with Top selected.
                .ScatterLegendView =
                        If(DXCheckScatterDisplayLegend.Checked,
                           CType(PalEnumComboScatterLegendView.SelectedEnum, Main.GraphLegendView),
                           Main.GraphLegendView.None)
                '//End 2356 as of 453 full scenario stats removed from scatterplot
            End If


            '// --------------------------------------------
            '// Boxplot page
            '// (because this page happens to not be a tab page,
            '// these elements can exist even without a scenario
            '// window, and therefore we need to check for null references)
            If DXTabPageBoxplot.PageEnabled Then
                ' The same PageEnabled guard applies. A disabled box plot page leaves its
                ' stored preferences unchanged.
                .AutomaticColor(Main.AutomaticGraphColor.Boxplot, False) = PalColorBoxplotBoxFill.Color
                .BoxPlotCenterline = CType(PalEnumComboBoxplotCenterlineStatistic.SelectedEnum, Main.SummaryGraphCenterlineStatistic)
                .BoxPlotInnerRange = CType(PalEnumComboBoxplotInnerBandStatistic.SelectedEnum, Main.SummaryGraphRange)
                .BoxPlotOuterRange = CType(PalEnumComboBoxplotOuterBandStatistic.SelectedEnum, Main.SummaryGraphRange)
                .BoxPlotDisplayLegend = DXCheckBoxplotDisplayLegend.Checked
                .BoxPlotDisplayCenterlineLabels = DXCheckBoxplotDisplayCenterlineLabels.Checked
                .BoxPlotDisplayOutliers = DXCheckBoxplotDisplayOutliers.Checked
                ' BoxPlotDisplayLegend and BoxPlotLegendView are both saved from the same
                ' check box. When it is unchecked, the view becomes None.
                .BoxPlotLegendView =
                    If(DXCheckBoxplotDisplayLegend.Checked,
                       CType(PalEnumComboBoxplotLegendView.SelectedEnum, Main.GraphLegendView),
                       Main.GraphLegendView.None)
            End If

            '// --------------------------------------------
            '// Letter value box plot page
            '// (because this page happens to not be a tab page,
            '// these elements can exist even without a scenario
            '// window, and therefore we need to check for null references)
            If DXTabPageLetterValue.PageEnabled Then
                .AutomaticColor(Main.AutomaticGraphColor.LetterValue, False) = PalColorLetterValueBoxFill.Color
                .LetterValueDisplayCenterlineLabels = DXCheckLetterValueDisplayCenterlineLabels.Checked
                .LetterValueDisplayLegend = DXCheckLetterValueDisplayLegend.Checked
                ' As with the box plot, an unchecked legend box writes both
                ' LetterValueDisplayLegend as False and the view as None.
                .LetterValueLegendView =
                    If(DXCheckLetterValueDisplayLegend.Checked,
                       CType(PalEnumComboLetterValueLegendView.SelectedEnum, Main.GraphLegendView),
                       Main.GraphLegendView.None)
            End If

            '//--------------------------------------------
            '// Gantt page
            '// (because this page happens to not be a tab page,
            '// these elements can exist even without a scenario
            '// window, and therefore we need to check for null references)
            If DXTabPageGantt.PageEnabled Then
                ' A disabled Gantt page leaves every Gantt preference as it was, including the
                ' tails and semi-transparency.
                .AutomaticColor(Main.AutomaticGraphColor.GanttSummaryTaskStandardOriginal, False) = PalColorGanttSummaryTaskStandardOriginal.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal, False) = PalColorGanttSummaryTaskProbabilisticOriginal.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttSummaryTaskStandardIteration, False) = PalColorGanttSummaryTaskStandardIteration.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration, False) = PalColorGanttSummaryTaskProbabilisticIteration.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskStandardOriginal, False) = PalColorGanttTaskStandardOriginal.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskProbabilisticOriginal, False) = PalColorGanttTaskProbabilisticOriginal.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskStandardIteration, False) = PalColorGanttTaskStandardIteration.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskProbabilisticIteration, False) = PalColorGanttTaskProbabilisticIteration.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskBaselineOriginal, False) = PalColorGanttTaskBaselineOriginal.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskProbabilisticBar, False) = PalColorGanttTaskProbabilisticBar.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskProbabilisticTails, False) = PalColorGanttTaskProbabilisticTails.Color
                .AutomaticColor(Main.AutomaticGraphColor.GanttTaskProbabilisticMarkers, False) = PalColorGanttTaskProbabilisticMarkers.Color

                .GanttCriticalPathOriginalTasksColor(False) = PalColorCriticalPathOriginalTasks.Color
                .GanttCriticalPathIterationTasksColor(False) = PalColorCriticalPathIterationTasks.Color
                ' The fill style selections are cast to FillPattern, the same type that
                ' SetDialogState placed in SelectedItem.
                .GanttCriticalPathOriginalTasksPattern = CType(PalFillStyleOriginalTasksPattern.SelectedItem, DT.CoreUI.FillPattern)
                .GanttCriticalPathIterationTasksPattern = CType(PalFillStyleIterationTasksPattern.SelectedItem, DT.CoreUI.FillPattern)

                .GanttMiddlePointMarker = CType(PalEnumComboGanttMiddlePoint.SelectedEnum, DT.Core.DistributionStatistic)
                ' The lower and upper tails are stored exactly as read from the controls.
                ' Their order and range are not checked here.
                .GanttLowerPTail = PalComboGanttStartPTail.Manager().ReadDoubleFromControl()
                .GanttUpperPTail = PalComboGanttFinishPTail.Manager().ReadDoubleFromControl()
                .GanttSemiTransparentColors = DXCheckGanttDisplaySemiTransparentColors.Checked
                .GanttDisplayTaskNames = DXCheckGanttDisplayTaskNames.Checked
                .GanttDisplayCriticalPath = DXCheckGanttDisplayCriticalPath.Checked
            End If
            '// End Gantt

            '// --------------------------------------------
            '// All pages
            '// --------------------------------------------

            .XAxisTickLabelOrientation = CType(PalRadioGroupCommonTickOrientation.SelectedIndex, Main.TextOrientation)

        End With

    End Sub


    ''' <summary>
    ''' Saves the sensitivity defaults, then the scenario defaults. This is separate from
    ''' GetDialogState, so these defaults persist only when the caller invokes this method. If
    ''' the first save throws, the second does not run.
    ''' </summary>
    Sub CommitChangesToSensitivityAndScenarioDefaults() Implements MainUI.IGraphingPreferencesDialog.CommitChangesToSensitivityAndScenarioDefaults

        m_DefaultSensitivitySettings.SaveAsDefaults()
        m_DefaultScenarioSettings.SaveAsDefaults()

    End Sub

#End Region

End Class
