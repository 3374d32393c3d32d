' Edits a goal-seek setup: the goal cell and the statistic computed on it, the target value, a
' changing cell with minimum and maximum bounds, how closely the result must match (percent of
' target or absolute value), and simulation limits. SetDialogState loads a GoalSeekAnalysisSetup
' into the controls, and GetDialogState builds a fresh setup from them. UpdateDialog switches
' fields between date and numeric entry, relabels them and enables or disables controls whenever
' the cells, statistic or accuracy choice change. Every change handler runs through PerformEvent,
' which uses m_PreventEvents so that control changes made by code do not trigger another update.
' Range picking and callout refresh are passed to the host through two events, and both OK paths
' validate before setting ActionToPerform and closing.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class GoalSeekDialog : Inherits Galvator.DT.CoreUI.GalvatorDialog : Implements IGoalSeekDialog

#Region " Fields "

    'Suppresses event handling while the dialog is being set up or updated
    Private m_PreventEvents As Boolean = True

    'Action to perform when exit carriage return pressed
    Private m_ActionToPerform As IGoalSeekDialog.Action = IGoalSeekDialog.Action.None

    'This flag tracks whether under certain user input settings we have forced actual values versus
    'percent of target.  Specifically, when the goal value is a date, we cannot interpret the comparison
    'between actual value and goal value as a percentage, so percentage values are not allowed
    Private m_CompAccuracyForcedToValue As Boolean

#End Region

#Region " Properties and Initialization "

    ''' <summary>
    ''' Narrows the base context to RiskContext. The constructor accepts only a RiskContext and
    ''' passes it to the base, so the cast matches what was supplied there.
    ''' </summary>
    Private Shadows ReadOnly Property Context() As RiskContext
        Get
            Return CType(MyBase.Context, RiskContext)
        End Get
    End Property

    ''' <summary>
    ''' m_PreventEvents starts True, so the value changes made while configuring controls here (such
    ''' as selecting Median) do not run UpdateDialog. It is cleared only at the end. Enabled states
    ''' and date or numeric field types are first settled when SetDialogState runs UpdateDialog.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)

        Me.InitializeComponent()
        Dim l_Manager As DT.CoreUI.DisplayTextManager

        'Organizational names
        Me.Localizer.SetWindowCaption()
        Me.Localizer.SetTabCaptions(Me.PalTabMain)

        'Goal group
        '==================
        Me.Localizer.SetControlText(Me.DXGroupGoal)

        'Goal cell
        Me.Localizer.SetControlText(Me.DXLabelGoalCell)
        Me.ExcelTextGoalCell.Manager().ConfigureForExcelRangeSupport(p_Context,
                                        Me.Localizer.ValidationName(Me.ExcelTextGoalCell),
                                           True, False, False)

        'Statistic
        Me.Localizer.SetControlText(Me.DXLabelGoalStatistic)
        ' Only these ten statistics can be chosen. UpdateDialog and SetDialogState treat Mean,
        ' Median, Mode, ModeKDE, PercentileLessThan and Percentile as date-valued for a date goal
        ' cell, and the rest as spans in days.
        Me.PalEnumComboGoalStatistic.ConfigureLocalizedEnumItems(p_Context,
                                                    DistributionStatistic.Mean,
                                                    DistributionStatistic.Mode,
                                                    DistributionStatistic.Median,
                                                    DistributionStatistic.ModeKDE,
                                                    DistributionStatistic.PercentileLessThan,
                                                    DistributionStatistic.Percentile,
                                                    DistributionStatistic.StdDeviation,
                                                    DistributionStatistic.VariationStandardError,
                                                    DistributionStatistic.Minimum,
                                                    DistributionStatistic.Maximum)
        ' Events are still suppressed, so this default selection does not trigger an update.
        Me.PalEnumComboGoalStatistic.SelectedEnum = DistributionStatistic.Median

        'Percentile
        Me.PalComboGoalStatisticPercentile.Properties.Items.AddRange(
                New Object() {"1%", "5%", "10%", "25%", "50%", "75%", "90%", "95%", "99%"})
        l_Manager = Me.PalComboGoalStatisticPercentile.Manager()
        ' The percentile field accepts percent entry and is bounded by 0 and 1, so the preset
        ' strings above are choices inside that range.
        l_Manager.ConfigureDoubleField(p_Context, EnumText.DistributionStatistic(p_Context, DistributionStatistic.Percentile, False),
                DT.CoreUI.TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1)

        'Target value
        Me.Localizer.SetControlText(Me.DXLabelGoalValue)
        ' The goal value starts as a numeric field. It becomes a date field only once a date-typed
        ' goal cell is paired with a date-valued statistic.
        Me.InitializeFieldGoalValue(False)

        'Changing value group
        '==================
        Me.Localizer.SetControlText(Me.DXGroupChangingValue)

        'Changing cell
        Me.Localizer.SetControlText(Me.DXLabelChangingCell)
        Me.ExcelTextChangingCell.Manager().ConfigureForExcelRangeSupport(p_Context,
                                        Me.Localizer.ValidationName(Me.ExcelTextChangingCell),
                                           True, False, False)
        'Variation minimum
        Me.Localizer.SetControlText(Me.DXLabelVariationMinimum)
        ' Adds the localized "Default" choice to the minimum combo. Together with
        ' AllowNegativeInfinity in InitializeFieldsMinMax, it lets the lower bound be left open.
        Me.PalComboVariationMinimum.Properties.Items.Add(p_Context.CommonString(CommonString.Default))
        'Variation maximum
        Me.Localizer.SetControlText(Me.DXLabelVariationMaximum)
        ' Adds the localized "Infinite" choice to the maximum combo, which matches
        ' AllowPositiveInfinity set in InitializeFieldsMinMax.
        Me.PalComboVariationMaximum.Properties.Items.Add(p_Context.CommonString(CommonString.Infinite))
        Me.InitializeFieldsMinMax(False)

        'Comparison accuracy group
        '=======================
        Me.Localizer.SetControlText(Me.DXGroupComparisonAccuracy)

        'Comparison accuracy options
        Me.Localizer.SetControlText(Me.DXCheckComparisonPercentOfTargetValue)
        'Percent
        Me.PalComboComparisonAccuracyPercent.Properties.Items.AddRange(
                New Object() {0.5 & "%", "1%", "2%", "5%", "10%", "25%", "50%", "100%"})
        l_Manager = Me.PalComboComparisonAccuracyPercent.Manager()
        ' Percent accuracy has a lower bound of 0 and no upper bound passed.
        l_Manager.ConfigureDoubleField(p_Context, Me.DXCheckComparisonPercentOfTargetValue,
                DT.CoreUI.TextManagerPercentSupport.AllowPercentDefaultPercent, 0, Nothing, True)

        'Actual value
        Me.Localizer.SetControlText(Me.DXCheckComparisonActualValue)
        ' The absolute accuracy value rejects percent input and cannot go below
        ' GoalSeekAnalysisSetup.ValueAccuracyLowerLimit.
        Me.PalTextComparisonAccuracyValue.Manager.ConfigureDoubleField(p_Context,
                Me.Localizer.ControlText(Me.DXCheckComparisonActualValue),
                DT.CoreUI.TextManagerPercentSupport.DisallowPercent, GoalSeekAnalysisSetup.ValueAccuracyLowerLimit)

        'Simulation group
        '=======================
        Me.Localizer.SetControlText(Me.DXGroupSimulation)

        'Max number of simulations
        Me.Localizer.SetControlText(Me.DXLabelMaxNumSimulations)
        Me.PalComboMaxNumSimulations.Properties.Items.AddRange(
                New Object() {"10", "20", "30", "40", "50", "60", "70", "80", "90", "100"})
        ' The presets 10 to 100 are only suggestions. Any integer from 1 to 32767 passes
        ' validation.
        Me.PalComboMaxNumSimulations.Manager.ConfigureIntegerField(p_Context, Me.DXLabelMaxNumSimulations, 1, 32767)

        'Generate simulation for solution
        Me.Localizer.SetControlText(Me.DXCheckGenerateSimulationForSolution)

        'Ok dialog
        Me.Localizer.SetControlText(Me.DXButtonSaveExit)
        Me.Localizer.SetAlternateButtonOKText()

        ' From here on, control changes made by the user reach UpdateDialog through PerformEvent.
        m_PreventEvents = False

    End Sub

    ''' <summary>
    ''' Reconfigures the same goal-value manager as either a date field or a plain double field.
    ''' UpdateDialog calls it on every refresh, so the entry type always follows the current goal
    ''' cell and statistic.
    ''' </summary>
    Private Sub InitializeFieldGoalValue(ByVal p_IsDate As Boolean)

        Dim l_Manager As DT.CoreUI.DisplayTextManager
        Dim l_LabelText As String = Me.Localizer.ControlText(Me.DXLabelGoalValue)

        If p_IsDate Then

            l_Manager = Me.PalTextGoalValue.Manager()
            l_Manager.ConfigureDateField(Context, l_LabelText, Nothing, False, Nothing)
        Else

            l_Manager = Me.PalTextGoalValue.Manager()
            l_Manager.ConfigureDoubleField(Context, l_LabelText, DT.CoreUI.TextManagerPercentSupport.DisallowPercent)

        End If

    End Sub

    ''' <summary>
    ''' The maximum field is configured with the minimum field's manager passed in, which links the
    ''' two bounds. Both branches label the fields with the base localized text.
    ''' </summary>
    Private Sub InitializeFieldsMinMax(ByVal p_IsDate As Boolean)

        Dim l_Manager As DT.CoreUI.DisplayTextManager
        Dim l_LabelTextMin As String = Me.Localizer.ControlText(Me.DXLabelVariationMinimum)
        Dim l_LabelTextMax As String = Me.Localizer.ControlText(Me.DXLabelVariationMaximum)

        If p_IsDate Then

            l_Manager = Me.PalComboVariationMinimum.Manager()
            l_Manager.ConfigureDateField(Context, l_LabelTextMin, Nothing, False, Nothing)

            l_Manager = Me.PalComboVariationMaximum.Manager()
            l_Manager.ConfigureDateField(Context, l_LabelTextMax, Me.PalComboVariationMinimum.Manager(), True, Nothing)
        Else

            l_Manager = Me.PalComboVariationMinimum.Manager()
            l_Manager.ConfigureDoubleField(Context, l_LabelTextMin, DT.CoreUI.TextManagerPercentSupport.DisallowPercent)

            l_Manager = Me.PalComboVariationMaximum.Manager()
            l_Manager.ConfigureDoubleField(Context, l_LabelTextMax,
                    DT.CoreUI.TextManagerPercentSupport.DisallowPercent, Me.PalComboVariationMinimum.Manager(), Nothing, True)

        End If

        ' The infinity flags are set after either branch so they apply to whichever field type was
        ' just configured.
        Me.PalComboVariationMinimum.Manager().AllowNegativeInfinity = True
        Me.PalComboVariationMaximum.Manager().AllowPositiveInfinity = True

    End Sub

#End Region

#Region " IGoalSeekDialog Implementation "

    ''' <summary>
    ''' Stays None until one of the OK handlers passes validation. The caller reads it after the
    ''' dialog closes to tell "save only" (SaveAndExit) from "run now" (PerformAnalysis).
    ''' </summary>
    Private ReadOnly Property ActionToPerform() As IGoalSeekDialog.Action Implements IGoalSeekDialog.ActionToPerform
        Get
            Return Me.m_ActionToPerform
        End Get
    End Property

    ''' <summary>
    ''' Writing to the controls fires their TextChanged, SelectedValueChanged and CheckedChanged
    ''' handlers. Events are therefore suppressed for the whole load, and UpdateDialog runs once at
    ''' the end. The previous flag value is saved because this may be called while events are
    ''' already suppressed.
    ''' </summary>
    Private Sub SetDialogState(p_Settings As GoalSeekAnalysisSetup) Implements IGoalSeekDialog.SetDialogState

        Dim l_PreventEventsSave As Boolean = m_PreventEvents

        'Write data into dialog controls and the attendant localized labels as necessary
        m_PreventEvents = True
        Try
            With p_Settings

                'Goal cell
                '=============
                Me.ExcelTextGoalCell.Manager().WriteRangeToControl(.GoalCell)

                'Statistic
                Me.PalEnumComboGoalStatistic.SelectedEnum = .GoalStatistic
                ' The percentile is written even when the statistic is not Percentile, so it is
                ' kept if the user switches to Percentile later.
                Me.PalComboGoalStatisticPercentile.Manager().WriteDoubleToControl(.GoalStatisticPercentile)

                'Goal value
                If (.GoalCell IsNot Nothing) AndAlso XLRange.IsDateType(.GoalCell) Then
                    ' The field type is chosen before the value is written at the goal-value step,
                    ' so the stored double is shown as a date only for date-valued statistics on a
                    ' date cell. Spread, standard-error and min/max statistics stay numeric.
                    Select Case .GoalStatistic
                        Case DistributionStatistic.Mean, DistributionStatistic.Median, DistributionStatistic.Mode, DistributionStatistic.ModeKDE,
                         DistributionStatistic.PercentileLessThan, DistributionStatistic.Percentile
                            Me.InitializeFieldGoalValue(True)
                        Case Else
                            Me.InitializeFieldGoalValue(False)
                    End Select
                Else
                    Me.InitializeFieldGoalValue(False)
                End If
                ' GoalValue is a double in both cases. For a date field it is an OLE Automation
                ' date, which matches ReadDoubleOrOADateFromControl in GetDialogState.
                Me.PalTextGoalValue.Manager().WriteDoubleToControl(.GoalValue)


                'Changing cell
                '=============
                Me.ExcelTextChangingCell.Manager().WriteRangeToControl(.ChangingCell)

                'Minimum, Maximum
                If (.ChangingCell IsNot Nothing) AndAlso XLRange.IsDateType(.ChangingCell) Then
                    ' The bounds become date fields only when the changing cell itself holds a
                    ' date, regardless of the goal statistic.
                    Me.InitializeFieldsMinMax(True)
                Else
                    Me.InitializeFieldsMinMax(False)
                End If
                Me.PalComboVariationMinimum.Manager().WriteDoubleToControl(.VariationMinimum)
                Me.PalComboVariationMaximum.Manager().WriteDoubleToControl(.VariationMaximum)

                'Comparison accuracy
                '===================

                'Option percent vs actual
                Dim l_AccuracyControl As DevExpress.XtraEditors.CheckEdit
                ' Only the checkbox that matches the stored method is set here. The other is not
                ' cleared explicitly.
                If (.ComparisonMethod = GoalSeekAnalysisSetup.ComparisonMethodEnum.Percent) Then
                    l_AccuracyControl = Me.DXCheckComparisonPercentOfTargetValue
                Else
                    l_AccuracyControl = Me.DXCheckComparisonActualValue
                End If
                l_AccuracyControl.Checked = True

                'Percent
                Me.PalComboComparisonAccuracyPercent.Manager().WriteDoubleToControl(.ComparisonAccuracyPercent)

                'Actual
                If Double.IsNaN(.ComparisonAccuracyValue) Then
                    ' NaN marks "no absolute accuracy set" and is shown as an empty field rather
                    ' than written as a number.
                    Me.PalTextComparisonAccuracyValue.Text = ""
                Else
                    Me.PalTextComparisonAccuracyValue.Manager().WriteDoubleToControl(.ComparisonAccuracyValue)
                End If

                'Simulation
                '==========
                Me.PalComboMaxNumSimulations.Manager.WriteDoubleToControl(CDbl(.MaxNumSimulations))
                ' MaxNumSimulations is passed through CDbl on the line above because the manager
                ' writes doubles. It is read back as an integer in GetDialogState.
                Me.DXCheckGenerateSimulationForSolution.Checked = .GenerateSimulationForSolution

            End With

        Finally

            ' The flag is restored rather than set to False. UpdateDialog runs only if events were
            ' enabled before the call, so a load made during suppression does not refresh the
            ' dialog.
            m_PreventEvents = l_PreventEventsSave
            If Not m_PreventEvents Then
                Me.UpdateDialog()
            End If
            ' Cleared after the refresh, so any forcing from percent to value that UpdateDialog
            ' applied during the load is not undone later by EnablePercentAccuracy. The loaded
            ' state becomes the baseline.
            m_CompAccuracyForcedToValue = False

        End Try

    End Sub

    ''' <summary>
    ''' On entry, p_Settings is the previous setup and serves as a fallback. On exit, it is replaced
    ''' by a new instance. A disabled field whose text fails Validate keeps the previous value, or
    ''' the new setup's default if p_Settings is Nothing. For example, with Mean selected and "abc"
    ''' in the percentile box, the old GoalStatisticPercentile is carried over.
    ''' </summary>
    Private Sub GetDialogState(ByRef p_Settings As GoalSeekAnalysisSetup) Implements IGoalSeekDialog.GetDialogState

        'Transfer control state into a new setup
        Dim l_Setup As New GoalSeekAnalysisSetup(Me.Context)
        With l_Setup

            'Goal cell
            '============
            .GoalCell = Me.ExcelTextGoalCell.Manager.ReadRangeFromControl

            'Statistic
            .GoalStatistic = CType(Me.PalEnumComboGoalStatistic.SelectedEnum, DistributionStatistic)
            ' An enabled field is read as is. Rejecting invalid entries in enabled fields is left
            ' to ValidateDialogInteractive on OK.
            If (Not Me.EnabledStatisticPercentile()) _
                    AndAlso (Not Me.PalComboGoalStatisticPercentile.Manager.Validate()) Then
                If (p_Settings IsNot Nothing) Then
                    .GoalStatisticPercentile = p_Settings.GoalStatisticPercentile
                End If
            Else
                .GoalStatisticPercentile = Me.PalComboGoalStatisticPercentile.Manager.ReadDoubleFromControl()
            End If

            'Goal value
            .GoalValue = Me.PalTextGoalValue.Manager().ReadDoubleOrOADateFromControl()

            'Changing cell
            '============
            .ChangingCell = Me.ExcelTextChangingCell.Manager.ReadRangeFromControl

            'Minimum, Maximum
            .VariationMinimum = Me.PalComboVariationMinimum.Manager().ReadDoubleOrOADateFromControl()
            .VariationMaximum = Me.PalComboVariationMaximum.Manager().ReadDoubleOrOADateFromControl()

            'Comparison accuracy
            '===================

            'Option percent vs actual
            .ComparisonMethod = If(Me.DXCheckComparisonPercentOfTargetValue.Checked,
                GoalSeekAnalysisSetup.ComparisonMethodEnum.Percent,
                GoalSeekAnalysisSetup.ComparisonMethodEnum.ActualValue)

            'Percent
            If (Not Me.EnabledComparisonAccuracyPercent()) _
                    AndAlso (Not Me.PalComboComparisonAccuracyPercent.Manager.Validate()) Then
                ' The percent control is disabled whenever "actual value" is chosen, including
                ' when a date goal forced that choice. Its last valid value is still kept this
                ' way.
                If (p_Settings IsNot Nothing) Then
                    .ComparisonAccuracyPercent = p_Settings.ComparisonAccuracyPercent
                End If
            Else
                .ComparisonAccuracyPercent = Me.PalComboComparisonAccuracyPercent.Manager.ReadDoubleFromControl()
            End If

            'Actual
            If (Not Me.EnabledComparisonAccuracyValue()) _
                    AndAlso (Not Me.PalTextComparisonAccuracyValue.Manager.Validate()) Then
                ' The same fallback applies: an unchecked "actual value" option with invalid text
                ' keeps the previous ComparisonAccuracyValue.
                If (p_Settings IsNot Nothing) Then
                    .ComparisonAccuracyValue = p_Settings.ComparisonAccuracyValue
                End If
            Else
                .ComparisonAccuracyValue = Me.PalTextComparisonAccuracyValue.Manager.ReadDoubleFromControl()
            End If

            'Simulation
            '==========
            .MaxNumSimulations = Me.PalComboMaxNumSimulations.Manager.ReadIntegerFromControl()
            .GenerateSimulationForSolution = Me.DXCheckGenerateSimulationForSolution.Checked

        End With
        ' p_Settings is assigned only after every field has been read, so an exception part-way
        ' through leaves the caller's reference unchanged.
        p_Settings = l_Setup

    End Sub

#End Region

#Region " Dialog Updating "

    ''' <summary>
    ''' Called after each relevant change and once at the end of SetDialogState. The labels are
    ''' reset to their base localized text before suffixes are added, so repeated calls never stack
    ''' suffixes. Field types are also reconfigured on every call.
    ''' </summary>
    Private Sub UpdateDialog()

        'Goal cell
        '========================

        'Goal value and min-max values can be dates
        Dim l_GoalIsDate As Boolean = False
        Dim l_ChangingValueIsDate As Boolean = False
        ' A goal cell that does not validate is treated as non-date, and the callout is told to
        ' clear by being passed Nothing.
        If Me.ExcelTextGoalCell.Manager().Validate() Then
            'Get range
            Dim l_GoalCell As Microsoft.Office.Interop.Excel.Range = Me.ExcelTextGoalCell.Manager().ReadRangeFromControl
            'Raise event so that callout knows to update
            RaiseEvent UpdateCallout(l_GoalCell)

            'Use range
            l_GoalIsDate = XLRange.IsDateType(l_GoalCell)
        Else
            'Raise event without a range so that callout knows to update
            RaiseEvent UpdateCallout(Nothing)
        End If
        ' Only a changing cell that validates can make the bounds date-typed. Otherwise they stay
        ' numeric.
        If Me.ExcelTextChangingCell.Manager().Validate() Then

            'Changing cell
            '========================
            l_ChangingValueIsDate = XLRange.IsDateType(Me.ExcelTextChangingCell.Manager().ReadRangeFromControl)
        End If

        'Date suffix for all date values
        Dim l_DateSuffix As String = " (" & Me.Localizer.MiscText("LabelSuffix_Date") & ")"
        ' Each suffix wraps localized text in parentheses after the base label. Spread and min/max
        ' statistics of a date goal get the days suffix, and VariationStandardError gets the
        ' days-squared suffix.
        Dim l_DaysSuffix As String = " (" & Me.Localizer.MiscText("LabelSuffix_Days") & ")"
        Dim l_DaysSqSuffix As String = " (" & Me.Localizer.MiscText("LabelSuffix_DaysSq") & ")"

        'Goal value
        Me.Localizer.SetControlText(Me.DXLabelGoalValue)

        'Comparison accuracy
        Me.Localizer.SetControlText(Me.DXCheckComparisonActualValue)

        If l_GoalIsDate Then

            ' SelectedEnum is compared as an Integer against the DistributionStatistic members.
            Dim l_Statistic As Integer = Me.PalEnumComboGoalStatistic.SelectedEnum
            Select Case l_Statistic
                Case DistributionStatistic.Mean, DistributionStatistic.Median,
                DistributionStatistic.Mode, DistributionStatistic.ModeKDE, DistributionStatistic.PercentileLessThan,
                DistributionStatistic.Percentile
                    Me.DXLabelGoalValue.Text = Me.DXLabelGoalValue.Text & l_DateSuffix
                    Me.DXCheckComparisonActualValue.Text = Me.DXCheckComparisonActualValue.Text & l_DaysSuffix
                    Me.InitializeFieldGoalValue(True)
                    ' A date target cannot be compared as a percentage, so percent accuracy is
                    ' switched off. If it was selected, the choice is moved to "actual value" and
                    ' remembered.
                    Me.DisablePercentAccuracy()

                ' For these statistics, the goal is a span in days entered as a number, so percent
                ' accuracy is allowed again.
                Case DistributionStatistic.StdDeviation, DistributionStatistic.Minimum, DistributionStatistic.Maximum
                    Me.DXLabelGoalValue.Text = Me.DXLabelGoalValue.Text & l_DaysSuffix
                    Me.DXCheckComparisonActualValue.Text = Me.DXCheckComparisonActualValue.Text & l_DaysSuffix
                    Me.InitializeFieldGoalValue(False)
                    Me.EnablePercentAccuracy()

                Case DistributionStatistic.VariationStandardError
                    Me.DXLabelGoalValue.Text = Me.DXLabelGoalValue.Text & l_DaysSqSuffix
                    Me.DXCheckComparisonActualValue.Text = Me.DXCheckComparisonActualValue.Text & l_DaysSqSuffix
                    Me.InitializeFieldGoalValue(False)
                    Me.EnablePercentAccuracy()

            End Select

        Else

            ' Without a date goal, numeric entry and percent accuracy are restored. The labels
            ' already have no suffix because of the reset above.
            Me.InitializeFieldGoalValue(False)
            Me.EnablePercentAccuracy()


        End If

        'Changing value
        '==============
        Me.Localizer.SetControlText(Me.DXLabelVariationMinimum)
        Me.Localizer.SetControlText(Me.DXLabelVariationMaximum)
        If l_ChangingValueIsDate Then

            Me.DXLabelVariationMinimum.Text = Me.DXLabelVariationMinimum.Text & l_DateSuffix
            Me.DXLabelVariationMaximum.Text = Me.DXLabelVariationMaximum.Text & l_DateSuffix

            Me.InitializeFieldsMinMax(True)
        Else
            Me.InitializeFieldsMinMax(False)
        End If

        'Statistic
        Me.PalComboGoalStatisticPercentile.Enabled = Me.EnabledStatisticPercentile()

        'Comparison enabled
        Me.PalComboComparisonAccuracyPercent.Enabled = Me.EnabledComparisonAccuracyPercent()
        Me.PalTextComparisonAccuracyValue.Enabled = Me.EnabledComparisonAccuracyValue()

    End Sub

    ''' <summary>
    ''' Also used by GetDialogState to decide whether a disabled, invalid percentile falls back to
    ''' the previous setup.
    ''' </summary>
    Private Function EnabledStatisticPercentile() As Boolean

        Return Me.PalEnumComboGoalStatistic.SelectedEnum = DistributionStatistic.Percentile

    End Function

    Private Function EnabledComparisonAccuracyPercent() As Boolean

        Return Me.DXCheckComparisonPercentOfTargetValue.Checked

    End Function

    Private Function EnabledComparisonAccuracyValue() As Boolean

        Return Me.DXCheckComparisonActualValue.Checked

    End Function

    ''' <summary>
    ''' Runs inside UpdateDialog while events are suppressed, so checking "actual value" does not
    ''' re-enter through its CheckedChanged handler. Example: Percent is selected, the goal is a
    ''' date cell and the statistic is Median. The method switches to Actual and sets the flag.
    ''' Choosing StdDeviation later lets EnablePercentAccuracy check Percent again.
    ''' </summary>
    Private Sub DisablePercentAccuracy()

        If DXCheckComparisonPercentOfTargetValue.Checked Then
            m_CompAccuracyForcedToValue = True
            DXCheckComparisonActualValue.Checked = True
        End If
        DXCheckComparisonPercentOfTargetValue.Enabled = False

    End Sub

    ''' <summary>
    ''' Percent is checked again only when this dialog itself forced it off. A choice the user made
    ''' is left as it is.
    ''' </summary>
    Private Sub EnablePercentAccuracy()

        DXCheckComparisonPercentOfTargetValue.Enabled = True

        If m_CompAccuracyForcedToValue Then
            m_CompAccuracyForcedToValue = False
            DXCheckComparisonPercentOfTargetValue.Checked = True
        End If

    End Sub

#End Region

#Region " Data Validation "

    ''' <summary>
    ''' Checks the fields in on-screen order and returns False at the first failure. The cross-field
    ''' checks report through DisplayFormError and point at the control to fix.
    ''' </summary>
    Private Function ValidateDialogInteractive() As Boolean

        'Goal cell
        '========================
        If Not Me.ExcelTextGoalCell.Manager().ValidateInteractive() Then
            Return False
        End If

        'Statistic
        If Me.PalEnumComboGoalStatistic.SelectedEnum = DistributionStatistic.Percentile Then
            If Not Me.PalComboGoalStatisticPercentile.Manager().ValidateInteractive() Then
                Return False
            End If
        End If

        'Goal value
        If Not Me.PalTextGoalValue.Manager().ValidateInteractive() Then
            Return False
        End If
        ' Read as a plain double for the percent checks below. Percent can only be checked while
        ' the goal field is numeric after UpdateDialog has run.
        Dim l_GoalValue As Double = Me.PalTextGoalValue.Manager().ReadDoubleFromControl()

        'Changing cell
        '========================
        If Not Me.ExcelTextChangingCell.Manager().ValidateInteractive() Then
            Return False
        End If

        'Cells simultaneously the same
        Dim l_GoalCell As Microsoft.Office.Interop.Excel.Range = Me.ExcelTextGoalCell.Manager().ReadRangeFromControl()
        Dim l_ChangingCell As Microsoft.Office.Interop.Excel.Range = Me.ExcelTextChangingCell.Manager().ReadRangeFromControl()
        ' The goal cell and changing cell must differ, because the goal is computed from the
        ' changing value.
        If XLRange.Equivalent(l_GoalCell, l_ChangingCell) Then
            Context.DisplayFormError(Me, Me.Localizer.Message("ChangingValueAndGoalShouldNotBeTheSameCell"), Me.ExcelTextChangingCell)
            Return False
        End If

        'Variations
        If Not Me.PalComboVariationMinimum.Manager().ValidateInteractive() Then
            Return False
        End If
        If Not Me.PalComboVariationMaximum.Manager().ValidateInteractive() Then
            Return False
        End If
        Dim l_MinValue As Double = Me.PalComboVariationMinimum.Manager().ReadDoubleOrOADateFromControl()
        Dim l_MaxValue As Double = Me.PalComboVariationMaximum.Manager().ReadDoubleOrOADateFromControl()
        ' Rejects bounds that GoalSeekAnalysisSetup.LimitsTooClose considers too close together.
        ' Values are read as doubles or OA dates, so this works for both date and numeric bounds.
        If GoalSeekAnalysisSetup.LimitsTooClose(l_MinValue, l_MaxValue) Then
            Context.DisplayFormError(Me, Me.Localizer.Message("MinimumAndMaximumTooClose"), Me.PalComboVariationMinimum)
            Return False
        End If

        'Comparison accuracy
        '========================
        If DXCheckComparisonPercentOfTargetValue.Checked Then
            ' A percentage of a zero target gives zero tolerance (for example, 1% of 0 is 0), so
            ' percent accuracy is refused in that case.
            If Me.PalTextGoalValue.Manager.ReadDoubleFromControl() = 0 Then
                Me.Context.DisplayFormError(Me, Me.Localizer.Message("CantUsePercentWithGoalValueZero"), Me.DXCheckComparisonPercentOfTargetValue)
                Return False
            End If
            If Not Me.PalComboComparisonAccuracyPercent.Manager.ValidateInteractive() Then
                Return False
            End If
            ' The percent and the goal value together decide whether the resulting tolerance is
            ' too small, as judged by GoalSeekAnalysisSetup.PercentAccurracyTooSmall.
            If GoalSeekAnalysisSetup.PercentAccurracyTooSmall(Me.PalComboComparisonAccuracyPercent.Manager.ReadDoubleFromControl(),
                l_GoalValue) Then
                Context.DisplayFormError(Me, Me.Localizer.Message("PercentAccuracyTooSmall"), Me.PalComboComparisonAccuracyPercent)
                Return False
            End If
        End If
        ' Checked separately from the percent option, so only the chosen method's fields are
        ' validated.
        If DXCheckComparisonActualValue.Checked Then
            If Not Me.PalTextComparisonAccuracyValue.Manager.ValidateInteractive() Then
                Return False
            End If
        End If

        'Simulation
        '========================
        If Not Me.PalComboMaxNumSimulations.Manager().ValidateInteractive() Then
            Return False
        End If

        Return True

    End Function

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Returns without running anything while suppressed. Otherwise it holds the flag for the
    ''' duration of the action, so control changes made by the action do not start another update.
    ''' The flag resets to False rather than to a saved value because this point is reached only
    ''' when it was False.
    ''' </summary>
    Private Sub PerformEvent(ByVal p_Action As System.Action)

        If Me.m_PreventEvents Then Return
        Me.m_PreventEvents = True
        Try
            p_Action.Invoke()
        Finally
            Me.m_PreventEvents = False
        End Try

    End Sub

    ''' <summary>
    ''' Passes the field's manager to the host so the host can place the picked range into this
    ''' field. The resulting text change then runs UpdateDialog.
    ''' </summary>
    Private Sub ExcelTextGoalCell_Click(p_Sender As Object, p_EventArgs As EventArgs) Handles ExcelTextGoalCell.Click

        Me.PerformEvent(
            Sub()
                Dim l_Caption As String = Me.Localizer.Message("SelectGoalCell")
                Dim l_EventArgs As New ExcelRangeSelectorEventArgs(Context, Me.ExcelTextGoalCell.Manager, l_Caption)
                RaiseEvent DisplayExcelRangeSelector(l_EventArgs)
            End Sub)

    End Sub

    ''' <summary>
    ''' UpdateDialog also raises UpdateCallout, so editing the goal cell refreshes the callout as
    ''' well.
    ''' </summary>
    Private Sub ExcelTextGoalCell_TextChanged(p_Sender As Object, p_EventArgs As EventArgs) Handles ExcelTextGoalCell.TextChanged

        Me.PerformEvent(
            Sub()
                Me.UpdateDialog()
            End Sub)

    End Sub

    Private Sub PalEnumComboGoalStatistic_SelectedValueChanged(sender As Object, e As EventArgs) Handles PalEnumComboGoalStatistic.SelectedValueChanged

        Me.PerformEvent(
            Sub()
                Me.UpdateDialog()
            End Sub)

    End Sub

    Private Sub ExcelTextChangingCell_Click(p_Sender As Object, p_EventArgs As EventArgs) Handles ExcelTextChangingCell.Click

        Me.PerformEvent(
            Sub()
                Dim l_Caption As String = Me.Localizer.Message("SelectChangingCell")
                Dim l_EventArgs As New ExcelRangeSelectorEventArgs(Context, Me.ExcelTextChangingCell.Manager, l_Caption)
                RaiseEvent DisplayExcelRangeSelector(l_EventArgs)
            End Sub)

    End Sub

    Private Sub ExcelTextChangingCell_TextChanged(p_Sender As Object, p_EventArgs As EventArgs) Handles ExcelTextChangingCell.TextChanged

        Me.PerformEvent(
            Sub()
                Me.UpdateDialog()
            End Sub)

    End Sub

    ''' <summary>
    ''' Both checkboxes are handled, because either one can change the accuracy choice and the
    ''' enabled state of both fields.
    ''' </summary>
    Private Sub DXCheckComparisonPercentOfTargetValue_CheckedChanged(p_Sender As Object, p_EventArgs As EventArgs) Handles DXCheckComparisonPercentOfTargetValue.CheckedChanged

        Me.PerformEvent(
            Sub()
                Me.UpdateDialog()
            End Sub)

    End Sub

    Private Sub DXCheckComparisonActualValue_CheckedChanged(p_Sender As Object, p_EventArgs As EventArgs) Handles DXCheckComparisonActualValue.CheckedChanged

        Me.PerformEvent(
            Sub()
                Me.UpdateDialog()
            End Sub)

    End Sub

    ''' <summary>
    ''' Help follows the selected tab. Any tab index other than 0 or 1 falls back to the basic setup
    ''' topic.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim l_Tab As Integer = Me.PalTabMain.SelectedTabPageIndex
        Select Case l_Tab
            Case 0 'Tab "Basic Setup"
                Me.Context.DisplayHelp(HelpContext.HelpGoalSeekBasicSetup)
            Case 1 'Tab "Advanced Options"
                Me.Context.DisplayHelp(HelpContext.HelpGoalSeekAdvancedOptions)
            Case Else
                Me.Context.DisplayHelp(HelpContext.HelpGoalSeekBasicSetup)
        End Select
    End Sub

#End Region

#Region " Dialog OK Button Handlers "

    ''' <summary>
    ''' Calls the base OnOKClick directly, not the override below, so this path never sets
    ''' PerformAnalysis. If validation fails, the dialog stays open and ActionToPerform is left
    ''' unchanged.
    ''' </summary>
    Private Sub DXButtonSaveExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXButtonSaveExit.Click

        MyBase.OnOKClick(sender, e)

        If Not Me.ValidateDialogInteractive() Then Exit Sub

        Me.m_ActionToPerform = IGoalSeekDialog.Action.SaveAndExit
        Me.DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' The default OK path: the dialog closes only after validation passes, with the request to run
    ''' the analysis.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)

        MyBase.OnOKClick(sender, e)

        If Not Me.ValidateDialogInteractive() Then Exit Sub

        Me.m_ActionToPerform = IGoalSeekDialog.Action.PerformAnalysis
        Me.DialogResult = DialogResult.OK

    End Sub

#End Region

#Region " Events raised for WinForm dialogs that require user input.  These are not called for Core dialogs. "

    ''' <summary>
    ''' Raised from the cell fields' Click handlers. The host uses the event arguments to let the
    ''' user pick a range.
    ''' </summary>
    Private Event DisplayExcelRangeSelector(p_EventArgs As ExcelRangeSelectorEventArgs) _
            Implements IGoalSeekDialog.DisplayExcelRangeSelector

    ''' <summary>
    ''' Raised by UpdateDialog with the goal range when it validates, or with Nothing otherwise.
    ''' </summary>
    Private Event UpdateCallout(p_ExcelRange As Microsoft.Office.Interop.Excel.Range) Implements IGoalSeekDialog.UpdateCallout

#End Region

End Class
