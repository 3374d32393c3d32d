' Edits one optimization constraint in one of four formats: one-sided, two-sided, formula, or
' efficient frontier (EF). SetDialogState loads a constraint into the controls while change
' handlers are suppressed. UpdateDialog then shows, hides and resizes table rows and columns for
' the chosen format and shrinks the form by the height of the hidden rows. GetDialogState writes
' the controls back into an OptConstraintInMemory. The dialog never opens range selectors,
' advanced options, the table of values or the formula editor itself; it raises events, and the
' host reports back through AdvancedOptionsClosed, TableOfValuesClosed or the formula callback.
' The expected order is: construct, SetDialogState, show, then on OK pass Validate before
' GetDialogState is used.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI

''' <summary>
''' A view behind IOptimizationConstraintDialog: it holds only working copies of values that have no
''' control of their own (saved right text, listed EF values) and relies on the host to handle its
''' events.
''' </summary>
Public Class OptimizationConstraintDialog
    Inherits GalvatorDialog
    Implements IOptimizationConstraintDialog

#Region " Fields "

    ''' <summary>
    ''' Constraint passed to SetDialogState. Hard/soft type, precision and penalty formula are read
    ''' from this object rather than from controls, and ConstraintFormatChanged changes its
    ''' ConstraintType directly.
    ''' </summary>
    Private m_Constraint As OptConstraint
    ''' <summary>
    ''' True while code fills controls, so change handlers and UpdateDialog do nothing; every setter
    ''' resets it in a Finally block so an exception cannot leave the dialog unresponsive.
    ''' </summary>
    Private m_PreventEvents As Boolean
    Private m_IsEfficientFrontierModel As Boolean
    ''' <summary>
    ''' The four baselines below are captured once in the constructor; the layout code always
    ''' subtracts hidden height from these originals, so repeated updates never accumulate
    ''' shrinkage.
    ''' </summary>
    Private m_FormOriginalHeight As Integer
    Private m_DefinitionSettingsOriginalHeight As Integer
    Private m_DefinitionSettingsRowOriginalHeight As Single
    Private m_EFSettingsOriginalRowHeight As Single
    ''' <summary>
    ''' Height of the first EF settings row, used as the unit height for every shown row and as the
    ''' amount counted for every hidden row in GetHiddenControlsHeight.
    ''' </summary>
    Private m_StandardRowHeight As Single
    ''' <summary>
    ''' Last right-value text entered outside EF mode. In EF mode the right box shows label text
    ''' instead, and UpdateDialog writes this text back when another format is chosen.
    ''' </summary>
    Private m_RightConstrainTemporalValue As String
    ''' <summary>
    ''' Working list of EF values for the Listed location; replaced when the table dialog closes
    ''' with OK and written to the constraint only by GetDialogState.
    ''' </summary>
    Private m_TempEFListedValues As List(Of Double)
    ''' <summary>
    ''' When True and the EF location is BetweenMinAndMax, UpdateEFControlsStatus seeds minimum and
    ''' maximum from the right value (±10%) and then clears it. SetDialogState clears it so loaded
    ''' values survive; switching to EF sets it again.
    ''' </summary>
    Private m_EFValuesRequireUpdate As Boolean = True

#End Region

    Const OPERATOR_COLUMN_WIDTH As Integer = 11
    Const CONSTRAINING_COLUMN_WIDTH As Integer = 26

    Const iDH_constraints1 As HelpContext = HelpContext.h_constraints2

#Region " Construction "

    ''' <summary>
    ''' Typed view of the base context; the constructor only accepts an EvolverContext, so the
    ''' DirectCast matches what was passed in.
    ''' </summary>
    Public Shadows ReadOnly Property Context As EvolverContext
        Get
            Return DirectCast(MyBase.Context, EvolverContext)
        End Get
    End Property

    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_IsEfficientFrontierModel As Boolean)
        MyBase.New(p_Context)

        InitializeComponent()
        ' Suppressed during setup: a combo change here would run UpdateDialog while m_Constraint
        ' is still Nothing and before the row-height baselines exist.
        m_PreventEvents = True
        Try
            m_IsEfficientFrontierModel = p_IsEfficientFrontierModel

            Text = "Constraint Settings"
            InitializeControls()
            LocalizeControls()

            ' Measured after controls are initialized and localized, so the baselines describe the
            ' designer layout that the hidden-height arithmetic later shrinks from.
            m_FormOriginalHeight = ClientSize.Height
            m_DefinitionSettingsOriginalHeight = TableLayoutPanelDefinitionSettings.Height
            m_DefinitionSettingsRowOriginalHeight = TableLayoutPanelDefinitionControls.RowStyles(0).Height
            m_EFSettingsOriginalRowHeight = TableLayoutPanelEFSettings.Height
            m_StandardRowHeight = TableLayoutPanelEFSettings.RowStyles(0).Height
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Applies localized text to the caption and labels. The left-values label uses its "Value"
    ''' variant here; UpdateDynamicControlsDisplay switches it to "Formula" in formula mode.
    ''' </summary>
    Private Sub LocalizeControls()
        With Localizer
            .SetWindowCaption()

            .SetControlText(PalTLPLabelDescription)
            .SetControlText(PalTLPLabelType)
            .SetControlText(PalGroupControlDefinition)
            .SetControlText(PalTLPLabelAdvancedOptions)
            .SetControlText(PalTLPLabelLeftConstrainingValues, "Value")
            .SetControlText(PalTLPLabelRangeToConstrain)
            .SetControlText(PalTLPLabelRightConstrainingValues)
            .SetControlText(PalTLPLabelEFMinimumValue)
            .SetControlText(PalTLPLabelEFMaximumValue)
            .SetControlText(PalTLPLabelEFNumValues)
            .SetControlText(PalTLPLabelEFConstrainingValues)
            .SetControlText(PalTLPLabelEFTableValues)
            .SetControlText(PalTLPLabelEFRange)
        End With
    End Sub

#End Region

#Region " Dialog Fields Interaction "

    ''' <summary>
    ''' Format is derived with this priority: formula entry mode, then the EF flag, then two-sided
    ''' if both operators are not None, else one-sided. Example: simple entry, no EF, left and right
    ''' LessOrEqual gives TwoSided; left None gives OneSided.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_Constraint As OptConstraint) Implements IOptimizationConstraintDialog.SetDialogState
        m_Constraint = p_Constraint

        m_PreventEvents = True
        Try
            PalTextEditDescription.Text = p_Constraint.Description
            Dim p_ConstraintFormat As OptimizerConstraintFormat = OptimizerConstraintFormat.OneSided
            If p_Constraint.EntryMode = OptimizerConstraintEntryMode.Formula Then
                p_ConstraintFormat = OptimizerConstraintFormat.Formula
            ElseIf p_Constraint.UseForEfficientFrontier Then
                p_ConstraintFormat = OptimizerConstraintFormat.EfficientFrontier
            ElseIf (Not p_Constraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.None) And (Not p_Constraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.None) Then
                p_ConstraintFormat = OptimizerConstraintFormat.TwoSided
            Else
                p_ConstraintFormat = OptimizerConstraintFormat.OneSided
            End If
            ' Set while events are suppressed, so ConstraintFormatChanged does not snapshot text
            ' or force a hard constraint during loading.
            PalEnumComboConstraintFormat.SelectedEnum = p_ConstraintFormat
            If Not p_ConstraintFormat = OptimizerConstraintFormat.Formula Then
                If p_Constraint.SimpleEntry_LeftRange Is Nothing Then
                    ' A left value stored as NaN (no value) is shown as 0; a left range, when
                    ' present, takes precedence over the number.
                    ExcelTextEditLeftValue.Manager.WriteDoubleToControl(If(Double.IsNaN(p_Constraint.SimpleEntry_LeftValue), 0, p_Constraint.SimpleEntry_LeftValue))
                Else
                    ExcelTextEditLeftValue.Manager.WriteRangeToControl(p_Constraint.SimpleEntry_LeftRange)
                End If
                PalEnumComboLeftOperator.SelectedEnum = p_Constraint.SimpleEntry_LeftOperator


                If p_Constraint.SimpleEntry_ConstrainedRange Is Nothing Then
                    ExcelTextEditRangeToConstrain.Text = ""
                Else
                    ExcelTextEditRangeToConstrain.Manager.WriteRangeToControl(p_Constraint.SimpleEntry_ConstrainedRange)
                End If

                If p_Constraint.SimpleEntry_RightRange Is Nothing Then
                    ExcelTextEditRightValue.Manager.WriteDoubleToControl(If(Double.IsNaN(p_Constraint.SimpleEntry_RightValue), 0, p_Constraint.SimpleEntry_RightValue))
                Else
                    ExcelTextEditRightValue.Manager.WriteRangeToControl(p_Constraint.SimpleEntry_RightRange)
                End If


                ' Snapshot taken after the right box is filled, because UpdateDialog at the end of
                ' this method rewrites the box from this field outside EF mode.
                m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text


                PalEnumComboRightOperator.SelectedEnum = p_Constraint.SimpleEntry_RightOperator
            Else
                ' A formula is turned into a FlexibleValue relative to the active cell, the same
                ' path the formula editor callback uses.
                DefineFormulaFlexibleValueForControl(ExcelTextEditFormula, p_Constraint.Formula_FormulaEntryMode(True))
            End If

            ' EF settings are loaded for every format, so switching to EF later shows the values
            ' already stored on the constraint.
            PalEnumComboEFConstrainingValues.SelectedEnum = p_Constraint.EF_LocationOfConstrainingValues
            ' Cleared before min and max are written, so the ±10% seeding in
            ' UpdateEFControlsStatus does not overwrite the loaded values.
            m_EFValuesRequireUpdate = False
            PalTextEditEFMinimumValue.Manager.WriteDoubleToControl(p_Constraint.EF_MinimumConstrainingValue)
            PalTextEditEFMaximumValue.Manager.WriteDoubleToControl(p_Constraint.EF_MaximumConstrainingValue)
            PalTextEditEFNumValues.Manager.WriteIntegerToControl(p_Constraint.EF_NumberOfConstrainingValuesBetweenMinAndMax)

            If p_Constraint.EF_ExcelRangeWithConstrainingValues Is Nothing Then
                ExcelTextEditEFRange.Text = ""
            Else
                ExcelTextEditEFRange.Manager.WriteRangeToControl(p_Constraint.EF_ExcelRangeWithConstrainingValues)
            End If
            m_TempEFListedValues = p_Constraint.EF_ConstrainingValuesFromList
        Finally
            m_PreventEvents = False
        End Try

        ' Called after the Finally block, because UpdateDialog does nothing while m_PreventEvents
        ' is True.
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Writes the controls into the given constraint, which is cast to OptConstraintInMemory.
    ''' One-sided, two-sided and EF map to Simple entry mode; Formula maps to Formula.
    ''' </summary>
    Private Sub IOptimizationConstraintDialog_GetDialogState(ByVal p_Constraint As OptConstraint) Implements IOptimizationConstraintDialog.GetDialogState
        With CType(p_Constraint, OptConstraintInMemory)
            Dim p_NewConstrainFormat As OptimizerConstraintFormat = CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)

            Select Case p_NewConstrainFormat
                Case OptimizerConstraintFormat.OneSided, OptimizerConstraintFormat.TwoSided, OptimizerConstraintFormat.EfficientFrontier
                    .EntryMode = OptimizerConstraintEntryMode.Simple
                Case OptimizerConstraintFormat.Formula
                    .EntryMode = OptimizerConstraintEntryMode.Formula
            End Select

            .UseForEfficientFrontier = p_NewConstrainFormat = OptimizerConstraintFormat.EfficientFrontier
            If Not p_NewConstrainFormat = OptimizerConstraintFormat.Formula Then
                ' The constrained range is read for every non-formula format, including EF.
                .SimpleEntry_ConstrainedRange = ExcelTextEditRangeToConstrain.Manager().ReadRangeFromControl()

                If Not p_NewConstrainFormat = OptimizerConstraintFormat.EfficientFrontier Then
                    ' Each side is read as a range first; only when no range is found is the box
                    ' read as a number.
                    Dim p_LeftExcelRange = ExcelTextEditLeftValue.Manager.ReadRangeFromControl()
                    Dim p_RightExcelRange = ExcelTextEditRightValue.Manager.ReadRangeFromControl()

                    Select Case p_NewConstrainFormat
                        Case OptimizerConstraintFormat.OneSided
                            .SimpleEntry_RightOperator = PalEnumComboRightOperator.SelectedEnum
                            If p_RightExcelRange IsNot Nothing Then
                                .SimpleEntry_RightValueOrRange_Set(p_RightExcelRange)
                            Else
                                .SimpleEntry_RightValueOrRange_Set(ExcelTextEditRightValue.Manager.ReadDoubleFromControl())
                            End If
                            ' Setting the left operator to None makes SetDialogState reload this
                            ' constraint as one-sided, since its two-sided test needs both
                            ' operators set.
                            .SimpleEntry_LeftOperator = OptimizerConstraintOperator.None

                        Case OptimizerConstraintFormat.TwoSided
                            If p_LeftExcelRange IsNot Nothing Then
                                .SimpleEntry_LeftValueOrRange_Set(p_LeftExcelRange)
                            Else
                                .SimpleEntry_LeftValueOrRange_Set(ExcelTextEditLeftValue.Manager.ReadDoubleFromControl())
                            End If
                            .SimpleEntry_LeftOperator = PalEnumComboLeftOperator.SelectedEnum
                            .SimpleEntry_RightOperator = PalEnumComboRightOperator.SelectedEnum
                            If p_RightExcelRange IsNot Nothing Then
                                .SimpleEntry_RightValueOrRange_Set(p_RightExcelRange)
                            Else
                                .SimpleEntry_RightValueOrRange_Set(ExcelTextEditRightValue.Manager.ReadDoubleFromControl())
                            End If

                    End Select
                Else
                    ' In EF mode only the right operator is saved; the right box holds label text,
                    ' and the constraining values come from the EF location chosen below.
                    .SimpleEntry_RightOperator = PalEnumComboRightOperator.SelectedEnum
                    .EF_LocationOfConstrainingValues = CType(PalEnumComboEFConstrainingValues.SelectedEnum, OptimizerLocationOfEfficientFrontierConstrainingValues)

                    Select Case .EF_LocationOfConstrainingValues
                        Case OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
                            .EF_MinimumConstrainingValue = PalTextEditEFMinimumValue.Manager.ReadDoubleFromControl()
                            .EF_MaximumConstrainingValue = PalTextEditEFMaximumValue.Manager.ReadDoubleFromControl()
                            .EF_NumberOfConstrainingValuesBetweenMinAndMax = PalTextEditEFNumValues.Manager.ReadIntegerFromControl(Integer.MinValue)
                        Case OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
                            ' The list and its count are stored together, so the count always
                            ' matches the list that was saved.
                            .EF_ConstrainingValuesFromList = m_TempEFListedValues
                            .EF_NumberOfConstrainingValuesListed = m_TempEFListedValues.Count
                        Case OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
                            .EF_ExcelRangeWithConstrainingValues = ExcelTextEditEFRange.Manager.ReadRangeFromControl()
                    End Select

                    ' Set only on the EF branch; other formats leave this flag unchanged.
                    .EF_SettingsHaveBeenDefined = True
                End If
            Else
                .Formula_FormulaEntryMode(True) = ExcelTextEditFormula.Text
            End If
            ' Description is trimmed; the type, precision and penalty below come from
            ' m_Constraint, the object sent with DisplayAdvancedOptionsDialog, because this dialog
            ' has no controls for them.
            .Description = Trim(PalTextEditDescription.Text)
            .ConstraintType = m_Constraint.ConstraintType
            .Precision = m_Constraint.Precision
            .PenaltyFunctionFormula(True) = m_Constraint.PenaltyFunctionFormula(True)

        End With
    End Sub

    ''' <summary>
    ''' On OK, only a refresh is needed to redraw the advanced options summary; on cancel the dialog
    ''' is left as it was.
    ''' </summary>
    Private Sub IOptimizationConstraintDialog_AdvancedOptionsClosed(ByVal p_Cancelled As Boolean) Implements IOptimizationConstraintDialog.AdvancedOptionsClosed
        If p_Cancelled Then
        Else
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' On OK, the new list replaces the working copy, and UpdateDialog re-renders it in braces on
    ''' the button; on cancel the old list stays.
    ''' </summary>
    Private Sub IOptimizationConstraintDialog_TableOfValuesClosed(ByVal p_Cancelled As Boolean, ByVal p_NewValues As List(Of Double)) Implements IOptimizationConstraintDialog.TableOfValuesClosed
        If p_Cancelled Then

        Else
            m_TempEFListedValues = p_NewValues
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Shows a fixed localized invalid-formula message; the exception's own text is not displayed.
    ''' </summary>
    Private Sub IOptimizationConstraintDialog_DisplayExcelFunctionDefinitionError(ByVal p_Exception As Exception) Implements IOptimizationConstraintDialog.DisplayExcelFunctionDefinitionError
        Context.DisplayFormError(Me, Localizer.Message("InvalidConstraintFormula"))
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Asks the host to open a range selector bound to the clicked box's manager.
    ''' </summary>
    Public Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Implements IOptimizationConstraintDialog.DisplayExcelRangeSelector

    ''' <summary>
    ''' Asks the host to open advanced options for m_Constraint; the host reports back through
    ''' AdvancedOptionsClosed.
    ''' </summary>
    Public Event DisplayAdvancedOptionsDialog(ByVal p_Constraint As OptConstraint, ByVal p_IsFormula As Boolean) Implements IOptimizationConstraintDialog.DisplayAdvancedOptionsDialog

    ''' <summary>
    ''' Asks the host to open the table editor with the current list; results return through
    ''' TableOfValuesClosed.
    ''' </summary>
    Public Event DisplayTableOfValuesDialog(p_StartList As List(Of Double)) Implements IOptimizationConstraintDialog.DisplayTableOfValuesDialog

    ''' <summary>
    ''' Asks the host to open the formula editor; the args carry the callback that writes the result
    ''' into the formula box.
    ''' </summary>
    Public Event DisplayExcelFunctionDefinition(ByVal p_Args As ExcelUserFormulaEventArgs) Implements IOptimizationConstraintDialog.DisplayExcelFunctionDefinition

#End Region

#Region "Dialog Display Update"

    ''' <summary>
    ''' Does nothing while suppressed. Otherwise it fills in a default left operator, lays out
    ''' controls for the format, sets the right box text, refreshes the advanced summary and shows
    ''' the listed EF values.
    ''' </summary>
    Public Sub UpdateDialog() Implements IOptimizationConstraintDialog.UpdateDialog
        If m_PreventEvents Then
        Else
            Dim p_SelectedConstraintFormat As OptimizerConstraintFormat = CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)

            'Default values for left operator
            If p_SelectedConstraintFormat = OptimizerConstraintFormat.TwoSided AndAlso PalEnumComboLeftOperator.SelectedIndex = -1 Then
                ' In two-sided mode with no left operator selected (index -1), LessOrEqual is
                ' chosen so the row never shows a blank operator.
                PalEnumComboLeftOperator.SelectedEnum = CInt(OptimizerConstraintOperator.LessOrEqual)
            End If

            UpdateDynamicControlsDisplay(p_SelectedConstraintFormat)
            If p_SelectedConstraintFormat = OptimizerConstraintFormat.EfficientFrontier Then
                ' In EF mode the right box shows localized label text; its TextChanged handler
                ' skips saving in EF mode, so the saved right value is kept.
                Localizer.SetControlText(ExcelTextEditRightValue)
            Else
                ' Restores the saved right text, undoing the label text written while EF was
                ' selected.
                ExcelTextEditRightValue.Text = m_RightConstrainTemporalValue
            End If

            DXButtonEditAdvancedOptions.Text = GetConstraintAdvancedOptionsText()

            If m_TempEFListedValues IsNot Nothing Then
                ' Example: values 1.5, 2 and 3 with list separator ";" give "{1.5;2;3}". If the
                ' list is Nothing, the button keeps its previous text.
                DXButtonEditEFTableValues.Text = "{" & String.Join(Context.ExcelLocalization.ListSeparator, m_TempEFListedValues) & "}"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Columns 0–4 of the definition table hold the left value, left operator, constrained range,
    ''' right operator and right value. A hidden column gets width 0. Example: OneSided gives widths
    ''' 0, 0, 26, 11, 26.
    ''' </summary>
    Private Sub UpdateDynamicControlsDisplay(ByVal p_SelectedConstraintFormat As OptimizerConstraintFormat)
        Dim p_ShowLeftControl As Boolean = False
        Dim p_ShowLeftOperator As Boolean = False
        Dim p_ShowRight As Boolean = False
        Dim p_ShowRightOperator As Boolean = False
        Dim p_ShowSecondOperand As Boolean = False
        Dim p_IsEditingAFormula As Boolean = False
        Dim p_ColumnLeftWidth As Single = 0
        Dim p_ColumnLeftOperatorWidth As Single = 0
        Dim p_ColumnRightValWidth As Single = 0
        Dim p_ColumnRightOperatorWidth As Single = 0
        Dim p_ColumnSecondOperandWidth As Single = 0
        Dim p_Text As String = ""

        ' Layout is suspended so the many visibility and size changes below are applied in one
        ' pass at ResumeLayout.
        SuspendLayout()

        Select Case p_SelectedConstraintFormat
            Case OptimizerConstraintFormat.TwoSided
                p_Text = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Value")
                p_ShowLeftControl = True
                p_ShowLeftOperator = True
                p_ShowSecondOperand = True
                p_ShowRight = True
                p_ShowRightOperator = True
            Case OptimizerConstraintFormat.OneSided
                p_Text = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Value")
                p_ShowSecondOperand = True
                p_ShowRight = True
                p_ShowRightOperator = True
            Case OptimizerConstraintFormat.Formula
                p_Text = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Formula")
                p_IsEditingAFormula = True
            Case OptimizerConstraintFormat.EfficientFrontier
                p_Text = Localizer.ControlText(PalTLPLabelLeftConstrainingValues, "Value")
                p_ShowSecondOperand = True
                p_ShowRight = True
                p_ShowRightOperator = True
            Case Else
                ' Any format value outside the four handled ones throws PalException.
                Throw New PalException("Unexpected Constraint format.")
        End Select

        ' Value columns get width 26 and operator columns 11, the same numbers as
        ' CONSTRAINING_COLUMN_WIDTH and OPERATOR_COLUMN_WIDTH.
        If p_ShowLeftControl Then : p_ColumnLeftWidth = 26 : End If
        If p_ShowLeftOperator Then : p_ColumnLeftOperatorWidth = 11 : End If
        If p_ShowRight Then : p_ColumnRightValWidth = 26 : End If
        If p_ShowRightOperator Then : p_ColumnRightOperatorWidth = 11 : End If
        If p_ShowSecondOperand Then : p_ColumnSecondOperandWidth = 26 : End If

        PalTLPLabelLeftConstrainingValues.Text = p_Text
        ' The label is shown in two-sided mode as "Value" and in formula mode as "Formula", where
        ' it heads the formula box.
        PalTLPLabelLeftConstrainingValues.Visible = p_ShowLeftControl Or p_IsEditingAFormula
        ExcelTextEditLeftValue.Visible = p_ShowLeftControl
        ExcelTextEditLeftValue.Enabled = p_ShowLeftControl
        TableLayoutPanelDefinitionSettings.ColumnStyles(0).Width = p_ColumnLeftWidth

        PalEnumComboLeftOperator.Visible = p_ShowLeftOperator
        PalEnumComboLeftOperator.Enabled = p_ShowLeftOperator
        TableLayoutPanelDefinitionSettings.ColumnStyles(1).Width = p_ColumnLeftOperatorWidth

        PalTLPLabelRangeToConstrain.Visible = p_ShowSecondOperand
        ExcelTextEditRangeToConstrain.Visible = p_ShowSecondOperand
        ExcelTextEditRangeToConstrain.Enabled = p_ShowSecondOperand
        TableLayoutPanelDefinitionSettings.ColumnStyles(2).Width = p_ColumnSecondOperandWidth

        PalEnumComboRightOperator.Visible = p_ShowRightOperator
        PalEnumComboRightOperator.Enabled = p_ShowRightOperator
        TableLayoutPanelDefinitionSettings.ColumnStyles(3).Width = p_ColumnRightOperatorWidth

        PalTLPLabelRightConstrainingValues.Visible = p_ShowRight
        ExcelTextEditRightValue.Visible = p_ShowRight
        ' In EF mode the right box stays visible but disabled, because it only displays label text
        ' there.
        ExcelTextEditRightValue.Enabled = p_ShowRight And Not (p_SelectedConstraintFormat = OptimizerConstraintFormat.EfficientFrontier)
        TableLayoutPanelDefinitionSettings.ColumnStyles(4).Width = p_ColumnRightValWidth


        ' Formula entry control setup
        TableLayoutPanelDefinitionSettings.RowStyles(1).Height = If(p_IsEditingAFormula, 0, m_StandardRowHeight)
        ' Rows 1 and 2 get opposite heights, so exactly one has m_StandardRowHeight and the other
        ' 0, depending on whether a formula is being edited.
        TableLayoutPanelDefinitionSettings.RowStyles(2).Height = If(Not p_IsEditingAFormula, 0, m_StandardRowHeight)

        ' hide or show according to defaults
        ExcelTextEditFormula.Enabled = p_IsEditingAFormula
        ExcelTextEditFormula.Visible = p_IsEditingAFormula

        ' Enable / disable EF controls inclusion
        UpdateEFControlsStatus(PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier)
        ' EF rows are sized first so the nested heights are current. The hidden height is then
        ' reduced by the top and bottom margins of the control at cell (0,0). Example: two hidden
        ' rows of 30 with margins 3 and 3 gives 54.
        Dim p_HiddenControlsHeight As Single = GetHiddenControlsHeight(TableLayoutPanelDefinitionControls) - TableLayoutPanelDefinitionControls.GetControlFromPosition(0, 0).Margin.Top - TableLayoutPanelDefinitionControls.GetControlFromPosition(0, 0).Margin.Bottom
        TableLayoutPanelDefinitionControls.RowStyles(0).Height = m_DefinitionSettingsRowOriginalHeight - p_HiddenControlsHeight

        ' Form height is computed from the original height each time. Example: original 400 and
        ' hidden 54 gives 346; CInt rounds the Single value.
        ClientSize = New Size(ClientSize.Width, m_FormOriginalHeight - CInt(p_HiddenControlsHeight))
        ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shows the EF panel only when included; within it, exactly one of min/max, table of values or
    ''' Excel range is shown, chosen by the location combo. It then sizes the EF rows and may seed
    ''' min and max.
    ''' </summary>
    Private Sub UpdateEFControlsStatus(ByVal p_IncludeControls As Boolean)
        Dim p_EnableMinMax As Boolean = False
        Dim p_EnableTableValuesList As Boolean = False
        Dim p_EnableExcelRangeRef As Boolean = False

        Dim p_DefinitionRowHeight As Single = 0
        Dim p_MinMaxRowHeight As Single = 0
        Dim p_TableOfValuesRowHeight As Single = 0
        Dim p_ExcelRangeRowHeight As Single = 0

        TableLayoutPanelEFSettings.Visible = p_IncludeControls
        PalTLPLabelEFConstrainingValues.Visible = p_IncludeControls
        PalEnumComboEFConstrainingValues.Visible = p_IncludeControls

        If p_IncludeControls Then
            p_DefinitionRowHeight = m_StandardRowHeight

            ' If the location matches none of the three cases, all flags stay False and only the
            ' location row keeps a height.
            Select Case CType(PalEnumComboEFConstrainingValues.SelectedEnum, OptimizerLocationOfEfficientFrontierConstrainingValues)
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
                    p_EnableMinMax = True
                    p_EnableTableValuesList = False
                    p_EnableExcelRangeRef = False
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
                    p_EnableMinMax = False
                    p_EnableTableValuesList = True
                    p_EnableExcelRangeRef = False
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
                    p_EnableMinMax = False
                    p_EnableTableValuesList = False
                    p_EnableExcelRangeRef = True
            End Select

            If p_EnableMinMax Then
                p_MinMaxRowHeight = m_StandardRowHeight
            ElseIf p_EnableTableValuesList Then
                p_TableOfValuesRowHeight = m_StandardRowHeight
            ElseIf p_EnableExcelRangeRef Then
                p_ExcelRangeRowHeight = m_StandardRowHeight
            End If
        End If

        PalTLPLabelEFConstrainingValues.Visible = p_IncludeControls
        PalEnumComboEFConstrainingValues.Visible = p_IncludeControls
        PalEnumComboEFConstrainingValues.Enabled = p_IncludeControls

        PalTLPLabelEFMinimumValue.Visible = p_EnableMinMax
        PalTLPLabelEFMaximumValue.Visible = p_EnableMinMax
        PalTLPLabelEFNumValues.Visible = p_EnableMinMax
        PalTextEditEFMinimumValue.Visible = p_EnableMinMax
        PalTextEditEFMinimumValue.Enabled = p_EnableMinMax
        PalTextEditEFMaximumValue.Visible = p_EnableMinMax
        PalTextEditEFMaximumValue.Enabled = p_EnableMinMax
        PalTextEditEFNumValues.Visible = p_EnableMinMax
        PalTextEditEFNumValues.Enabled = p_EnableMinMax

        ' Seeds defaults once per switch into EF. Example: right value 50 gives minimum 45 and
        ' maximum 55; right value -50 gives -55 and -45, which is why Min and Max are applied to
        ' the two products.
        If m_EFValuesRequireUpdate And PalEnumComboEFConstrainingValues.SelectedEnum = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax Then
            Dim p_RightValue As Double = Double.NaN
            ' When the right side is a range, the value of its first visible cell is used, but
            ' only if it is a Double; a date or text leaves NaN, and min and max are not changed.
            Dim p_RightExcelRange As Excel.Range = ExcelTextEditRightValue.Manager.ReadRangeFromControl()
            If p_RightExcelRange Is Nothing Then
                p_RightValue = ExcelTextEditRightValue.Manager.ReadDoubleFromControl()
            Else
                Try
                    Dim p_CellVal As Object = XLRange.CellToDateOrDouble(XLRange.GetFirstVisibleCellInRange(p_RightExcelRange))
                    If TypeOf p_CellVal Is Double Then
                        p_RightValue = p_CellVal
                    End If
                Catch ex As Exception
                    ' A failure while reading the cell is only logged, and the defaults are
                    ' skipped.
                    Context.DebugLog.WriteText($"Error defining default values for EF constraints: {ex.Message}")
                Finally
                    GCUtil.CollectAndRunFinalizers()
                End Try
            End If
            If Not Double.IsNaN(p_RightValue) Then
                PalTextEditEFMinimumValue.Manager.WriteDoubleToControl(Math.Min(p_RightValue * 0.9, p_RightValue * 1.1))
                PalTextEditEFMaximumValue.Manager.WriteDoubleToControl(Math.Max(p_RightValue * 0.9, p_RightValue * 1.1))
            End If
            ' Cleared even when no value was found, so later refreshes do not overwrite what the
            ' user types into min and max.
            m_EFValuesRequireUpdate = False
        End If

        PalTLPLabelEFTableValues.Visible = p_EnableTableValuesList
        DXButtonEditEFTableValues.Visible = p_EnableTableValuesList
        DXButtonEditEFTableValues.Enabled = p_EnableTableValuesList

        PalTLPLabelEFRange.Visible = p_EnableExcelRangeRef
        ExcelTextEditEFRange.Visible = p_EnableExcelRangeRef
        ExcelTextEditEFRange.Enabled = p_EnableExcelRangeRef

        With TableLayoutPanelEFSettings
            ' All six rows are made absolute so that a height of 0 hides a row: row 0 holds the
            ' location choice, rows 1–3 min/max/count, row 4 the table and row 5 the range.
            .RowStyles(0).SizeType = SizeType.Absolute
            .RowStyles(1).SizeType = SizeType.Absolute
            .RowStyles(2).SizeType = SizeType.Absolute
            .RowStyles(3).SizeType = SizeType.Absolute
            .RowStyles(4).SizeType = SizeType.Absolute
            .RowStyles(5).SizeType = SizeType.Absolute

            .RowStyles(0).Height = p_DefinitionRowHeight
            .RowStyles(1).Height = p_MinMaxRowHeight
            .RowStyles(2).Height = p_MinMaxRowHeight
            .RowStyles(3).Height = p_MinMaxRowHeight
            .RowStyles(4).Height = p_TableOfValuesRowHeight
            .RowStyles(5).Height = p_ExcelRangeRowHeight

            If p_IncludeControls Then
                Dim p_HiddenControlsHeight As Single = GetHiddenControlsHeight(TableLayoutPanelEFSettings)
                ' Example: original height 180, standard row 30 and Listed location zeroes rows
                ' 1–3 and 5; if each of those rows holds a control, 120 is hidden and both heights
                ' become 60.
                TableLayoutPanelEFSettings.Height = m_EFSettingsOriginalRowHeight - p_HiddenControlsHeight
                TableLayoutPanelDefinitionSettings.RowStyles(3).Height = m_EFSettingsOriginalRowHeight - p_HiddenControlsHeight
            Else
                TableLayoutPanelDefinitionSettings.RowStyles(3).Height = 0
            End If
        End With
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Switching to EF saves the right text before UpdateDialog replaces it with label text, and
    ''' turns a soft constraint hard on m_Constraint. The seeding flag is True only when the new
    ''' format is EF.
    ''' </summary>
    Private Sub ConstraintFormatChanged(ByVal s As Object, ByVal e As EventArgs) Handles PalEnumComboConstraintFormat.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        Else
            If PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier Then
                m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
                If m_Constraint.ConstraintType = OptimizerConstraintType.Soft Then
                    m_Constraint.ConstraintType = OptimizerConstraintType.Hard
                End If
            End If

            m_EFValuesRequireUpdate = PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier

            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Passes m_Constraint and, as the second argument, whether the format is EF;
    ''' AdvancedOptionsClosed refreshes the summary afterwards.
    ''' </summary>
    Private Sub DXButtonEditAdvancedOptions_ButtonClick(s As Object, e As EventArgs) Handles DXButtonEditAdvancedOptions.ButtonClick
        ' The advanced options close path calls UpdateDialog, which restores the right text from
        ' this field. Without this snapshot, edits made since the last one would be lost. In EF
        ' mode the box shows the EF text, which is not saved.
        If PalEnumComboConstraintFormat.SelectedEnum <> OptimizerConstraintFormat.EfficientFrontier Then
            m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
        End If
        RaiseEvent DisplayAdvancedOptionsDialog(m_Constraint, PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier)
    End Sub

    Private Sub ExcelTextEditRightValue_TextChanged(s As Object, e As EventArgs) Handles ExcelTextEditRightValue.TextChanged
        ' Skipped during loads; SetDialogState takes its own snapshot once the box is filled.
        If m_PreventEvents Then Return

        ' Keeps the saved right value in step with the box outside EF mode.
        If PalEnumComboConstraintFormat.SelectedEnum <> OptimizerConstraintFormat.EfficientFrontier Then
            m_RightConstrainTemporalValue = ExcelTextEditRightValue.Text
        End If
    End Sub

    ''' <summary>
    ''' Changing the EF location shows a different EF row set, so the layout is rebuilt.
    ''' </summary>
    Private Sub PalEnumComboEFConstrainingValues_SelectedIndexChanged(s As Object, e As EventArgs) Handles PalEnumComboEFConstrainingValues.SelectedIndexChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub ConstrainAppliesTo_Changed(ByVal s As Object, ByVal e As EventArgs)
        If m_PreventEvents Then
        Else
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Sends the current working list; the edited list arrives through TableOfValuesClosed.
    ''' </summary>
    Private Sub DXButtonEditEFTableValues_ButtonClick(s As Object, e As EventArgs) Handles DXButtonEditEFTableValues.ButtonClick
        Dim p_TableBracketCheck As String = DXButtonEditEFTableValues.Text

        RaiseEvent DisplayTableOfValuesDialog(m_TempEFListedValues)
    End Sub

    ''' <summary>
    ''' One handler serves all four range boxes. The sender is cast to ExcelTextEdit, and that box's
    ''' manager goes into the selector args.
    ''' </summary>
    Private Sub ExcelTextEditConstrains_Click(s As Object, e As EventArgs) Handles ExcelTextEditRangeToConstrain.Click, ExcelTextEditLeftValue.Click, ExcelTextEditRightValue.Click, ExcelTextEditEFRange.Click
        Dim p_Control As ExcelTextEdit = DirectCast(s, ExcelTextEdit)
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(Context, p_Control.Manager(), "", False, "", Nothing, Nothing))
    End Sub

    ''' <summary>
    ''' The current formula, if any, is converted to a localized Excel argument relative to the
    ''' active cell to prefill the editor; otherwise the editor starts empty.
    ''' </summary>
    Private Sub ExcelTextEditFormula_Click(s As Object, e As EventArgs) Handles ExcelTextEditFormula.Click
        Dim p_Control As ExcelTextEdit = DirectCast(s, ExcelTextEdit)
        Dim p_InitialFormula As String = ""
        If p_Control.Manager IsNot Nothing AndAlso p_Control.Manager.ReadFlexibleValueFromControl() IsNot Nothing Then
            p_InitialFormula = p_Control.Manager().ReadFlexibleValueFromControl().ExcelLocalArgument(Context.ExcelApplication.ActiveCell(), True)
        End If
        ' Request definition through events.
        RaiseEvent DisplayExcelFunctionDefinition(New ExcelUserFormulaEventArgs(Context, AddressOf ExcelFunctionDefinition_Callback, p_InitialFormula))
    End Sub

    ''' <summary>
    ''' Receives the editor's formula and stores it in the formula box as a FlexibleValue, the same
    ''' conversion SetDialogState uses.
    ''' </summary>
    Private Sub ExcelFunctionDefinition_Callback(p_UserDefinedFormula As String)
        DefineFormulaFlexibleValueForControl(ExcelTextEditFormula, p_UserDefinedFormula)
    End Sub

#End Region

#Region "OK, Cancel, Help..."

    ''' <summary>
    ''' The base handler runs first; DialogResult becomes OK only when Validate passes, so a failed
    ''' check keeps the form open with its error shown.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnOKClick(sender, e)
        If Validate() Then DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Picks the help topic for the current format; one-sided and any other value fall back to the
    ''' general constraints topic.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim p_HelpContext As HelpContext

        Select Case CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)
            Case OptimizerConstraintFormat.TwoSided
                p_HelpContext = HelpContext.h_constraints4
            Case OptimizerConstraintFormat.Formula
                p_HelpContext = HelpContext.h_constraints5
            Case OptimizerConstraintFormat.EfficientFrontier
                p_HelpContext = HelpContext.h_constraints3V7_Settings_Dialog_EF
            Case Else
                p_HelpContext = HelpContext.h_constraints2
        End Select

        Context.DisplayHelp(p_HelpContext)
    End Sub

#End Region

#Region " Validation "

    ''' <summary>
    ''' Stops at the first failure, and each failing check shows its own error. Only enabled
    ''' controls are checked, so hidden fields from other formats never block OK. Order: range
    ''' boxes, cell counts, operators, formula, EF fields.
    ''' </summary>
    Private Function Validate() As Boolean

        If ExcelTextEditLeftValue.Enabled() AndAlso (Not ExcelTextEditLeftValue.Manager().ValidateInteractive("")) Then
            Return False
        End If
        If ExcelTextEditRangeToConstrain.Enabled() AndAlso (Not ExcelTextEditRangeToConstrain.Manager().ValidateInteractive("")) Then
            Return False
        End If
        If ExcelTextEditRightValue.Enabled() AndAlso (Not ExcelTextEditRightValue.Manager().ValidateInteractive("")) Then
            Return False
        End If

        Dim p_NewConstrainFormat As OptimizerConstraintFormat = CType(PalEnumComboConstraintFormat.SelectedEnum, OptimizerConstraintFormat)
        If Not p_NewConstrainFormat = OptimizerConstraintFormat.Formula Then
            Dim p_ConstrRangeExcelRange = ExcelTextEditRangeToConstrain.Manager().ReadRangeFromControl()
            Dim p_LeftExcelRange = ExcelTextEditLeftValue.Manager.ReadRangeFromControl()
            Dim p_RightExcelRange = ExcelTextEditRightValue.Manager.ReadRangeFromControl()

            Select Case p_NewConstrainFormat
                Case OptimizerConstraintFormat.OneSided
                    ' Example: constrained A1:A5 (5 cells) and right B1:B4 (4 cells) fails; a
                    ' right side entered as a plain number has no range, so the check is skipped.
                    If p_RightExcelRange IsNot Nothing AndAlso CDbl(p_ConstrRangeExcelRange.CountLarge) <> CDbl(p_RightExcelRange.CountLarge) Then
                        ExcelTextEditRightValue.Manager.DisplayError(Localizer.Message("RangesSameNumberCells"))
                        Return False
                    End If
                Case OptimizerConstraintFormat.TwoSided
                    If p_LeftExcelRange IsNot Nothing AndAlso CDbl(p_ConstrRangeExcelRange.CountLarge) <> CDbl(p_LeftExcelRange.CountLarge) Then
                        ExcelTextEditLeftValue.Manager.DisplayError(Localizer.Message("RangesSameNumberCells"))
                        Return False
                    End If
                    If p_RightExcelRange IsNot Nothing AndAlso CDbl(p_ConstrRangeExcelRange.CountLarge) <> CDbl(p_RightExcelRange.CountLarge) Then
                        ExcelTextEditRightValue.Manager.DisplayError(Localizer.Message("RangesSameNumberCells"))
                        Return False
                    End If
                    'Check valid operators configuration
                    Try
                        ' The operator pair is validated by OptUtilsConstraints; any exception it
                        ' throws is reported as inconsistent operators.
                        OptUtilsConstraints.ValidateConstraintOperators(CType(PalEnumComboLeftOperator.SelectedEnum, OptimizerConstraintOperator),
                                               CType(PalEnumComboRightOperator.SelectedEnum, OptimizerConstraintOperator))
                    Catch exception As Exception
                        Context.DisplayFormError(Me, Localizer.Message("InconsistentOperators"))
                        Return False
                    End Try
                Case OptimizerConstraintFormat.EfficientFrontier
                    ' EF constraints need a single constrained cell: A1 passes, A1:A2 fails.
                    If CDbl(p_ConstrRangeExcelRange.CountLarge) > 1 Then
                        ExcelTextEditRangeToConstrain.Manager.DisplayError(Localizer.Message("EFConstraintSingleCellRestriction"))
                        Return False
                    End If
            End Select
        End If

        Dim activeCell As Excel.Range = Context.ExcelApplication.ActiveCell()

        If ExcelTextEditFormula.Enabled Then
            ' A blank formula fails at once; OrElse skips FormulaIsValid in that case.
            If (Trim(ExcelTextEditFormula.Text) = "") OrElse
                (Not FormulaUtil.FormulaIsValid(Context, Trim(ExcelTextEditFormula.Text), True)) Then
                ExcelTextEditFormula.Manager().DisplayError(Localizer.Message("InvalidConstraintFormula"))
                Return False
            End If
        End If

        If PalTextEditEFMinimumValue.Enabled AndAlso (Not PalTextEditEFMinimumValue.Manager().ValidateInteractive("")) Then
            Return False
        ElseIf PalTextEditEFMaximumValue.Enabled AndAlso (Not PalTextEditEFMaximumValue.Manager().ValidateInteractive("")) Then
            Return False
        ElseIf PalTextEditEFNumValues.Enabled AndAlso (Not PalTextEditEFNumValues.Manager().ValidateInteractive("")) Then
            Return False
        ElseIf DXButtonEditEFTableValues.Enabled AndAlso (m_TempEFListedValues Is Nothing OrElse m_TempEFListedValues.Count = 0) Then
            Context.DisplayFormError(Me, Context.ResourceString(LocalizedStringCategory.EvolverApplicationError, "EvolverApplication_Message_EFInvalidTableValues"), DXButtonEditEFTableValues)
            Return False
        ElseIf ExcelTextEditEFRange.Enabled AndAlso (Not ExcelTextEditEFRange.Manager().ValidateInteractive("")) Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region " Auxiliary Functions"

    ''' <summary>
    ''' Groups a table's controls by row and sums one figure per row: the largest of its members,
    ''' where a nested TableLayoutPanel adds its own hidden height recursively and any other control
    ''' adds m_StandardRowHeight if its row height is 0. Example: rows of 30, 0, 0 and 30 with no
    ''' nesting give 60. Rows without controls add nothing.
    ''' </summary>
    Private Function GetHiddenControlsHeight(ByVal p_TableLayoutControl As TableLayoutPanel) As Single
        Dim p_HiddenControlsHeigthSum As Single =
            p_TableLayoutControl.Controls.Cast(Of Control)().
                GroupBy(Function(p_Ctrl) p_TableLayoutControl.GetRow(p_Ctrl)).
                Sum(Function(p_Group) p_Group.Max(Function(y) If(y.GetType() Is GetType(TableLayoutPanel),
                                                                 GetHiddenControlsHeight(DirectCast(y, TableLayoutPanel)),
                                                                 If(p_TableLayoutControl.RowStyles(p_Group.Key).Height = 0, m_StandardRowHeight, 0))))

        Return p_HiddenControlsHeigthSum
    End Function

    ''' <summary>
    ''' Hard with Precision -1 gives the "None" summary; hard with a precision adds the formatted
    ''' precision; soft adds the displayed penalty formula, which needs the in-memory constraint
    ''' type.
    ''' </summary>
    Private Function GetConstraintAdvancedOptionsText() As String
        Dim p_Text As String = Localizer.MiscText("AdvancedOptionsSummary_None")
        With m_Constraint
            If .ConstraintType = OptimizerConstraintType.Hard And .Precision = -1 Then
                Return p_Text
            End If
            If .ConstraintType = OptimizerConstraintType.Hard Then
                p_Text = Localizer.MiscText("AdvancedOptionsSummary_HardConstraint")
                If .Precision <> -1 Then
                    p_Text += ", " + Localizer.MiscText("AdvancedOptionsSummary_Precision", FormatUtil.FormatSimpleValue(.Precision, False, Context))
                End If
            Else
                p_Text = Localizer.MiscText("AdvancedOptionsSummary_SoftConstraint")
                p_Text += ", " + Localizer.MiscText("AdvancedOptionsSummary_PenaltyFunction", DirectCast(m_Constraint, OptConstraintInMemory).PenaltyFunctionFormulaToDisplay(True, True))
            End If
        End With
        Return p_Text
    End Function

    ''' <summary>
    ''' Parses the formula text relative to the active cell with every value type allowed, then
    ''' writes the result to the box through its manager.
    ''' </summary>
    Private Sub DefineFormulaFlexibleValueForControl(ByVal p_Control As ExcelTextEdit, ByVal p_DefinedFormula As String)
        Dim p_FlexibleValue As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Context.ExcelApplication.ActiveCell, p_DefinedFormula, FlexibleValueAllowedType.All)
        p_Control.Manager.WriteFlexibleValueToControl(p_FlexibleValue)
    End Sub

#End Region
End Class
