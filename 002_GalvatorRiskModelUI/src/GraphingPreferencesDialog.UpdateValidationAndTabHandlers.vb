' Keeps the graphing preferences dialog's dependent controls consistent and checks its values
' before it closes. Each checkbox, combo and color handler calls UpdateDialog. UpdateDialog
' recomputes enabled states, the tornado labels and warning, and the Gantt color previews from the
' current control values and from m_DefaultSensitivitySettings and m_DefaultScenarioSettings.
' While it runs, m_PreventEvents is set, so the handlers ignore the control changes UpdateDialog
' makes itself. OK runs ValidateDialog, and any failure leaves the dialog open.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

''' <summary>
''' Used to set "Preferences"
''' </summary>
Partial Public Class GraphingPreferencesDialog
    Inherits GalvatorDialog

#Region " Data Members "
    'define properties to use in public functions
#End Region

#Region " Controls "
#End Region

#Region " Private Functions "
    ''' <summary>
    ''' This function updates the  dialog based on settings changes, giving the dialog "dependent" behaviors
    ''' </summary>
    Private Sub UpdateDialog()
        Try
            ' Raised first so that setting the overlay combo or the calculation method combo below
            ' does not re-enter UpdateDialog through their handlers; the Finally block clears it
            ' even if a step throws.
            m_PreventEvents = True

            Dim preferredFormat As DistDisplayFormat = CType(PalEnumComboDistributionPreferredFormat.SelectedEnum, DistDisplayFormat)
            Dim isAggregateDisplayMode As Boolean = (preferredFormat = DistDisplayFormat.SmoothedHistImage Or preferredFormat = DistDisplayFormat.SteppedHistImage)
            ' The cumulative overlay only applies to non-image formats, so both histogram image
            ' formats lock it.
            PalEnumComboDistributionCumulativeOverlay.Enabled = Not isAggregateDisplayMode
            If isAggregateDisplayMode Then
                ' If we are displaying in aggregate mode, the cumulative percentiles overlay is disabled, and turned off.
                PalEnumComboDistributionCumulativeOverlay.SelectedEnum = CType(DistSecondaryAxisOverlay.None, Int32)
            End If
            PalDistDelimiterEditor.Enabled = DXCheckDistributionDisplayDelimiters.Checked
            PalEnumComboDistributionLegendView.Enabled = DXCheckDistributionDisplayLegend.Checked
            ' Needs both conditions: with the legend checked but a view other than
            ' StatisticsTable, the statistics editor stays disabled.
            PalDistLegendStatisticsEditor.Enabled = (DXCheckDistributionDisplayLegend.Checked AndAlso CType(PalEnumComboDistributionLegendView.SelectedEnum, GraphLegendView) = GraphLegendView.StatisticsTable)
            PalDistMarkedValuesEditor.Enabled = DXCheckDistributionDisplayMarkers.Checked

            ' The combo is driven from the settings object here, not the reverse; its
            ' SelectedIndexChanged handler is suppressed by m_PreventEvents, so this assignment
            ' does not write back.
            PalEnumComboTornadoSensitivityCalculationMethod.SelectedEnum = CType(m_DefaultSensitivitySettings.CalculationMethod, Int32)
            ' Reads scenario indices 0 to 2 and passes the 1-based numbers 1 to 3, so the scenario
            ' settings must hold at least three scenarios.
            PalLabelTornadoScenario1.Text = m_DefaultScenarioSettings.Scenarios(0).Description(m_Context, 1)
            PalLabelTornadoScenario2.Text = m_DefaultScenarioSettings.Scenarios(1).Description(m_Context, 2)
            PalLabelTornadoScenario3.Text = m_DefaultScenarioSettings.Scenarios(2).Description(m_Context, 3)

            Dim isWarningVisible As Boolean
            ' Only the two methods with a support flag can raise the warning; every other method
            ' clears it.
            Select Case m_DefaultSensitivitySettings.CalculationMethod
                Case SensitivityTornadoFormat.RegressionMappedValues : isWarningVisible = Not RegressionMappedValuesSupported
                Case SensitivityTornadoFormat.ContributionToVariance : isWarningVisible = Not ContributionToVarianceSupported
                Case Else : isWarningVisible = False
            End Select
            ' The custom complementary color controls depend only on the license check, not on the
            ' calculation method or warning.
            DXLabelTornadoSensitivityBarColorComplementary.Enabled = CType(Context, ProductContext).PackFeatureIsLicensed(PackFeature.TornadoCustomColors)
            PalColorTornadoSensitivityBarComplementary.Enabled = CType(Context, ProductContext).PackFeatureIsLicensed(PackFeature.TornadoCustomColors)
            If isWarningVisible Then
                DXGroupTornadoSensitivityCalculations.ShowWarning = True
            Else
                DXGroupTornadoSensitivityCalculations.ShowWarning = False
            End If

            ' Each later tab is updated only when its page is enabled, so controls on disabled
            ' pages keep their state.
            If DXTabPageScatter.PageEnabled Then
                ' Scatter Page
                PalEnumComboScatterLegendView.Enabled = DXCheckScatterDisplayLegend.Checked
            End If

            If DXTabPageBoxplot.PageEnabled Then
                ' Boxplot
                PalEnumComboBoxplotLegendView.Enabled = DXCheckBoxplotDisplayLegend.Checked
            End If

            If DXTabPageLetterValue.PageEnabled Then
                ' Letter Value Plot
                PalEnumComboLetterValueLegendView.Enabled = DXCheckLetterValueDisplayLegend.Checked
            End If

            If DXTabPageGantt.PageEnabled Then
                ' Gantt
                UpdateGanttTransparency(DXCheckGanttDisplaySemiTransparentColors.Checked)
                UpdateGanttCriticalPathColors()
            End If
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same flag to all twelve Gantt color pickers listed below; any new Gantt color
    ''' picker must be added here to follow the checkbox.
    ''' </summary>
    Private Sub UpdateGanttTransparency(p_SemiTransparent As Boolean)
        PalColorGanttSummaryTaskStandardOriginal.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttSummaryTaskProbabilisticOriginal.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttSummaryTaskStandardIteration.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttSummaryTaskProbabilisticIteration.SemitransparentDisplay = p_SemiTransparent

        PalColorGanttTaskStandardOriginal.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttTaskProbabilisticOriginal.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttTaskStandardIteration.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttTaskProbabilisticIteration.SemitransparentDisplay = p_SemiTransparent

        PalColorGanttTaskBaselineOriginal.SemitransparentDisplay = p_SemiTransparent

        PalColorGanttTaskProbabilisticBar.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttTaskProbabilisticTails.SemitransparentDisplay = p_SemiTransparent
        PalColorGanttTaskProbabilisticMarkers.SemitransparentDisplay = p_SemiTransparent
    End Sub

    ''' <summary>
    ''' Copies each critical path color into its fill pattern preview and calls Update so the
    ''' preview redraws with the new color.
    ''' </summary>
    Private Sub UpdateGanttCriticalPathColors()
        PalFillStyleOriginalTasksPattern.FillColor = PalColorCriticalPathOriginalTasks.Color
        PalFillStyleOriginalTasksPattern.Update()
        PalFillStyleIterationTasksPattern.FillColor = PalColorCriticalPathIterationTasks.Color
        PalFillStyleIterationTasksPattern.Update()
    End Sub

    ''' <summary>
    ''' Validates the dialog data.
    ''' </summary>
    ''' <returns>True if the data is valid.</returns>
    Private Function ValidateDialog() As Boolean
        ' Index 0 is the Automatic entry added in PalComboDistNumHistogramBins_Initialize and
        ' needs no check; any other choice goes through the manager's interactive integer
        ' validation (range 2 to 200).
        If PalEnumComboDistributionNumHistogramBins.SelectedIndex <> 0 AndAlso Not PalEnumComboDistributionNumHistogramBins.Manager.ValidateInteractive() Then
            Return False
        End If
        Dim innerBandSetting As SummaryGraphRange = CType(PalEnumComboTrendInnerBandStatistic.SelectedEnum, SummaryGraphRange)
        Dim outerBandSetting As SummaryGraphRange = CType(PalEnumComboTrendOuterBandStatistic.SelectedEnum, SummaryGraphRange)
        ' Inner and outer bands are compared only when both are at or above SD1, or both below it;
        ' a mixed pair passes without comparison.
        If (innerBandSetting >= SummaryGraphRange.SD1 _
            And outerBandSetting >= SummaryGraphRange.SD1) _
            Or (innerBandSetting < SummaryGraphRange.SD1 _
            And outerBandSetting < SummaryGraphRange.SD1) Then
            ' Equality also fails, so with inner SD1 and outer SD1 the error is shown and focus
            ' goes to the outer band combo.
            If (innerBandSetting >= outerBandSetting) Then
                m_Context.DisplayFormError(Me, Localizer.Message("OuterBandMustBeLargerThanInnerBand"), PalEnumComboTrendOuterBandStatistic)
                Return False
            End If
        End If
        Dim historicallyIsNotSupported As Boolean
        ' Mirrors the warning test in UpdateDialog but reads the combo directly, turning the
        ' warning into a blocking error on OK.
        Select Case CType(PalEnumComboTornadoSensitivityCalculationMethod.SelectedEnum, SensitivityTornadoFormat)
            Case SensitivityTornadoFormat.RegressionMappedValues : historicallyIsNotSupported = Not RegressionMappedValuesSupported
            Case SensitivityTornadoFormat.ContributionToVariance : historicallyIsNotSupported = Not ContributionToVarianceSupported
            Case Else : historicallyIsNotSupported = False
        End Select
        If historicallyIsNotSupported Then
            m_Context.DisplayFormError(Me, Localizer.Message("NotSupportedCalculationMethodLicenseRestriction"), PalEnumComboTornadoSensitivityCalculationMethod)
            Return False
        End If
        ' Boxplot bands get no SD1 grouping: inner must be strictly less than outer whenever the
        ' boxplot page is enabled.
        If DXTabPageBoxplot.PageEnabled Then
            Dim boxplotInnerBandSetting As Int32 = PalEnumComboBoxplotInnerBandStatistic.SelectedEnum
            Dim boxplotOuterBandSetting As SummaryGraphRange = CType(PalEnumComboBoxplotOuterBandStatistic.SelectedEnum, SummaryGraphRange)
            If boxplotInnerBandSetting >= boxplotOuterBandSetting Then
                m_Context.DisplayFormError(Me, Localizer.Message("OuterBandMustBeLargerThanInnerBand"), PalEnumComboBoxplotOuterBandStatistic)
                Return False
            End If
        End If
        If DXTabPageGantt.PageEnabled Then
            ' The start tail is validated before the finish tail, and the first failure stops
            ' validation.
            If Not PalComboGanttStartPTail.Manager.ValidateInteractive() Then Return False
            If Not PalComboGanttFinishPTail.Manager.ValidateInteractive() Then Return False
        End If
        Return True
    End Function
#End Region
#Region " Public Functions "
    ''' <summary>
    ''' The base handler runs first, then the result is replaced; DialogResult.None keeps the form
    ''' open so the user can correct the flagged control.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        Me.DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        m_Context.DisplayHelp(HelpContext.GraphingPreferencesDialog)
    End Sub

#End Region

#Region "Distribution Tab"
    ''' <summary>
    ''' Each handler below follows the same pattern: ignore changes made while UpdateDialog runs,
    ''' otherwise recompute the whole dialog.
    ''' </summary>
    Private Sub PalEnumComboDistPreferredDistFormat_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles PalEnumComboDistributionPreferredFormat.SelectedIndexChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub
    Private Sub DXCheckDistDisplayDelimiters_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckDistributionDisplayDelimiters.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub
    Private Sub DXCheckDistDisplayLegend_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckDistributionDisplayLegend.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub
    Private Sub PalEnumComboDistributionLegendView_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles PalEnumComboDistributionLegendView.SelectedIndexChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub
    Private Sub DXCheckDistDisplayMarkers_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckDistributionDisplayMarkers.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub

#End Region

#Region "Tornado Sensitivity Tab"
    Private Sub PalEnumComboSensitivityCalculationMethod_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles PalEnumComboTornadoSensitivityCalculationMethod.SelectedIndexChanged
        If m_PreventEvents Then Return
        ' Stores the new choice in the settings before refreshing, because UpdateDialog resets the
        ' combo from m_DefaultSensitivitySettings and would otherwise undo the selection.
        m_DefaultSensitivitySettings.CalculationMethod = CType(PalEnumComboTornadoSensitivityCalculationMethod.SelectedEnum, SensitivityTornadoFormat)
        UpdateDialog()
    End Sub
    ''' <summary>
    ''' The handler receives the settings object and reports cancellation through a ByRef flag. On
    ''' cancel nothing is refreshed. Otherwise UpdateDialog re-reads the settings so the combo and
    ''' warning reflect the result.
    ''' </summary>
    Private Sub DXButtonSensitivityDetails_Click(sender As System.Object, e As System.EventArgs) Handles DXButtonTornadoSensitivityDetails.Click
        ' Left False unless a handler sets it, so with no subscriber the dialog is still
        ' refreshed.
        Dim cancelled As Boolean
        RaiseEvent ShowSensitivitySettingsDialog(m_DefaultSensitivitySettings, cancelled)
        If cancelled Then Return
        UpdateDialog()
    End Sub
    ''' <summary>
    ''' Same pattern as the sensitivity details button; after a non-cancelled edit, UpdateDialog
    ''' rebuilds the three scenario labels from m_DefaultScenarioSettings.
    ''' </summary>
    Private Sub DXButtonEditScenarios_Click(sender As System.Object, e As System.EventArgs) Handles DXButtonTornadoEditScenarios.Click
        ' Defaults to False, so a missing handler is treated as not cancelled.
        Dim cancelled As Boolean
        RaiseEvent ShowScenarioSettingsDialog(m_DefaultScenarioSettings, cancelled)
        If cancelled Then Return
        UpdateDialog()
    End Sub

#End Region

#Region "Scatter Tab"
    Private Sub DXCheckScatterDisplayLegend_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckScatterDisplayLegend.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub

#End Region

#Region "Boxplot Tab"

    Private Sub DXCheckBoxplotDisplayLegend_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckBoxplotDisplayLegend.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub

#End Region

#Region "Letter Value Tab"

    Private Sub DXCheckLetterValueDisplayLegend_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckLetterValueDisplayLegend.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub

#End Region

#Region "Gantt Chart Tab"

    Private Sub DXCheckGanttDisplaySemiTransparentColors_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DXCheckGanttDisplaySemiTransparentColors.CheckedChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub
    ''' <summary>
    ''' One handler serves both critical path color pickers, since UpdateGanttCriticalPathColors
    ''' refreshes both previews together.
    ''' </summary>
    Private Sub PalColorCriticalPathTasks_ColorChanged(sender As System.Object, e As System.EventArgs) Handles PalColorCriticalPathIterationTasks.ColorChanged, PalColorCriticalPathOriginalTasks.ColorChanged
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the bin list with the localized Automatic entry at index 0, which ValidateDialog
    ''' and the Value property rely on, followed by the numeric presets.
    ''' </summary>
    Public Sub PalComboDistNumHistogramBins_Initialize()
        With PalEnumComboDistributionNumHistogramBins.Properties.Items
            .Clear()
            .Add(m_Context.CommonString(CommonString.Automatic))
            .AddRange(New Object() {"5", "10", "20", "40", "80", "100", "200"})
        End With
        ' Sets the drop-down to show every entry, eight here, so the list never scrolls.
        PalEnumComboDistributionNumHistogramBins.Properties.DropDownRows = PalEnumComboDistributionNumHistogramBins.Properties.Items.Count
        ' Also accepts typed integers from 2 to 200, which covers every preset.
        PalEnumComboDistributionNumHistogramBins.Manager.ConfigureIntegerField(CType(m_Context, WinFormsProductContext), DXLabelDistributionNumHistogramBins, 2, 200)
    End Sub
    ''' <summary>
    ''' -1 stands for Automatic in both directions.
    ''' </summary>
    Private Property PalComboDistNumHistogramBins_Value() As Int32
        Get

            If PalEnumComboDistributionNumHistogramBins.SelectedIndex = 0 Then
                Return -1
            End If
            Try
                ' Text that is not a whole number makes CInt throw; the Catch maps that to -1, the
                ' same as Automatic.
                Return CInt(PalEnumComboDistributionNumHistogramBins.Text)
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Int32)
            ' Any other value is written as text rather than selected, so a non-preset count such
            ' as 50 still appears in the combo.
            If value = -1 Then
                PalEnumComboDistributionNumHistogramBins.SelectedIndex = 0
            Else
                PalEnumComboDistributionNumHistogramBins.Text = CStr(value)
            End If
        End Set
    End Property
#End Region
End Class
