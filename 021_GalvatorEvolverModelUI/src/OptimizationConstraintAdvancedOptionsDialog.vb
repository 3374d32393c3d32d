' Edits the advanced options of an optimization constraint: whether it is hard or soft, its
' precision and the formula for its penalty function. SetDialogState copies a constraint into the
' controls. UpdateDialog then shows or collapses table rows to suit the mode and the chosen type.
' GetDialogState writes back only the fields that are enabled. The flag m_PreventEvents stops
' change handlers and UpdateDialog from running while controls are filled or rearranged. In
' efficient-frontier mode the type is forced to Hard. Clicking the penalty field raises an event
' carrying a callback that writes the chosen formula back.
Imports DT = Galvator.DT
Imports System.ComponentModel
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Engine = Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI

Public Class OptimizationConstraintAdvancedOptionsDialog
    Inherits GalvatorDialog
    Implements IOptimizationConstraintAdvancedOptions

#Region " Private members "
    ''' <summary>
    ''' Height of table row 0 as set in the designer. UpdateDialog gives each of rows 1 to 3 this
    ''' height when the row is visible and 0 when it is hidden.
    ''' </summary>
    Private ReadOnly m_StandardTableRowHeight As Single
    ''' <summary>
    ''' When true, the constraint is always read and written as Hard, the type combo is disabled and
    ''' only the precision row is shown.
    ''' </summary>
    Private ReadOnly m_EfficientFrontierMode As Boolean
    ''' <summary>
    ''' Guard that is true while controls are filled in code or the layout is rebuilt, so handlers
    ''' and UpdateDialog exit at once instead of re-entering.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' Active Excel cell at construction, used as the context cell for formula support in the
    ''' penalty field.
    ''' </summary>
    Private ReadOnly m_ContextCell As Microsoft.Office.Interop.Excel.Range
#End Region

#Region " Properties "
    ''' <summary>
    ''' DirectCast throws if the base context is not an EvolverContext; the constructor only accepts
    ''' that type.
    ''' </summary>
    Public Shadows ReadOnly Property Context() As Engine.EvolverContext
        Get
            Return DirectCast(MyBase.Context, Engine.EvolverContext)
        End Get
    End Property
#End Region

#Region " Construction "
    Public Sub New(ByVal p_Context As Engine.EvolverContext, ByVal p_EfficientFrontierMode As Boolean)
        MyBase.New(p_Context)
        ' This call is required by the designer.
        InitializeComponent()

        m_EfficientFrontierMode = p_EfficientFrontierMode
        ' Read before InitializeControls because the formula field is configured with this cell;
        ' the context must also be an AddinContext or CType fails.
        m_ContextCell = CType(Context, AddinContext).ExcelApplication.ActiveCell

        ' Guard raised during setup so handlers wired in InitializeControls cannot fire; Finally
        ' clears it even if setup throws.
        m_PreventEvents = True
        Try
            Text = "Constraint Advanced Options"
            InitializeControls()
            LocalizeControls()
            m_StandardTableRowHeight = TableLayoutPanelOptions.RowStyles(0).Height
        Finally
            m_PreventEvents = False
        End Try

    End Sub

    Private Sub InitializeControls()

        ' Only the Hard and Soft values are offered, each labelled by the evaluator's display
        ' string.
        PalEnumComboConstraintType.ConfigureEnumItems(
            Function(p_Value As Integer) ' Evaluator delegate
                Return Engine.OptUtilsGeneral.ConstraintTypeToDisplayString(Context, DirectCast(p_Value, Engine.OptimizerConstraintType))
            End Function,
            Engine.OptimizerConstraintType.Hard, Engine.OptimizerConstraintType.Soft)

        ' Precision combo
        PalComboEditPrecision.Properties.Items.Clear()
        ' Item 0, "Automatic", stands for precision -1; SetDialogState and GetDialogState both
        ' rely on this index.
        Localizer.AddComboBoxItem(PalComboEditPrecision, "Automatic")
        PalComboEditPrecision.Manager().ConfigureDoubleField(Context, PalTLPLabelPrecision)

        ' Configure a "constraint" user formula field
        With ExcelTextEditPenaltyFunction.Manager()
            ' Lets the penalty field accept Excel range references, labelled by the penalty label;
            ' the next call adds formula entry relative to m_ContextCell.
            .ConfigureForExcelRangeSupport(CType(Context, AddinContext),
                PalTLPLabelPenaltyFunction,
                False, False, True, True, 1, 1, False)
            .ConfigureForExcelFormulaSupport(CType(Context, AddinContext), m_ContextCell)
        End With

        AddHandler PalEnumComboConstraintType.SelectedIndexChanged, AddressOf PalEnumComboConstraintType_SelectionChanged
        ' Handle the ellipsis button click for the user formula field ExcelTextEdits
        AddHandler ExcelTextEditPenaltyFunction.Click, AddressOf ExcelTextEditPenaltyFunction_Click
    End Sub
    Private Sub LocalizeControls()
        With Localizer
            .SetWindowCaption()
            .SetControlText(PalTLPLabelConstraintType)
            .SetControlText(PalTLPLabelPrecision)
            .SetControlText(PalTLPLabelPenaltyFunction)
        End With
    End Sub
#End Region

#Region " Public methods "
    Public Sub SetDialogState(ByVal p_Constraint As Engine.OptConstraint) Implements IOptimizationConstraintAdvancedOptions.SetDialogState
        Try
            m_PreventEvents = True
            With p_Constraint
                ' Frontier mode ignores the stored type and shows Hard.
                If (m_EfficientFrontierMode) Then
                    ' turn this into a constraint style constraint
                    PalEnumComboConstraintType.SelectedEnum = CInt(Engine.OptimizerConstraintType.Hard)
                Else
                    PalEnumComboConstraintType.SelectedEnum = CInt(.ConstraintType)
                End If

                ' A precision of -1 means automatic, shown by selecting item 0 rather than writing
                ' the number.
                If .Precision = -1 Then
                    PalComboEditPrecision.SelectedIndex = 0
                Else
                    PalComboEditPrecision.Manager().WriteDoubleToControl(.Precision)
                End If

                ' Remove anchors
                Dim penaltyFunctionFormula As String
                ' The cast requires an in-memory constraint; the formula is fetched in display
                ' form, with anchors removed as the comment above says.
                penaltyFunctionFormula = CType(p_Constraint, Engine.OptConstraintInMemory).PenaltyFunctionFormulaToDisplay(True, True)
                If Trim(penaltyFunctionFormula) = "" Then
                    ' Default penalty when none is stored; with deviation 0 it yields 100*(1-1) =
                    ' 0, and it grows exponentially as deviation rises.
                    penaltyFunctionFormula = "100*(EXP(deviation/100)-1)"
                End If

                ExcelTextEditPenaltyFunction.Text = penaltyFunctionFormula
            End With
        Finally
            m_PreventEvents = False
        End Try
        ' Called only after the guard is cleared, because UpdateDialog returns at once while the
        ' guard is set.
        UpdateDialog()
    End Sub
    ''' <summary>
    ''' Fields whose controls are disabled are skipped, so values the user cannot see stay as they
    ''' were on the constraint; for example, a Soft constraint keeps its existing precision.
    ''' </summary>
    Public Sub GetDialogState(ByVal p_Constraint As Engine.OptConstraint) Implements IOptimizationConstraintAdvancedOptions.GetDialogState
        If (m_EfficientFrontierMode) Then
            p_Constraint.ConstraintType = Engine.OptimizerConstraintType.Hard
        Else
            p_Constraint.ConstraintType = CType(PalEnumComboConstraintType.SelectedEnum, Engine.OptimizerConstraintType)
        End If
        With p_Constraint
            ' Enabled tracks the row visibility set by UpdateDialog, so it tells whether the
            ' precision applies.
            If (PalComboEditPrecision.Enabled) Then
                If PalComboEditPrecision.SelectedIndex <> 0 Then
                    .Precision = PalComboEditPrecision.Manager().ReadDoubleFromControl()
                Else
                    .Precision = -1
                End If
            End If

            ' Disabled for Hard and in frontier mode, so the stored formula is kept in those
            ' cases.
            If (ExcelTextEditPenaltyFunction.Enabled) Then
                ' PreferAnchored should be true -- basically what this does
                ' is tell the dialog control to prefer to anchor a full sheet
                ' reference in the public formula.
                .PenaltyFunctionFormula(True) = ExcelTextEditPenaltyFunction.Text
            End If

        End With
    End Sub
    ''' <summary>
    ''' Frontier mode shows only the precision row. Hard shows the precision and lambda rows. Soft
    ''' shows only the penalty formula row. Row 0, the type row, always keeps its height.
    ''' </summary>
    Public Sub UpdateDialog() Implements IOptimizationConstraintAdvancedOptions.UpdateDialog
        If m_PreventEvents Then Exit Sub

        ' Setting Visible and Enabled below could raise control events, so the guard is held until
        ' Finally.
        m_PreventEvents = True
        Dim precisionRowVisible As Boolean
        Dim lambdaRowVisible As Boolean
        Dim userFormulaRowVisible As Boolean
        Dim useTypeCombo As Boolean
        Try
            ' initialize to simplified mode
            useTypeCombo = True
            precisionRowVisible = True
            lambdaRowVisible = True
            userFormulaRowVisible = True

            If m_EfficientFrontierMode Then
                ' no type combo -- only lteq is allowed
                useTypeCombo = False
                precisionRowVisible = True
                lambdaRowVisible = False
                userFormulaRowVisible = False
            Else
                If PalEnumComboConstraintType.SelectedEnum = CInt(Engine.OptimizerConstraintType.Hard) Then
                    useTypeCombo = True
                    precisionRowVisible = True
                    lambdaRowVisible = True
                    userFormulaRowVisible = False
                Else
                    useTypeCombo = True
                    precisionRowVisible = False
                    lambdaRowVisible = False
                    userFormulaRowVisible = True
                End If
            End If
            Dim precisionRowHeight As Single
            Dim lambdaRowHeight As Single
            Dim userFormulaRowHeight As Single
            ' For example, with a standard height of 24, a Hard constraint gives rows 1 and 2 a
            ' height of 24 and row 3 a height of 0.
            precisionRowHeight = If(precisionRowVisible, m_StandardTableRowHeight, 0)
            lambdaRowHeight = If(lambdaRowVisible, m_StandardTableRowHeight, 0)
            userFormulaRowHeight = If(userFormulaRowVisible, m_StandardTableRowHeight, 0)

            PalEnumComboConstraintType.Enabled = useTypeCombo
            PalTLPLabelPrecision.Visible = precisionRowVisible
            PalComboEditPrecision.Visible = precisionRowVisible
            PalComboEditPrecision.Enabled = precisionRowVisible
            PalTLPLabelPenaltyFunction.Visible = userFormulaRowVisible
            ExcelTextEditPenaltyFunction.Visible = userFormulaRowVisible
            ExcelTextEditPenaltyFunction.Enabled = userFormulaRowVisible

            With TableLayoutPanelOptions
                ' Absolute sizing makes a height of 0 actually collapse the row; other size types
                ' would not honour the value.
                .RowStyles(1).SizeType = System.Windows.Forms.SizeType.Absolute
                .RowStyles(2).SizeType = System.Windows.Forms.SizeType.Absolute
                .RowStyles(3).SizeType = System.Windows.Forms.SizeType.Absolute
                .RowStyles(1).Height = precisionRowHeight
                .RowStyles(2).Height = lambdaRowHeight
                .RowStyles(3).Height = userFormulaRowHeight
            End With
        Finally
            m_PreventEvents = False
        End Try
    End Sub
#End Region

#Region " Control event handlers "
    Private Sub PalEnumComboConstraintType_SelectionChanged(ByVal s As Object, ByVal e As EventArgs)
        ' Skipped while SetDialogState loads the selection, which itself calls UpdateDialog when
        ' it finishes.
        If m_PreventEvents Then Exit Sub

        UpdateDialog()
    End Sub
#End Region

#Region " Public events "
    ''' <summary>
    ''' The host handles this event by showing an Excel function selector for the penalty formula.
    ''' </summary>
    Public Event DisplayExcelFunctionSelector(ByVal e As DT.XLUtil.ExcelUserFormulaEventArgs) Implements IOptimizationConstraintAdvancedOptions.DisplayExcelFunctionSelector
#End Region

#Region " Excel support - supporting user formulas "
    Private Sub ExcelTextEditPenaltyFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_PreventEvents Then Exit Sub

        ' Sends the current text and a callback; the host calls the callback with the formula the
        ' user chose.
        RaiseEvent DisplayExcelFunctionSelector(
            New ExcelUserFormulaEventArgs(CType(Context, AddinContext),
            AddressOf ExcelTextEditPenaltyFunction_Callback,
            ExcelTextEditPenaltyFunction.Text))
    End Sub
    Private Sub ExcelTextEditPenaltyFunction_Callback(ByVal p_UserDefinedFormula As String)
        ' Overwrites the field with the selector's result.
        ExcelTextEditPenaltyFunction.Text = p_UserDefinedFormula
    End Sub

#End Region

#Region " OK "
    Private Function ValidateDialog() As Boolean

        ' Validate the various fields.

        If (PalComboEditPrecision.Visible AndAlso PalComboEditPrecision.SelectedIndex < 0) Then
            If (Not PalComboEditPrecision.Manager().ValidateInteractive("", Nothing, Nothing, Nothing, Nothing, False)) Then
                Return (False)
            End If
        End If

        If ExcelTextEditPenaltyFunction.Enabled Then
            ' An empty or invalid penalty formula is rejected with a localized message, but only
            ' when the field is enabled, i.e. for Soft constraints.
            If ((Trim(ExcelTextEditPenaltyFunction.Text) = "") OrElse (Not FormulaUtil.FormulaIsValid(CType(Context, AddinContext), ExcelTextEditPenaltyFunction.Text, True))) Then
                Context.DisplayFormError(Me, Localizer.Message("InvalidPenaltyFunction"))
                Return (False)
            End If
        End If

        Return (True)
    End Function

    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnOKClick(sender, e)

        ' DialogResult becomes OK only if validation passes, leaving the dialog open for
        ' correction otherwise.
        If ValidateDialog() Then
            DialogResult = DialogResult.OK
        End If
    End Sub
#End Region
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        ' Opens the help topic for the constraint properties dialog.
        Context.DisplayHelp(Engine.HelpContext.ConstraintPropertiesDialog)
    End Sub

End Class
