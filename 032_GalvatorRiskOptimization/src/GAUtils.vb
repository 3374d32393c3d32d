' Builds the constraint setup for a genetic-algorithm optimization run over an Excel risk model.
' One routine registers every atomic constraint with the EvLib engine under the run's population
' handle. The other builds worksheet formulas for each atomic constraint, caches them in a
' ConstraintWriterGA, and writes them to the model's hidden sheet in one pass at the end. Both
' routines walk OptRunInfo.AtomicConstraintObjects in collection order, and in the hidden-sheet
' routine row r always corresponds to item r - 1.
Option Compare Text

Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports PDT = GalvatorDev.Tools
Imports PalLibSettings = Galvator.Helpers.PalLibSettings
Imports DTExcelUtil = Galvator.DT.XLUtil
Imports System.Runtime.InteropServices.Marshal
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Public Class GAUtils

    ''' <summary>
    ''' Registers each atomic constraint formula with EvLib for the current population handle,
    ''' passing 0 for hard constraints and 1 for any other type. A negative return code is passed to
    ''' ThrowEvLibException, naming this routine and the EvLib call.
    ''' </summary>
    Public Shared Sub AddConstraintsToEvLib(ByVal p_Context As RiskContext)
        Dim l_i As Integer
        Dim l_ReturnValue As Integer
        Dim l_HardOrSoft As Short
        Dim l_Constraint As OptAtomicConstraint
        For l_i = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            l_Constraint = p_Context.OptRunInfo.AtomicConstraintObjects(l_i)
            ' Only Hard maps to 0. Every other constraint type, such as Soft, falls through to 1.
            If l_Constraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                l_HardOrSoft = 0
            Else
                l_HardOrSoft = 1
            End If
            ' Logged before the call, so the arguments of a call that fails still appear in the
            ' debug log.
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EvConstraintAdd(" & p_Context.OptRunInfo.PopHandle & ", " & l_Constraint.AtomicFormula & ", " & CInt(l_HardOrSoft) & ")", False)
            l_ReturnValue = EvLib.EvConstraintAddWVB(p_Context, p_Context.OptRunInfo.PopHandle, l_Constraint.AtomicFormula, l_HardOrSoft)
            If l_ReturnValue < 0 Then
                EvLib.ThrowEvLibException(p_Context, "AddConstraintsToEvLib", "EvConstraintAdd", l_ReturnValue)
            End If
            l_Constraint = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Fills the GA atomic-constraint section of the hidden sheet with one row per atomic
    ''' constraint. The row holds the constraint indexes, the formula text, and the cells that
    ''' compute the constraint value, the deviation and, for soft constraints, the penalty.
    ''' </summary>
    Public Shared Sub SetUpConstraints_GA(ByVal p_Context As RiskContext)
        Dim l_FormulaText As String = ""
        Dim l_RightPart As String = ""
        Dim l_Operator As OptimizerConstraintOperator
        Dim l_TempFormulaText As String = ""
        Dim l_Row As Integer
        Dim l_LeftPart As String = ""
        Dim l_ConstrainedValueAddress As String = ""
        Dim l_LeftOperatorAddress As String = ""
        Dim l_RightOperatorAddress As String = ""
        Dim l_DeviationCellAddress As String = ""
        Dim l_AtomicObjectiveCellAddress As String = ""
        ' With no atomic constraints it returns before a writer is created, so the hidden sheet is
        ' not touched.
        If p_Context.OptRunInfo.AtomicConstraintObjects.Count = 0 Then Return

        ' The writer is sized to the constraint count. Values are only cached here and reach the
        ' sheet at the final WriteToHiddenSheet call.
        Dim l_Writer As New ConstraintWriterGA(p_Context.OptRunInfo.AtomicConstraintObjects.Count)
        Dim l_HiddenSheet As OptHiddenSheet

        l_HiddenSheet = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet()
        For l_Row = 1 To p_Context.OptRunInfo.AtomicConstraintObjects.Count
            Dim l_AtomicConstraint As OptAtomicConstraint
            l_AtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(l_Row - 1)
            With l_AtomicConstraint

                ' The deviation address is needed by the ConstraintSolverValue formula in solver
                ' mode and by the penalty formula of soft constraints, so it is looked up only in
                ' those cases.
                If p_Context.OptRunInfo.ConstraintSolverMode Or .ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                    l_DeviationCellAddress = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_GA_GetCell(l_Row, OptimizerGAConstraintTempColumn.Deviation).Address
                End If
                l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.InterfaceConstraintIndex, .ParentConstraint.CollectionIndex + 1)
                l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.AtomicConstraintIndex, l_Row)
                ' The leading apostrophe makes Excel store the formula as literal text instead of
                ' evaluating it.
                l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.AtomicFormula, "'" & .AtomicFormula)

                ' In simple mode the left bound, right bound and constrained value each get their
                ' own cell. The atomic formulas below reference these cells by address.
                If .RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                    l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.SimpleFormatLeftValue, .SimpleEntry_LeftValue)
                    l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.SimpleFormatRightValue, .SimpleEntry_RightValue)
                    l_LeftOperatorAddress = l_HiddenSheet.AtomicConstraintSection_GA_GetCell(l_Row, OptimizerGAConstraintTempColumn.SimpleFormatLeftValue).Address
                    l_RightOperatorAddress = l_HiddenSheet.AtomicConstraintSection_GA_GetCell(l_Row, OptimizerGAConstraintTempColumn.SimpleFormatRightValue).Address

                    If .ParentConstraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.PercRisk Then
                        'For percentile risk, current value is the constrained cell's value
                        l_FormulaText = "=" & .SimpleEntry_ConstrainedCell.AddressLocal(External:=True)
                    Else
                        ' Statistics other than percentile risk wrap the constrained cell in the
                        ' statistic function built by RiskOptCreateFuncFormula, and an equals sign
                        ' is added.
                        l_FormulaText = FormulaUtil.AddEqual(OptUtilsGeneral.RiskOptCreateFuncFormula(p_Context, .ParentConstraint.SimpleEntry_StatisticToConstrain, .ParentConstraint.SimpleEntry_StatisticParameter, .SimpleEntry_ConstrainedCell.AddressLocal(External:=True), False, False))
                    End If
                    l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue, l_FormulaText)
                    ' This holds the address of the constrained-value cell. The Atomic output
                    ' formulas reference it.
                    l_ConstrainedValueAddress = l_HiddenSheet.AtomicConstraintSection_GA_GetCell(l_Row, OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue).Address
                End If

                Select Case .ParentConstraint.ConstraintType
                    Case OptimizerConstraintType.Hard
                        If .RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                            ' The left and right operators are passed as their integer enum
                            ' values. The constrained value sits between the two bound cells.
                            l_FormulaText = "=EvRiskOptDeltaSHAtomic(" & l_LeftOperatorAddress & "," & CInt(.ParentConstraint.SimpleEntry_LeftOperator) & "," & l_ConstrainedValueAddress & "," &
                                                    CInt(.ParentConstraint.SimpleEntry_RightOperator) & "," & l_RightOperatorAddress & ")"
                            l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.ConstraintValue, l_FormulaText)
                            If p_Context.OptRunInfo.ConstraintSolverMode Then
                                l_FormulaText = "=EvDevSSAtomic(" & l_LeftOperatorAddress & "," & CInt(.ParentConstraint.SimpleEntry_LeftOperator) & "," &
                                            l_ConstrainedValueAddress & "," & CInt(.ParentConstraint.SimpleEntry_RightOperator) & "," & l_RightOperatorAddress & ")"
                                l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.Deviation, l_FormulaText)
                            End If

                        Else
                            ' SeparateFormula splits the formula into left part, operator and
                            ' right part. When the split fails, the value falls back to an IF on
                            ' the constraint's own formula cell: -1 when that cell is TRUE and 1
                            ' otherwise.
                            If OptUtilsConstraints.SeparateFormula(.RuntimeFormulaUS, l_LeftPart, l_RightPart, l_Operator) Then
                                l_FormulaText = "=EvRiskOptDevFH(" & l_LeftPart & "," & CInt(l_Operator) & "," & l_RightPart & ")"
                            Else
                                l_FormulaText = "=IF(" & l_HiddenSheet.Constraints_FormulaCell(.ParentConstraint.CollectionIndex + 1).Address & ",-1,1)"
                            End If
                            l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.ConstraintValue, l_FormulaText)
                            If p_Context.OptRunInfo.ConstraintSolverMode Then
                                If OptUtilsConstraints.SeparateFormula(.RuntimeFormulaUS, l_LeftPart, l_RightPart, l_Operator) Then
                                    l_FormulaText = "=EvDevFS(" & l_LeftPart & "," & CInt(l_Operator) & "," & l_RightPart & ")"
                                Else
                                    ' This deviation fallback gives 0 when the constraint's
                                    ' formula cell is TRUE and 1 otherwise.
                                    l_FormulaText = "=IF(" & l_HiddenSheet.Constraints_FormulaCell(.ParentConstraint.CollectionIndex + 1).Address & ",0,1)"
                                End If

                                l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.Deviation, l_FormulaText)
                            End If
                        End If

                        If p_Context.OptRunInfo.ConstraintSolverMode Then
                            ' For constraints evaluated at each simulation, the solver value is
                            ' the RiskMean of the deviation cell across the simulation. Otherwise
                            ' it references the deviation cell directly.
                            If .RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation Then
                                l_FormulaText = "=RiskMean(" & l_DeviationCellAddress & ")"
                            Else
                                l_FormulaText = "=" & l_DeviationCellAddress
                            End If

                            l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.ConstraintSolverValue, l_FormulaText)
                        End If

                    Case OptimizerConstraintType.Soft

                        ' A soft constraint needs a deviation cell first, because its penalty
                        ' formula is built from that cell's address.
                        If .RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                            l_FormulaText = "=EvDevSSAtomic(" & l_LeftOperatorAddress & "," & CInt(.ParentConstraint.SimpleEntry_LeftOperator) & "," & l_ConstrainedValueAddress & "," &
                                            CInt(.ParentConstraint.SimpleEntry_RightOperator) & "," & l_RightOperatorAddress & ")"
                            l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.Deviation, l_FormulaText)
                        Else
                            If OptUtilsConstraints.SeparateFormula(.RuntimeFormulaUS, l_LeftPart, l_RightPart, l_Operator) Then
                                l_FormulaText = "=EvDevFS(" & l_LeftPart & "," & CInt(l_Operator) & "," & l_RightPart & ")"
                                l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.Deviation, l_FormulaText)
                            Else
                                ' Unlike the hard branch, a soft formula that cannot be split has
                                ' no IF fallback. The exception leaves the routine before
                                ' WriteToHiddenSheet runs, so nothing cached is written.
                                Throw New PalException("Invalid soft constraint formula (not separable): " & .ParentConstraint.Formula_FormulaEntryMode(True))
                            End If
                        End If
                        l_AtomicObjectiveCellAddress = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_GA_GetCell(l_Row, OptimizerGAConstraintTempColumn.RISKOptimizerValue).Address
                        ' The penalty formula is uppercased and its DEVIATION token is replaced
                        ' with the deviation cell address. Its leading "=" is then stripped so it
                        ' can be nested inside EvConstSoft. For example, "=100*deviation^2" with
                        ' the deviation at $K$5 becomes "=EvConstSoft(100*$K$5^2)".
                        l_TempFormulaText = UCase(.ParentConstraint.PenaltyFunctionFormula(False))
                        l_TempFormulaText = Replace(l_TempFormulaText, "DEVIATION", l_DeviationCellAddress)
                        l_FormulaText = "=EvConstSoft(" & StringUtil.RemoveLeadingString(l_TempFormulaText, "=") & ")"
                        l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.RISKOptimizerValue, l_FormulaText)
                        ' For soft constraints the ConstraintValue column just mirrors the penalty
                        ' cell in the RISKOptimizerValue column.
                        l_FormulaText = "=" & l_AtomicObjectiveCellAddress
                        l_Writer.CacheValue(l_Row, OptimizerGAConstraintTempColumn.ConstraintValue, l_FormulaText)
                End Select

            End With
        Next

        ' Every cached row reaches the sheet only here, once all constraints have been processed
        ' without an exception.
        l_Writer.WriteToHiddenSheet(p_Context)

    End Sub

End Class
