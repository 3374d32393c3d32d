' Edits one optimizer constraint in a dialog. The host fills it with SetDialogState, the user
' changes it, and the host reads it back with GetDialogState into an OptConstraintInMemory. The
' chosen format (one-sided, two-sided, formula or efficient frontier) drives UpdateDialog, which
' enables controls, restores saved text and rewrites the advanced-options and list summaries.
' Through UpdateDynamicControlsDisplay and UpdateEFControlsStatus it also collapses unused table
' rows and shrinks the form by the summed height of those rows. Range selection, formula editing,
' advanced options and the table of values are not opened here: the dialog raises events, and the
' host reports back through AdvancedOptionsClosed, TableOfValuesClosed or a formula callback. The
' m_PreventEvents flag silences the change handlers while values are loaded in code, and several
' m_ fields hold user input that would otherwise be lost when a control is hidden or rewritten.
Imports System.Linq
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' SetDialogState must run before the form is shown or before any handler reaches UpdateDialog,
''' because m_Constraint is assigned only there, and both the advanced-options summary and
''' GetDialogState dereference it.
''' </summary>
Public Class OptimizationConstraintDialog
    Inherits GalvatorDialog
    Implements IOptimizationConstraintDialog

    '---------------------------------------------------------------------------------------------------------------------
#Region "Declarations"
    'Members
    Private m_PreventEvents As Boolean = True
    ''' <summary>
    ''' Stored by the constructor but not read by any of the code in this class.
    ''' </summary>
    Private m_IsEfficientFrontierModel As Boolean
    ''' <summary>
    ''' Constraint passed to SetDialogState; read for its type, precision, evaluation time and
    ''' penalty formula, and handed to the advanced-options event; the dialog never assigns a
    ''' different object to it.
    ''' </summary>
    Private m_Constraint As OptConstraint

    'Form & Table Layout Panel heights
    Private m_FormOriginalHeight As Integer
    ''' <summary>
    ''' Baseline heights recorded once in the constructor from the designer layout; every later
    ''' resize subtracts the collapsed height from these originals, so repeated format changes never
    ''' accumulate shrinkage.
    ''' </summary>
    Private m_DefinitionSettingsOriginalHeight As Integer

    Private m_DefinitionSettingsRowOriginalHeight As Single
    Private m_EFSettingsOriginalRowHeight As Single
    ''' <summary>
    ''' Height given to each visible row that is toggled here; GetHiddenControlsHeight also counts
    ''' every collapsed row as exactly this amount, so the rows it handles are assumed to share this
    ''' height.
    ''' </summary>
    Private m_StandardRowHeight As Single


    'Temporal right values
    Private m_RightConstrainTemporalValue As String
    ''' <summary>
    ''' The list of efficient-frontier values is the very list reference taken from the constraint
    ''' or from TableOfValuesClosed, and can be Nothing until one of those supplies it;
    ''' m_RightConstrainTemporalValue above keeps the right-value text from non-EF modes, because EF
    ''' mode replaces that box text with a label.
    ''' </summary>
    Private m_TempEFListedValues As List(Of Double)

    'Temporal values related to Simulation Statistics
    Private m_StatisticTargetValue As Double
    ''' <summary>
    ''' Last parameter entered for Target and for Percentile, kept apart so switching the statistic
    ''' back and forth restores each one; UpdateDialog writes the matching value into the parameter
    ''' box on every refresh.
    ''' </summary>
    Private m_StatisticPercentileValue As Double
    ''' <summary>
    ''' When True, the next UpdateEFControlsStatus in between-min-and-max mode derives a default
    ''' minimum and maximum from the right value; cleared by SetDialogState and after one
    ''' derivation, set again whenever the format changes to efficient frontier.
    ''' </summary>
    Private m_EFValuesRequireUpdate As Boolean = True

    'Constants
    Private Const OPERATOR_COLUMN_WIDTH As Integer = 11
    ''' <summary>
    ''' Widths given to visible operator and value columns of the definition table; a hidden column
    ''' gets width 0 instead.
    ''' </summary>
    Private Const CONSTRAINING_COLUMN_WIDTH As Integer = 26

#End Region '#Region "Declarations"

    '--------------------------------------------------------------------------------------------------------------------
#Region "Constructors"

    ''' <summary>
    ''' Captures baseline layout heights after InitializeComponent, InitializeControls and
    ''' LocalizeControls; m_PreventEvents stays True through all of it, and is cleared in Finally
    ''' even on an exception, so change events raised while controls are filled never reach
    ''' UpdateDialog, which needs m_Constraint.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, p_IsEfficientFrontierModel As Boolean)
        MyBase.New(p_Context)

        'Create designer-initialized components
        InitializeComponent()

        'Initialize flags..
        m_PreventEvents = True

        Try

            'Store efficient frontier model flag
            m_IsEfficientFrontierModel = p_IsEfficientFrontierModel

            'Set dialog title directly here, as there is only one mode for this dialog
            Text = "Constraint Settings"

            'Initialize control values
            InitializeControls()

            'Localize dialog strings
            LocalizeControls()

            'Initialize visible height. 
            m_FormOriginalHeight = Me.ClientSize.Height

            'Define Table Layout Original Height
            m_DefinitionSettingsOriginalHeight = Me.TableLayoutPanelDefinitionSettings.Height
            ' Row 0 of the definition-controls table is the row resized later by
            ' UpdateDynamicControlsDisplay; row 0 of the EF table supplies the standard row height
            ' for every collapse calculation.
            m_DefinitionSettingsRowOriginalHeight = Me.TableLayoutPanelDefinitionControls.RowStyles(0).Height
            ' This is the whole EF panel height, not one row; UpdateEFControlsStatus uses it as
            ' the base for both the panel height and row 3 of the definition table.
            m_EFSettingsOriginalRowHeight = Me.TableLayoutPanelEFSettings.Height
            m_StandardRowHeight = Me.TableLayoutPanelEFSettings.RowStyles(0).Height

            'Change temporal values related to Simulation Statistics
            m_StatisticPercentileValue = 0.5
            ' Starting parameters shown when the user first picks Percentile (0.5, inside the 0 to
            ' 1 range UpdateDialog sets for it) or Target, unless SetDialogState loads a stored
            ' parameter.
            m_StatisticTargetValue = 0

        Finally
            m_PreventEvents = False
        End Try
    End Sub

#End Region '#Region "Constructors"

    '--------------------------------------------------------------------------------------------------------------------
#Region "Prop used public"

    Public Shadows ReadOnly Property Context As RiskContext
        Get
            Return CType(MyBase.Context, RiskContext)
        End Get
    End Property

#End Region '#Region "Prop used public"

    '--------------------------------------------------------------------------------------------------------------------
#Region "Public Methods"

    ''' <summary>
    ''' Loads the GroupControls with titles, and configure its titles before showing the dialog
    ''' </summary>
    Private Sub LocalizeControls()
        ' Applies localized text to the caption and labels; the left-value label starts with its
        ' 'Value' text, and UpdateDynamicControlsDisplay later switches it between the 'Value' and
        ' 'Formula' texts.
        Dim loc As FormLocalizer = Localizer

        'Fixed Strings: dialog title
        loc.SetWindowCaption()

        'Simple Entry Format
        loc.SetControlText(PalTLPLabelDescription)
        loc.SetControlText(PalGroupControlFormat)
        loc.SetControlText(PalTLPLabelType)
        loc.SetControlText(PalTLPLabelAppliesTo)
        loc.SetControlText(PalTLPCheckEditValueInCells)
        loc.SetControlText(PalTLPCheckEditSimulationStatistic)

        'Simple Entry definiton
        loc.SetControlText(PalGroupControlDefinition)
        loc.SetControlText(PalTLPLabelAdvancedOptions)

        'Simple Entry Constraining Values
        loc.SetControlText(PalTLPLabelLeftConstrainingValues, "Value")
        loc.SetControlText(PalTLPLabelRangeToConstrain)
        loc.SetControlText(PalTLPLabelRightConstrainingValues)

        'EF Constraining Values
        loc.SetControlText(PalTLPLabelEFMinimumValue)
        loc.SetControlText(PalTLPLabelEFMaximumValue)
        loc.SetControlText(PalTLPLabelEFNumValues)
        loc.SetControlText(PalTLPLabelEFConstrainingValues)
        loc.SetControlText(PalTLPLabelEFTableValues)
        loc.SetControlText(PalTLPLabelEFRange)
    End Sub 'LocalizeControls

    ''' <summary>
    ''' SetDialogState explicitly sets the state (values) in the dialog to those in the 
    ''' OptConstraint object p_optConstraint.
    ''' </summary>
    ''' <param name="p_Constraint"></param>
    ''' <remarks></remarks>
    Public Sub SetDialogState(p_Constraint As OptConstraint) Implements IOptimizationConstraintDialog.SetDialogState
        'Input Constraint
        m_Constraint = p_Constraint

        ' Events stay suppressed while controls are filled, so each write does not trigger a
        ' half-finished UpdateDialog; UpdateDialog runs once at the end instead.
        m_PreventEvents = True
        Try
            PalTextEditDescription.Text = p_Constraint.Description
            ' Format
            Dim lFormat As OptimizerConstraintFormat = OptimizerConstraintFormat.OneSided

            ' Format is derived in priority order: a formula entry mode wins even when the
            ' efficient-frontier flag is set, then the flag, then both operators present. For
            ' example, left operator None with any right operator other than None gives OneSided.
            If p_Constraint.EntryMode = OptimizerConstraintEntryMode.Formula Then
                lFormat = OptimizerConstraintFormat.Formula
            ElseIf p_Constraint.UseForEfficientFrontier Then
                lFormat = OptimizerConstraintFormat.EfficientFrontier
            ElseIf p_Constraint.SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None And p_Constraint.SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then
                lFormat = OptimizerConstraintFormat.TwoSided
            Else
                lFormat = OptimizerConstraintFormat.OneSided
            End If
            PalEnumComboConstraintFormat.SelectedEnum = lFormat

            If lFormat <> OptimizerConstraintFormat.Formula Then
                ' Exactly one of the two check boxes ends up checked, depending on whether the
                ' statistic is Value.
                PalTLPCheckEditValueInCells.Checked = p_Constraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Value
                PalTLPCheckEditSimulationStatistic.Checked = Not (p_Constraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Value)
                ' For Value, the statistic combo still gets Mean, so the combo has a selection if
                ' the user later switches to a simulation statistic.
                If p_Constraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Value Then
                    PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Mean
                Else
                    PalEnumComboSimulationStatistic.SelectedEnum = p_Constraint.SimpleEntry_StatisticToConstrain
                End If
                PalTextEditStatisticParameter.Manager.WriteDoubleToControl(p_Constraint.SimpleEntry_StatisticParameter)


                'Write Constraining values for selected Format
                If p_Constraint.SimpleEntry_LeftRange Is Nothing Then
                    ' A stored range takes precedence; without one the stored number is written,
                    ' and a NaN number is shown as 0.
                    CType(ExcelTextEditLeftValue.Manager, DisplayTextManager).WriteDoubleToControl(If(Double.IsNaN(p_Constraint.SimpleEntry_LeftValue), 0, p_Constraint.SimpleEntry_LeftValue))
                Else
                    ExcelTextEditLeftValue.Manager.WriteRangeToControl(p_Constraint.SimpleEntry_LeftRange)
                End If
                PalEnumComboLeftOperator.SelectedEnum = p_Constraint.SimpleEntry_LeftOperator

                'Write Range for selected Format
                If p_Constraint.SimpleEntry_ConstrainedRange Is Nothing Then
                    ExcelTextEditRangeToConstrain.Text = ""
                Else
                    ExcelTextEditRangeToConstrain.Manager.WriteRangeToControl(p_Constraint.SimpleEntry_ConstrainedRange)
                End If

                'Write Right constraining value
                If p_Constraint.SimpleEntry_RightRange Is Nothing Then
                    CType(ExcelTextEditRightValue.Manager, DisplayTextManager).WriteDoubleToControl(If(Double.IsNaN(p_Constraint.SimpleEntry_RightValue), 0, p_Constraint.SimpleEntry_RightValue))
                Else
                    ExcelTextEditRightValue.Manager.WriteRangeToControl(p_Constraint.SimpleEntry_RightRange)
                End If
                ' Snapshot taken after the box is filled, because UpdateDialog at the end copies
                ' this text back into the box outside EF mode, and the loaded right value would
                ' otherwise be replaced.
                m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
                PalEnumComboRightOperator.SelectedEnum = p_Constraint.SimpleEntry_RightOperator

                'Set temporal statistic values
                Select Case p_Constraint.SimpleEntry_StatisticToConstrain
                    ' Stores the loaded parameter in the field for its statistic, because
                    ' UpdateDialog rewrites the parameter box from that field; any other statistic
                    ' leaves both fields unchanged.
                    Case OptimizerStatistic.Percentile
                        m_StatisticPercentileValue = p_Constraint.SimpleEntry_StatisticParameter
                    Case OptimizerStatistic.Target
                        m_StatisticTargetValue = p_Constraint.SimpleEntry_StatisticParameter
                End Select
            Else
                ' A formula constraint carries no simple-entry data, so these controls are reset
                ' to Value, Mean and 0, ready for a later switch of format.
                PalTLPCheckEditValueInCells.Checked = True
                PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Mean
                PalTextEditStatisticParameter.Manager.WriteDoubleToControl(0.0)

                'Write formula parameters
                DefineFormulaFlexibleValueForControl(ExcelTextEditFormula, p_Constraint.Formula_FormulaEntryMode(True))
            End If

            'EF Values

            'Minimum value, maximum value, number of current values and location of constraining values
            PalEnumComboEFConstrainingValues.SelectedEnum = p_Constraint.EF_LocationOfConstrainingValues
            ' Cleared so that the stored minimum and maximum written next are not overwritten by
            ' defaults derived from the right value when UpdateDialog runs.
            m_EFValuesRequireUpdate = False
            PalTextEditEFMinimumValue.Manager.WriteDoubleToControl(p_Constraint.EF_MinimumConstrainingValue)
            PalTextEditEFMaximumValue.Manager.WriteDoubleToControl(p_Constraint.EF_MaximumConstrainingValue)
            PalTextEditEFNumValues.Manager.WriteIntegerToControl(p_Constraint.EF_NumberOfConstrainingValuesBetweenMinAndMax)

            'Excel Range and values from list
            If p_Constraint.EF_ExcelRangeWithConstrainingValues Is Nothing Then
                ExcelTextEditEFRange.Text = ""
            Else
                ExcelTextEditEFRange.Manager.WriteRangeToControl(p_Constraint.EF_ExcelRangeWithConstrainingValues)
            End If
            ' Keeps the constraint's own list object; GetDialogState hands this same reference
            ' back unless TableOfValuesClosed has replaced it.
            m_TempEFListedValues = p_Constraint.EF_ConstrainingValuesFromList
        Finally
            m_PreventEvents = False
        End Try
        ' Runs after Finally has cleared m_PreventEvents; otherwise UpdateDialog would return at
        ' once and the layout would not match the loaded format.
        UpdateDialog()
    End Sub 'SetDialogState

    ''' <summary>
    ''' GetDialogState 
    ''' </summary>
    ''' <param name="p_Constraint">p_optConstraint is a reference object - it is created and the
    ''' attributes set outside this method. When this method is called by the user, therefore,
    ''' the dialog sets the p_optConstraint object to the current dialog state
    ''' </param>
    ''' <remarks></remarks>
    Private Sub GetDialogState(p_Constraint As OptConstraint) Implements IOptimizationConstraintDialog.GetDialogState
        ' The caller must pass an OptConstraintInMemory; any other OptConstraint makes this CType
        ' throw InvalidCastException.
        Dim lThisConstraint As OptConstraintInMemory = CType(p_Constraint, OptConstraintInMemory)

        'Constraint Format
        Dim lSelectedFormat = CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)
        ' All three non-formula formats use simple entry; efficient frontier is marked only by the
        ' flag set on the next line.
        Select Case lSelectedFormat
            Case OptimizerConstraintFormat.TwoSided, OptimizerConstraintFormat.OneSided, OptimizerConstraintFormat.EfficientFrontier
                lThisConstraint.EntryMode = OptimizerConstraintEntryMode.Simple
            Case OptimizerConstraintFormat.Formula
                lThisConstraint.EntryMode = OptimizerConstraintEntryMode.Formula
        End Select
        lThisConstraint.UseForEfficientFrontier = lSelectedFormat = OptimizerConstraintFormat.EfficientFrontier

        If Not lSelectedFormat = OptimizerConstraintFormat.Formula Then
            'Simulation Statistic Value
            If PalTLPCheckEditValueInCells.Checked Then
                lThisConstraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Value
            Else
                lThisConstraint.SimpleEntry_StatisticToConstrain = CType(PalEnumComboSimulationStatistic.SelectedEnum, OptimizerStatistic)
            End If

            'Statistic Parameter value
            If lThisConstraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Target Or lThisConstraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Percentile Then
                lThisConstraint.SimpleEntry_StatisticParameter = PalTextEditStatisticParameter.Manager.ReadDoubleFromControl()
            End If
            ' The range to constrain is read in every non-formula format, including efficient
            ' frontier.
            lThisConstraint.SimpleEntry_ConstrainedRange = ExcelTextEditRangeToConstrain.Manager.ReadRangeFromControl()

            If lSelectedFormat <> OptimizerConstraintFormat.EfficientFrontier Then
                ' Each side is read as a range first; when this gives Nothing, the number in the
                ' box is read instead through DisplayTextManager.
                Dim lLeftRange = ExcelTextEditLeftValue.Manager.ReadRangeFromControl()
                Dim lRightRange = ExcelTextEditRightValue.Manager.ReadRangeFromControl()
                Select Case lSelectedFormat
                    ' One-sided stores only the right side and sets the left operator to None,
                    ' which is also how SetDialogState recognises a one-sided constraint next
                    ' time; the object's left value is left untouched.
                    Case OptimizerConstraintFormat.OneSided
                        lThisConstraint.SimpleEntry_RightOperator = CType(PalEnumComboRightOperator.SelectedEnum, OptimizerConstraintOperator)
                        If lRightRange IsNot Nothing Then
                            lThisConstraint.SimpleEntry_RightValueOrRange_Set(lRightRange)
                        Else
                            lThisConstraint.SimpleEntry_RightValueOrRange_Set(CType(ExcelTextEditRightValue.Manager, DisplayTextManager).ReadDoubleFromControl())
                        End If
                        lThisConstraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
                    ' Two-sided writes both sides, each as a range when one was entered or as a
                    ' number otherwise, together with both operators.
                    Case OptimizerConstraintFormat.TwoSided
                        If lLeftRange IsNot Nothing Then
                            lThisConstraint.SimpleEntry_LeftValueOrRange_Set(lLeftRange)
                        Else
                            lThisConstraint.SimpleEntry_LeftValueOrRange_Set(CType(ExcelTextEditLeftValue.Manager, DisplayTextManager).ReadDoubleFromControl())
                        End If
                        lThisConstraint.SimpleEntry_LeftOperator = CType(PalEnumComboLeftOperator.SelectedEnum, OptimizerConstraintOperator)
                        lThisConstraint.SimpleEntry_RightOperator = CType(PalEnumComboRightOperator.SelectedEnum, OptimizerConstraintOperator)
                        If lRightRange IsNot Nothing Then
                            lThisConstraint.SimpleEntry_RightValueOrRange_Set(lRightRange)
                        Else
                            lThisConstraint.SimpleEntry_RightValueOrRange_Set(CType(ExcelTextEditRightValue.Manager, DisplayTextManager).ReadDoubleFromControl)
                        End If
                End Select
            Else
                'EF Extra controls (Location of constrains, Min-Max Values, List and Range) 
                lThisConstraint.SimpleEntry_RightOperator = CType(PalEnumComboRightOperator.SelectedEnum, OptimizerConstraintOperator)
                ' In EF mode the right operator is kept, but no right value is read because that
                ' box shows a label; only the source picked in the location combo is written, and
                ' the other sources' stored values stay as they were.
                lThisConstraint.EF_LocationOfConstrainingValues = CType(PalEnumComboEFConstrainingValues.SelectedEnum, OptimizerLocationOfEfficientFrontierConstrainingValues)
                Select Case lThisConstraint.EF_LocationOfConstrainingValues
                    Case OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
                        lThisConstraint.EF_MinimumConstrainingValue = PalTextEditEFMinimumValue.Manager.ReadDoubleFromControl()
                        lThisConstraint.EF_MaximumConstrainingValue = PalTextEditEFMaximumValue.Manager.ReadDoubleFromControl()
                        lThisConstraint.EF_NumberOfConstrainingValuesBetweenMinAndMax = PalTextEditEFNumValues.Manager.ReadIntegerFromControl
                    Case OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
                        ' m_TempEFListedValues must not be Nothing here, or Count throws; Validate
                        ' rejects a missing or empty list whenever the table button is enabled, as
                        ' it is in Listed mode.
                        lThisConstraint.EF_ConstrainingValuesFromList = m_TempEFListedValues
                        lThisConstraint.EF_NumberOfConstrainingValuesListed = m_TempEFListedValues.Count
                    Case OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
                        lThisConstraint.EF_ExcelRangeWithConstrainingValues = ExcelTextEditEFRange.Manager.ReadRangeFromControl()
                End Select
                ' Set every time an efficient-frontier constraint is saved, whichever location of
                ' values was chosen.
                lThisConstraint.EF_SettingsHaveBeenDefined = True
            End If
        Else
            ' Formula constraints store only the formula text; the simple-entry fields on the
            ' object are not touched.
            lThisConstraint.Formula_FormulaEntryMode(True) = ExcelTextEditFormula.Text
        End If

        ' These lines run for every format; the description is trimmed, and the four advanced
        ' options are copied from m_Constraint, so whatever the advanced-options handler left on
        ' that object is what the caller receives.
        lThisConstraint.Description = Trim(PalTextEditDescription.Text)
        lThisConstraint.ConstraintType = m_Constraint.ConstraintType
        lThisConstraint.Precision = m_Constraint.Precision
        lThisConstraint.EvaluationTime = m_Constraint.EvaluationTime
        lThisConstraint.PenaltyFunctionFormula(True) = m_Constraint.PenaltyFunctionFormula(True)

        'Clean resources.
        lThisConstraint = Nothing

    End Sub

    ''' <summary>
    ''' Called when the advanced-options dialog closes; on success UpdateDialog rebuilds the summary
    ''' from m_Constraint, and on cancel nothing changes.
    ''' </summary>
    Private Sub AdvancedOptionsClosed(p_Cancelled As Boolean) Implements IOptimizationConstraintDialog.AdvancedOptionsClosed
        If Not p_Cancelled Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' On success the new list replaces the reference, so GetDialogState returns it and the summary
    ''' shows it; a cancel keeps the previous list.
    ''' </summary>
    Private Sub TableOfValuesClosed(p_Cancelled As Boolean, p_NewValues As List(Of Double)) Implements IOptimizationConstraintDialog.TableOfValuesClosed
        'If user didn't cancel, change temporal list of values
        If Not p_Cancelled Then
            m_TempEFListedValues = p_NewValues
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Central refresh, called after user changes and at the end of SetDialogState, and returns at
    ''' once while m_PreventEvents is set. It enables the statistic controls, reconfigures and
    ''' refills the parameter box, lays out columns and rows for the chosen format, and rewrites
    ''' both summary texts.
    ''' </summary>
    Public Sub UpdateDialog() Implements IOptimizationConstraintDialog.UpdateDialog
        If m_PreventEvents Then
            Return
        End If

        Dim lSelectedFormat As OptimizerConstraintFormat = CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)

        'Enable or disable controls according to selected values
        PalTLPCheckEditValueInCells.Enabled = Not (lSelectedFormat = OptimizerConstraintFormat.Formula)
        PalTLPCheckEditSimulationStatistic.Enabled = Not (lSelectedFormat = OptimizerConstraintFormat.Formula)
        ' The statistic combo is enabled only when simulation statistic is checked and the format
        ' is not Formula; the parameter box also needs Target or Percentile to be selected.
        PalEnumComboSimulationStatistic.Enabled = PalTLPCheckEditSimulationStatistic.Checked AndAlso Not (lSelectedFormat = OptimizerConstraintFormat.Formula)

        PalTextEditStatisticParameter.Enabled = PalEnumComboSimulationStatistic.Enabled And
                                                (PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Target Or
                                                 PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Percentile)

        'Write target/percentile value only if selected statitic is a valid option
        If PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Target Then
            PalTextEditStatisticParameter.Manager.ConfigureDoubleField(Me.Context, Localizer.MiscText("Target"), TextManagerPercentSupport.DisallowPercent, Double.MinValue, Double.MaxValue, True, True, Double.NaN, Double.NaN)
            PalTextEditStatisticParameter.Manager.WriteDoubleToControl(m_StatisticTargetValue)
        ElseIf PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Percentile Then
            PalTextEditStatisticParameter.Manager.ConfigureDoubleField(Me.Context, Localizer.MiscText("Percentile"), TextManagerPercentSupport.RequirePercent, 0, 1, False, False, Double.NaN, Double.NaN)
            PalTextEditStatisticParameter.Manager.WriteDoubleToControl(m_StatisticPercentileValue)
        End If

        'Default for Double Simple Entry is Greather than or equal to...
        If lSelectedFormat = OptimizerConstraintFormat.TwoSided AndAlso PalEnumComboLeftOperator.SelectedIndex = -1 Then
            PalEnumComboLeftOperator.SelectedEnum = OptimizerConstraintOperator.GreaterOrEqual
        End If

        'Change controls visibility
        UpdateDynamicControlsDisplay(lSelectedFormat)

        'Change right/left constrain temporal value depending if selected format is EF
        If lSelectedFormat = OptimizerConstraintFormat.EfficientFrontier Then
            Localizer.SetControlText(ExcelTextEditRightValue)
        Else
            ExcelTextEditRightValue.Text = m_RightConstrainTemporalValue
        End If

        'Change Advanced Options Summary text
        DXButtonEditAdvancedOptions.Text = GetConstraintAdvancedOptionsText()

        'If list values is not nothing, write text in summary
        If m_TempEFListedValues IsNot Nothing Then DXButtonEditEFTableValues.Text = "{" & String.Join(Context.ExcelLocalization.ListSeparator, m_TempEFListedValues) & "}"
    End Sub

    ''' <summary>
    ''' Change dialog controls display according to selected format.
    ''' </summary>
    ''' <param name="p_SelectedConstraintFormat">Selected format</param>
    ''' <remarks></remarks>
    Private Sub UpdateDynamicControlsDisplay(ByVal p_SelectedConstraintFormat As OptimizerConstraintFormat)
        ' Decides which of the five definition columns and the formula row are shown for a format,
        ' sizes the columns, collapses rows, then shrinks the definition row and the form by the
        ' collapsed height. Layout is suspended meanwhile so the form is not laid out again at
        ' each step.
        Dim lShowLeftValue As Boolean = False
        Dim lShowLeftOperator As Boolean = False
        Dim lShowRangeToConstrain As Boolean = False
        Dim lShowRightOperator As Boolean = False
        Dim lShowRightValue As Boolean = False
        Dim lShowFormulaEntry As Boolean = False

        Dim lLeftControlWidth As Single = 0
        Dim lLeftOperatorWidth As Single = 0
        Dim lRangeToConstrainWidth As Single = 0
        Dim lRightOperatorWidth As Single = 0
        Dim lRightValueWidth As Single = 0
        Dim lLeftConstraintText As String = ""

        'Prevent painting changes..
        SuspendLayout()

        ' One-sided and efficient frontier show the same columns (range, right operator, right
        ' value), two-sided adds the left value and operator, and formula shows only the formula
        ' row; any other value throws PalException.
        Select Case p_SelectedConstraintFormat
            Case OptimizerConstraintFormat.OneSided
                lLeftConstraintText = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Value")
                lShowRangeToConstrain = True
                lShowRightOperator = True
                lShowRightValue = True
            Case OptimizerConstraintFormat.TwoSided
                lLeftConstraintText = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Value")
                lShowLeftValue = True
                lShowLeftOperator = True
                lShowRangeToConstrain = True
                lShowRightOperator = True
                lShowRightValue = True
            Case OptimizerConstraintFormat.Formula
                lLeftConstraintText = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Formula")
                lShowFormulaEntry = True
            Case OptimizerConstraintFormat.EfficientFrontier
                lLeftConstraintText = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Value")
                lShowRangeToConstrain = True
                lShowRightOperator = True
                lShowRightValue = True
            Case Else
                Throw New PalException("Unexpected Constraint format.")
        End Select

        'Left constraining value section
        If lShowLeftValue Then
            lLeftControlWidth = CONSTRAINING_COLUMN_WIDTH
        End If
        If lShowLeftOperator Then
            lLeftOperatorWidth = OPERATOR_COLUMN_WIDTH
        End If
        'Range to constrain column
        If lShowRangeToConstrain Then
            lRangeToConstrainWidth = CONSTRAINING_COLUMN_WIDTH
        End If
        'Right Operator column
        If lShowRightOperator Then
            lRightOperatorWidth = OPERATOR_COLUMN_WIDTH
        End If
        'Right constraining value
        If lShowRightValue Then
            lRightValueWidth = CONSTRAINING_COLUMN_WIDTH
        End If

        'Change controls visibility
        '---------------

        'Left conditioning values
        PalTLPLabelLeftConstrainingValues.Text = lLeftConstraintText
        ' The left label is shown for two-sided, with its 'Value' text, and for formula, with its
        ' 'Formula' text.
        PalTLPLabelLeftConstrainingValues.Visible = lShowLeftValue Or lShowFormulaEntry
        ExcelTextEditLeftValue.Visible = lShowLeftValue
        ExcelTextEditLeftValue.Enabled = lShowLeftValue
        'define interface
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles(0).Width = lLeftControlWidth

        'Left Operator
        PalEnumComboLeftOperator.Visible = lShowLeftOperator
        PalEnumComboLeftOperator.Enabled = lShowLeftOperator
        'define interface
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles(1).Width = lLeftOperatorWidth

        'Range to constraint 
        PalTLPLabelRangeToConstrain.Visible = lShowRangeToConstrain
        ExcelTextEditRangeToConstrain.Visible = lShowRangeToConstrain
        ExcelTextEditRangeToConstrain.Enabled = lShowRangeToConstrain
        'define interface
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles(2).Width = lRangeToConstrainWidth

        'Right Operator
        PalEnumComboRightOperator.Visible = lShowRightOperator
        PalEnumComboRightOperator.Enabled = lShowRightOperator
        'define interface
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles(3).Width = lRightOperatorWidth

        'Right Constraining value
        PalTLPLabelRightConstrainingValues.Visible = lShowRightValue
        ExcelTextEditRightValue.Visible = lShowRightValue
        ' In EF mode the right value stays visible but disabled, because it only shows a label and
        ' Validate skips disabled boxes.
        ExcelTextEditRightValue.Enabled = lShowRightValue And Not (p_SelectedConstraintFormat = OptimizerConstraintFormat.EfficientFrontier)
        'define interface
        Me.TableLayoutPanelDefinitionSettings.ColumnStyles(4).Width = lRightValueWidth

        'Formula entry
        Me.TableLayoutPanelDefinitionSettings.RowStyles(1).Height = If(lShowFormulaEntry, 0, m_StandardRowHeight)
        Me.TableLayoutPanelDefinitionSettings.RowStyles(2).Height = If(Not lShowFormulaEntry, 0, m_StandardRowHeight)
        ExcelTextEditFormula.Enabled = lShowFormulaEntry
        ExcelTextEditFormula.Visible = lShowFormulaEntry

        ' Show the EF textEdits
        UpdateEFControlsStatus(PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier)

        'Adjust Table Layout height
        Dim lHeightOffset = GetHiddenControlsHeight(Me.TableLayoutPanelDefinitionControls) - Me.TableLayoutPanelDefinitionControls.GetControlFromPosition(0, 0).Margin.Top - Me.TableLayoutPanelDefinitionControls.GetControlFromPosition(0, 0).Margin.Bottom
        Me.TableLayoutPanelDefinitionControls.RowStyles(0).Height = m_DefinitionSettingsRowOriginalHeight - lHeightOffset
        ' Both sizes are computed from the originals, never from the current size, so switching
        ' formats repeatedly always gives the same result.
        Me.ClientSize = New Size(Me.ClientSize.Width, m_FormOriginalHeight - CInt(lHeightOffset))

        ResumeLayout()
    End Sub

    ''' <summary>
    ''' Change EF control status and visibility
    ''' </summary>
    ''' <param name="p_IncludeControls">if true, include controls</param>
    ''' <remarks></remarks>
    Private Sub UpdateEFControlsStatus(ByVal p_IncludeControls As Boolean)
        'Contorl Flags
        Dim lShowMinMaxControls As Boolean = False
        ' Shows the EF panel only in efficient-frontier mode and, within it, only the rows for the
        ' chosen location of values: min, max and count for BetweenMinAndMax, the table button for
        ' Listed, and the range box for InExcelRange. Heights start at 0, so every row is
        ' collapsed when the panel is hidden.
        Dim lShowTableValues As Boolean = False
        Dim lShowRangeOrList As Boolean = False

        'Control heights
        Dim lEFTitleMinHeight As Single = 0
        Dim lEFMinValueHeight As Single = 0
        Dim lEFTableValuesHeight As Single = 0
        Dim lEFRangeOrListHeight As Single = 0

        TableLayoutPanelEFSettings.Visible = p_IncludeControls
        PalTLPLabelEFConstrainingValues.Visible = p_IncludeControls
        PalEnumComboEFConstrainingValues.Visible = p_IncludeControls

        'If controls visibility is set to true, update its height

        If p_IncludeControls Then

            ' The title row is always shown while the panel is included; the row of the selected
            ' group also gets the standard height.
            lEFTitleMinHeight = m_StandardRowHeight

            Select Case CType(PalEnumComboEFConstrainingValues.SelectedEnum, OptimizerLocationOfEfficientFrontierConstrainingValues)
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
                    lShowMinMaxControls = True
                    lShowTableValues = False
                    lShowRangeOrList = False
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
                    lShowMinMaxControls = False
                    lShowTableValues = True
                    lShowRangeOrList = False
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
                    lShowMinMaxControls = False
                    lShowTableValues = False
                    lShowRangeOrList = True
            End Select

            ' Only one group receives a height, and rows 1 to 3 all share the min-max height
            ' assigned below.
            If lShowMinMaxControls Then
                lEFMinValueHeight = m_StandardRowHeight
            ElseIf lShowTableValues Then
                lEFTableValuesHeight = m_StandardRowHeight
            ElseIf lShowRangeOrList Then
                lEFRangeOrListHeight = m_StandardRowHeight
            End If
        End If

        PalTLPLabelEFConstrainingValues.Visible = p_IncludeControls
        PalEnumComboEFConstrainingValues.Visible = p_IncludeControls
        PalEnumComboEFConstrainingValues.Enabled = p_IncludeControls

        'Min-Max controls visibility
        PalTLPLabelEFMinimumValue.Visible = lShowMinMaxControls
        PalTLPLabelEFMaximumValue.Visible = lShowMinMaxControls
        PalTLPLabelEFNumValues.Visible = lShowMinMaxControls
        PalTextEditEFMinimumValue.Visible = lShowMinMaxControls
        PalTextEditEFMinimumValue.Enabled = lShowMinMaxControls
        PalTextEditEFMaximumValue.Visible = lShowMinMaxControls
        PalTextEditEFMaximumValue.Enabled = lShowMinMaxControls
        PalTextEditEFNumValues.Visible = lShowMinMaxControls
        PalTextEditEFNumValues.Enabled = lShowMinMaxControls

        'Write default Min Max values if required
        If m_EFValuesRequireUpdate And PalEnumComboEFConstrainingValues.SelectedEnum = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax Then

            Dim lRightValue As Double = Double.NaN
            Dim lRightRange As Microsoft.Office.Interop.Excel.Range = ExcelTextEditRightValue.Manager.ReadRangeFromControl()

            If lRightRange Is Nothing Then
                lRightValue = CType(ExcelTextEditRightValue.Manager, DisplayTextManager).ReadDoubleFromControl()
            Else
                Try
                    Dim lControlValue = XLRange.CellToDateOrDouble(XLRange.GetFirstVisibleCellInRange(lRightRange))
                    If TypeOf lControlValue Is Double Then
                        lRightValue = CType(lControlValue, Double)
                    End If
                Catch ex As Exception
                    ' A failure while reading the cell is only logged; the minimum and maximum
                    ' keep their current text.
                    Context.DebugLog.WriteText(String.Format("Error defining default values for EF constraints: {0}", ex.Message))
                Finally
                    ' Runs whether or not reading the cell succeeded.
                    GCUtil.CollectAndRunFinalizers()
                End Try
            End If

            If Not Double.IsNaN(lRightValue) Then
                ' Min and Max keep the bounds ordered for negative values: 50 gives 45 and 55,
                ' while -50 gives -45 and -55, so the minimum is -55 and the maximum -45; a right
                ' value of 0 gives 0 for both.
                PalTextEditEFMinimumValue.Manager.WriteDoubleToControl(Math.Min(lRightValue * 0.90, lRightValue * 1.10))
                PalTextEditEFMaximumValue.Manager.WriteDoubleToControl(Math.Max(lRightValue * 0.90, lRightValue * 1.10))
            End If
            ' Cleared even when nothing was written, so a later refresh does not retry until the
            ' format is switched to efficient frontier again.
            m_EFValuesRequireUpdate = False
        End If

        'Table values
        PalTLPLabelEFTableValues.Visible = lShowTableValues
        DXButtonEditEFTableValues.Visible = lShowTableValues
        DXButtonEditEFTableValues.Enabled = lShowTableValues

        'Range Text edit
        PalTLPLabelEFRange.Visible = lShowRangeOrList
        ExcelTextEditEFRange.Visible = lShowRangeOrList
        ExcelTextEditEFRange.Enabled = lShowRangeOrList

        'Reset all rows to absolute to clean any resize factor used
        With Me.TableLayoutPanelEFSettings
            ' With SizeType.Absolute the heights below are used as given: row 0 takes the title
            ' height, rows 1 to 3 the min-max height, row 4 the table height, and row 5 the range
            ' height.
            .RowStyles(0).SizeType = SizeType.Absolute
            .RowStyles(1).SizeType = SizeType.Absolute
            .RowStyles(2).SizeType = SizeType.Absolute
            .RowStyles(3).SizeType = SizeType.Absolute
            .RowStyles(4).SizeType = SizeType.Absolute
            .RowStyles(5).SizeType = SizeType.Absolute

            .RowStyles(0).Height = lEFTitleMinHeight

            .RowStyles(1).Height = lEFMinValueHeight
            .RowStyles(2).Height = lEFMinValueHeight
            .RowStyles(3).Height = lEFMinValueHeight

            .RowStyles(4).Height = lEFTableValuesHeight

            .RowStyles(5).Height = lEFRangeOrListHeight
        End With

        'Adjust Table Layout height
        If p_IncludeControls Then
            ' Only rows holding controls count; in Listed mode rows 1, 2, 3 and 5 collapse, so
            ' with a standard height of 25 the panel and row 3 of the definition table lose 100.
            Dim lHeightOffset = GetHiddenControlsHeight(TableLayoutPanelEFSettings)
            TableLayoutPanelEFSettings.Height = m_EFSettingsOriginalRowHeight - lHeightOffset
            Me.TableLayoutPanelDefinitionSettings.RowStyles(3).Height = m_EFSettingsOriginalRowHeight - lHeightOffset
        Else
            ' Outside EF mode, row 3 of the definition table, which holds the EF panel, takes no
            ' space.
            Me.TableLayoutPanelDefinitionSettings.RowStyles(3).Height = 0
        End If
    End Sub

#End Region '#Region "Public Methods"

    '--------------------------------------------------------------------------------------------------------------------
#Region "Event Handlers"

    ''' <summary>
    ''' Saves the right value text before UpdateDialog replaces it with the EF label, and asks for
    ''' fresh min-max defaults only when the new format is efficient frontier.
    ''' </summary>
    Private Sub ConstraintFormatChanged(s As Object, e As EventArgs) Handles PalEnumComboConstraintFormat.SelectedIndexChanged
        If m_PreventEvents Then Return

        If PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier Then
            m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
        End If
        m_EFValuesRequireUpdate = PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier

        UpdateDialog()
    End Sub

    ''' <summary>
    ''' A different statistic changes which controls are enabled and which saved parameter is shown,
    ''' so the dialog is refreshed.
    ''' </summary>
    Private Sub PalEnumComboSimulationStatistic_SelectedIndexChanged(s As Object, e As EventArgs) Handles PalEnumComboSimulationStatistic.SelectedIndexChanged
        If m_PreventEvents Then Return

        UpdateDialog()
    End Sub

    ''' <summary>
    ''' EditValueChanging fires before the combo changes, so SelectedEnum still holds the outgoing
    ''' statistic and the box still shows its parameter; that value is saved under the outgoing
    ''' statistic before UpdateDialog writes in the incoming one. Skipped when there was no previous
    ''' selection.
    ''' </summary>
    Private Sub PalEnumComboSimulationStatistic_SelectedIndexChanging(s As Object, e As ChangingEventArgs) Handles PalEnumComboSimulationStatistic.EditValueChanging
        'Save temporal values
        If e.OldValue IsNot Nothing Then
            If PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Target Then
                m_StatisticTargetValue = CType(PalTextEditStatisticParameter.Manager, DisplayTextManager).ReadDoubleFromControl()
            End If
            If PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Percentile Then
                m_StatisticPercentileValue = CType(PalTextEditStatisticParameter.Manager, DisplayTextManager).ReadDoubleFromControl()
            End If
        End If
    End Sub

    Private Sub DXButtonEditAdvancedOptions_ButtonClick(s As Object, e As EventArgs) Handles DXButtonEditAdvancedOptions.ButtonClick
        ' AdvancedOptionsClosed calls UpdateDialog, which rewrites the right value box from this
        ' snapshot, so the current text is saved first when it is not the EF display text.
        If PalEnumComboConstraintFormat.SelectedEnum <> OptimizerConstraintFormat.EfficientFrontier Then
            m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
        End If

        ' The second argument tells the host whether the dialog is in efficient-frontier mode; the
        ' result returns through AdvancedOptionsClosed.
        RaiseEvent DisplayAdvancedOptionsDialog(m_Constraint, PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier)
    End Sub

    ''' <summary>
    ''' Ignored while events are suppressed, so loading in SetDialogState takes its own snapshot of
    ''' the right value instead.
    ''' </summary>
    Private Sub ExcelTextEditRightValue_TextChanged(s As Object, e As EventArgs) Handles ExcelTextEditRightValue.TextChanged
        If m_PreventEvents Then Return

        ' Keeps the saved right value in step with the box outside EF mode.
        If PalEnumComboConstraintFormat.SelectedEnum <> OptimizerConstraintFormat.EfficientFrontier Then
            m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
        End If
    End Sub

    ''' <summary>
    ''' Changing where the EF values come from re-lays out the EF rows through UpdateDialog.
    ''' </summary>
    Private Sub PalEnumComboEFConstrainingValues_SelectedIndexChanged(s As Object, e As EventArgs) Handles PalEnumComboEFConstrainingValues.SelectedIndexChanged
        If m_PreventEvents Then Return

        UpdateDialog()
    End Sub

    ''' <summary>
    ''' A single handler serves both check boxes, since checking one changes which statistic
    ''' controls are enabled.
    ''' </summary>
    Private Sub ConstrainAppliesTo_Changed(s As Object, e As EventArgs) Handles PalTLPCheckEditValueInCells.CheckedChanged,
                                                                 PalTLPCheckEditSimulationStatistic.CheckedChanged
        If m_PreventEvents Then Return

        UpdateDialog()
    End Sub

    Private Sub DXButtonEditEFTableValues_ButtonClick(s As Object, e As EventArgs) Handles DXButtonEditEFTableValues.ButtonClick
        Dim lCurrentText As String = DXButtonEditEFTableValues.Text

        ' Passes the current list, which may be Nothing, to the host; the edited list comes back
        ' through TableOfValuesClosed.
        RaiseEvent DisplayTableOfValuesDialog(m_TempEFListedValues)
    End Sub

    ''' <summary>
    ''' Keeps the saved Target or Percentile value in step with typing, so the rewrite in
    ''' UpdateDialog shows what was typed; other statistics save nothing.
    ''' </summary>
    Private Sub StatisticParameter_Changed(s As Object, e As EventArgs) Handles PalTextEditStatisticParameter.TextChanged
        If m_PreventEvents Then Return

        If PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Target Then
            m_StatisticTargetValue = CType(PalTextEditStatisticParameter.Manager, DisplayTextManager).ReadDoubleFromControl()
        End If
        If PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.Percentile Then
            m_StatisticPercentileValue = CType(PalTextEditStatisticParameter.Manager, DisplayTextManager).ReadDoubleFromControl()
        End If
    End Sub

    ''' <summary>
    ''' A single handler serves all four range boxes; the clicked box's manager goes to the
    ''' selector, so the chosen range is written into that same box.
    ''' </summary>
    Private Sub ExcelTextEditConstrains_Click(ByVal s As Object, e As EventArgs) Handles ExcelTextEditLeftValue.Click, ExcelTextEditRightValue.Click, ExcelTextEditRangeToConstrain.Click, ExcelTextEditEFRange.Click
        Dim lThisControl As ExcelTextEdit = CType(s, ExcelTextEdit)

        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(Context, lThisControl.Manager, "", False, "", Nothing, Nothing))
    End Sub

    Private Sub ExcelTextEditFormula_Click(ByVal s As Object, e As EventArgs) Handles ExcelTextEditFormula.Click
        Dim lThisControl As ExcelTextEdit = CType(s, ExcelTextEdit)
        Dim lDefinedFormula = ""
        If lThisControl.Manager IsNot Nothing AndAlso lThisControl.Manager.ReadFlexibleValueFromControl IsNot Nothing Then
            ' The existing formula is turned into an Excel argument relative to the active cell to
            ' pre-fill the definition; with no stored value, the empty starting text is passed.
            lDefinedFormula = lThisControl.Manager.ReadFlexibleValueFromControl().ExcelLocalArgument(Context.ExcelApplication.ActiveCell, True)
        End If
        ' The callback passed here is how the edited formula returns into the formula box.
        RaiseEvent DisplayExcelFunctionDefinition(New ExcelUserFormulaEventArgs(Context, AddressOf ExcelFunctionDefinition_Callback, lDefinedFormula))
    End Sub

    ''' <summary>
    ''' Parses the formula the user defined back into the formula box.
    ''' </summary>
    Private Sub ExcelFunctionDefinition_Callback(p_UserDefinedFormula As String)
        DefineFormulaFlexibleValueForControl(ExcelTextEditFormula, p_UserDefinedFormula)
    End Sub

#End Region '#Region "Event Handlers"

    '--------------------------------------------------------------------------------------------------------------------
#Region "OK and Cancel Click"

    ''' <summary>
    ''' Handles the OK button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>OK Pressed - Changed dialog state</remarks>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        ' The base handler runs first; the dialog closes with OK only when Validate passes, and
        ' otherwise stays open showing the error from the failing check.
        MyBase.OnOKClick(sender, e)

        If Validate() Then
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Handles the help click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        ' Opens the help topic for constraints through the context.
        Context.DisplayHelp(HelpContext.IDH_constraints1)
    End Sub

#Region " Validation "

    ''' <summary>
    ''' Checks only enabled controls, because the layout methods disable every control hidden for
    ''' the current format, and stops at the first failure after showing its error. Order: statistic
    ''' parameter, value and range boxes, range-count and operator rules, formula, then the EF
    ''' inputs.
    ''' </summary>
    Private Function Validate() As Boolean
        'Validate active controls for dialog

        If PalTextEditStatisticParameter.Enabled Then
            If Not PalTextEditStatisticParameter.Manager.ValidateInteractive() Then Return False
        End If
        If ExcelTextEditLeftValue.Enabled Then
            If Not CType(ExcelTextEditLeftValue.Manager, DisplayTextManager).ValidateInteractive() Then Return False
        End If
        If ExcelTextEditRangeToConstrain.Enabled Then
            If Not CType(ExcelTextEditRangeToConstrain.Manager, DisplayTextManager).ValidateInteractive() Then Return False
        End If
        If ExcelTextEditRightValue.Enabled Then
            If Not CType(ExcelTextEditRightValue.Manager, DisplayTextManager).ValidateInteractive() Then Return False
        End If
        Dim lSelectedFormat = CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)

        If Not lSelectedFormat = OptimizerConstraintFormat.Formula Then
            'Validate ranges
            Dim lRangeToConstrain = ExcelTextEditRangeToConstrain.Manager.ReadRangeFromControl()
            Dim lLeftRange = ExcelTextEditLeftValue.Manager.ReadRangeFromControl()
            Dim lRightRange = ExcelTextEditRightValue.Manager.ReadRangeFromControl()
            Select Case lSelectedFormat
                ' A right range must have as many cells as the range to constrain; A1:A5 against
                ' B1:B4 compares 5 with 4 and fails. A right number needs no count check.
                Case OptimizerConstraintFormat.OneSided

                    If lRightRange IsNot Nothing Then
                        If Not CDbl(lRangeToConstrain.CountLarge) = CDbl(lRightRange.CountLarge) Then
                            CType(ExcelTextEditRightValue.Manager, DisplayTextManager).DisplayError(Localizer.Message("RangesSameNumberCells"))
                            Return False
                        End If
                    End If

                ' Two-sided applies the same cell-count rule to each side that holds a range,
                ' checking the left side first.
                Case OptimizerConstraintFormat.TwoSided

                    If lLeftRange IsNot Nothing Then
                        If Not CDbl(lRangeToConstrain.CountLarge) = CDbl(lLeftRange.CountLarge) Then
                            CType(ExcelTextEditLeftValue.Manager, DisplayTextManager).DisplayError(Localizer.Message("RangesSameNumberCells"))
                            Return False
                        End If
                    End If

                    If lRightRange IsNot Nothing Then
                        If Not CDbl(lRangeToConstrain.CountLarge) = CDbl(lRightRange.CountLarge) Then
                            CType(ExcelTextEditRightValue.Manager, DisplayTextManager).DisplayError(Localizer.Message("RangesSameNumberCells"))
                            Return False
                        End If
                    End If
                    ' Any exception from the operator check, of whatever kind, is shown as the
                    ' inconsistent-operators message.
                    Try
                        OptUtilsConstraints.ValidateConstraintOperators(CType(PalEnumComboLeftOperator.SelectedEnum, OptimizerConstraintOperator), CType(PalEnumComboRightOperator.SelectedEnum, OptimizerConstraintOperator))
                    Catch ex As Exception
                        CType(Context, WinFormsProductContext).DisplayFormError(Me, Localizer.Message("InconsistentOperators"))
                        Return False
                    End Try
                ' An efficient-frontier constraint may target a single cell only; a range of more
                ' than one cell fails.
                Case OptimizerConstraintFormat.EfficientFrontier
                    If CDbl(lRangeToConstrain.CountLarge) > 1.0 Then
                        CType(ExcelTextEditRangeToConstrain.Manager, DisplayTextManager).DisplayError(Localizer.Message("EFConstraintSingleCellRestriction"))
                        Return False
                    End If
            End Select
        End If

        'Validate formula entries
        Dim lActiveCell As Microsoft.Office.Interop.Excel.Range = Context.ExcelApplication.ActiveCell
        ' The formula must be non-blank after trimming and pass FormulaUtil.FormulaIsValid.
        If ExcelTextEditFormula.Enabled Then
            If Trim(ExcelTextEditFormula.Text) = "" OrElse Not FormulaUtil.FormulaIsValid(Context, Trim(ExcelTextEditFormula.Text),
                                                                                             True) Then
                CType(ExcelTextEditFormula.Manager, DisplayTextManager).DisplayError(Localizer.Message("InvalidConstraintFormula"))
                Return False
            End If
        End If

        'Validate EF controls
        ' Range controls
        If PalTextEditEFMinimumValue.Enabled Then
            If Not PalTextEditEFMinimumValue.Manager.ValidateInteractive() Then Return False
        End If
        If PalTextEditEFMaximumValue.Enabled Then
            If Not PalTextEditEFMaximumValue.Manager.ValidateInteractive() Then Return False
        End If
        If PalTextEditEFNumValues.Enabled Then
            If Not PalTextEditEFNumValues.Manager.ValidateInteractive() Then Return False
        End If

        'Table values
        If DXButtonEditEFTableValues.Enabled Then
            ' In Listed mode the list must exist and hold at least one value, or the error is
            ' shown against the table button.
            If m_TempEFListedValues Is Nothing OrElse m_TempEFListedValues.Count = 0 Then
                CType(Context, WinFormsProductContext).DisplayFormError(Me, Context.ResourceString(LocalizedStringCategory.ErrorMessage, "RiskOptimizer_Message_EFInvalidTableValues"), DXButtonEditEFTableValues)
                Return False
            End If
        End If

        'Validate location
        If ExcelTextEditEFRange.Enabled Then
            ' The range of EF values is validated only in InExcelRange mode, the only mode in
            ' which that box is enabled.
            If Not CType(ExcelTextEditEFRange.Manager, DisplayTextManager).ValidateInteractive() Then Return False
        End If

        'Return
        Return True
    End Function
#End Region '#Region " Validation "

#End Region '#Region "OK and Cancel Click"

    '--------------------------------------------------------------------------------------------------------------------
#Region "Internal or private methods"

    ''' <summary>
    ''' Returns the collapsed height of a table layout. Controls are grouped by row; a row with
    ''' height 0 counts m_StandardRowHeight, a nested TableLayoutPanel counts its own collapsed
    ''' height found recursively, the largest figure in each row counts, and rows are summed. With a
    ''' standard height of 25, two collapsed rows plus a nested panel with one collapsed row give
    ''' 75.
    ''' </summary>
    Private Function GetHiddenControlsHeight(p_TableLayoutControl As TableLayoutPanel) As Single
        'Group the controls by row and add up the height of the rows that have been collapsed
        Return p_TableLayoutControl.Controls.Cast(Of Control)().GroupBy(Function(lControl) p_TableLayoutControl.GetRow(lControl)).Sum(Function(lRowGroup) lRowGroup.Max(Function(lRowControl) If(lRowControl.GetType() Is GetType(TableLayoutPanel), GetHiddenControlsHeight(CType(lRowControl, TableLayoutPanel)), If(p_TableLayoutControl.RowStyles(lRowGroup.Key).Height = 0, m_StandardRowHeight, 0))))
    End Function

    ''' <summary>
    ''' Define FlexibleValue for selected control
    ''' </summary>
    ''' <param name="p_Control">defined control</param>
    ''' <remarks></remarks>
    Private Sub DefineFormulaFlexibleValueForControl(ByVal p_Control As ExcelTextEdit, ByVal p_DefinedFormula As String)
        ' Builds a FlexibleValue from the formula text relative to the active cell, allowing a
        ' formula or a positive double, and writes it into the box.
        Dim lFlexibleValue As FlexibleValue
        lFlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Context.ExcelApplication.ActiveCell, p_DefinedFormula, FlexibleValueAllowedType.FormulaOrPosDouble)
        p_Control.Manager().WriteFlexibleValueToControl(lFlexibleValue)
    End Sub

    ''' <summary>
    ''' Builds the one-line summary shown in the advanced-options button from m_Constraint, which
    ''' must already be set.
    ''' </summary>
    Private Function GetConstraintAdvancedOptionsText() As String
        'Function result
        Dim lResult As String = Localizer.MiscText("AdvancedOptionsSummary_None")

        Dim lConstraint As OptConstraint = Me.m_Constraint

        ' Default settings give the 'none' summary: for efficient frontier, hard with precision -1
        ' regardless of evaluation time; for the other formats, the same plus EachSimulation
        ' evaluation.
        Select Case PalEnumComboConstraintFormat.SelectedEnum
            Case OptimizerConstraintFormat.EfficientFrontier
                If lConstraint.ConstraintType = OptimizerConstraintType.Hard And lConstraint.Precision = -1 Then
                    Return lResult
                End If
            Case Else
                If lConstraint.ConstraintType = OptimizerConstraintType.Hard And lConstraint.Precision = -1 And lConstraint.EvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation Then
                    Return lResult
                End If
        End Select
        'Hard/Soft Constraint
        If lConstraint.ConstraintType = OptimizerConstraintType.Hard Then
            lResult = Localizer.MiscText("AdvancedOptionsSummary_HardConstraint")
            'precision
            If lConstraint.Precision <> -1.0 Then
                lResult &= ", " & Localizer.MiscText("AdvancedOptionsSummary_Precision", FormatUtil.FormatSimpleValue(lConstraint.Precision, False, Me.Context))
            End If
            If lConstraint.EvaluationTime <> OptimizerConstraintEvaluationTime.EachSimulation Then
                lResult &= ", " & Localizer.MiscText("AdvancedOptionsSummary_EvaluationTime", OptUtilsGeneral.EvaluationTimeShortToDisplayString(Context, lConstraint.EvaluationTime))
            End If
        Else
            ' A soft summary always includes the penalty formula, which needs m_Constraint to be
            ' an OptConstraintInMemory for the cast.
            lResult = Localizer.MiscText("AdvancedOptionsSummary_SoftConstraint")

            '	Penalty function
            lResult &= ", " & Localizer.MiscText("AdvancedOptionsSummary_PenaltyFunction", CType(m_Constraint, OptConstraintInMemory).PenaltyFunctionFormulaToDisplay(True, True))
        End If
        lConstraint = Nothing
        Return lResult
    End Function

#End Region '#Region "Internal or private methods"

    '--------------------------------------------------------------------------------------------------------------------
#Region "Event Declarations"

    ''' <summary>
    ''' The dialog opens none of these windows itself; it raises these events, and the host reports
    ''' back through AdvancedOptionsClosed, TableOfValuesClosed or the formula callback.
    ''' </summary>
    Public Event DisplayExcelRangeSelector As IOptimizationConstraintDialog.DisplayExcelRangeSelectorEventHandler Implements IOptimizationConstraintDialog.DisplayExcelRangeSelector
    Public Event DisplayAdvancedOptionsDialog As IOptimizationConstraintDialog.DisplayAdvancedOptionsDialogEventHandler Implements IOptimizationConstraintDialog.DisplayAdvancedOptionsDialog
    Public Event DisplayTableOfValuesDialog As IOptimizationConstraintDialog.DisplayTableOfValuesDialogEventHandler Implements IOptimizationConstraintDialog.DisplayTableOfValuesDialog
    Public Event DisplayExcelFunctionDefinition As IOptimizationConstraintDialog.DisplayExcelFunctionDefinitionEventHandler Implements IOptimizationConstraintDialog.DisplayExcelFunctionDefinition

#End Region '#Region "Event Declarations"


End Class
