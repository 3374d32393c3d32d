Option Compare Text

Imports Galvator.DT.Core
Imports Galvator.Evolver.Main
Imports Microsoft.Office.Interop

Public Class GAUtils

#Region "GAUTILS_CONSTRAINTSETUP"

    ''' <summary>
    ''' EvSS7UT. Members: GAGA_UI_SetupConstraints, EvConstraintAdd
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddConstraintsToEvLib(ByVal p_Context As EvolverContext)
        ' Flag passed to the library: 0 for a hard constraint and 1 for any other type, so soft
        ' constraints get 1.
        Dim hardOrSoft As Short
        Dim rcode As Integer

        Dim x As Integer
        For x = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            With p_Context.OptRunInfo.AtomicConstraintObjects.Item(x)

                ' Set equality
                If (.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard) Then
                    hardOrSoft = 0
                Else
                    hardOrSoft = 1
                End If

                ' Add constraints to population
                If p_Context.DebugLog.Enabled Then
                    ' The logged text shows the same arguments as the library call below, so a log
                    ' can be replayed against the library call by call.
                    p_Context.DebugLog.WriteText("EvConstraintAdd(" & p_Context.OptRunInfo.PopHandle & ", " & .AtomicFormula & ", " & hardOrSoft & ")", False)
                End If
                rcode = EvLib.EvConstraintAddWVB(p_Context, p_Context.OptRunInfo.PopHandle, .AtomicFormula, hardOrSoft)
                ' Only a negative return code counts as failure, so zero and positive results go
                ' on to the next constraint. Constraints added before a failure are not removed.
                If rcode < 0 Then
                    EvLib.ThrowEvLibException(p_Context, "AddConstraintsToEvLib", "EvConstraintAdd", rcode, False)
                End If
            End With
        Next x
    End Sub

    ''' <summary>
    ''' EvSS7UT.ConstraintTbl_Setup for GA - populates GA hidden sheet AtomicConstraintSection
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetUpConstraints_GA(ByVal p_Context As EvolverContext)
        Dim sFirstCellAddr As String = ""
        Dim sSecondCellAddr As String = ""
        Dim eConsOp As OptimizerConstraintOperator
        Dim Formula As String = ""
        Dim I As Integer
        Dim CacheManager As ConstraintWriterGA
        Dim shtHidden As OptHiddenSheet
        Dim sSingleConAddr As String = ""
        Dim sLeftSideTemp As String = ""
        Dim sRightSideTemp As String = ""
        Dim sDevColTemp As String = ""
        Dim sSoftConsFormula As String = ""
        Dim sPenaltyFormula As String = ""
        ' With no atomic constraints the hidden sheet is never fetched and nothing is written.
        If p_Context.OptRunInfo.AtomicConstraintObjects.Count = 0 Then Exit Sub

        ' The cache is sized to the constraint count because rows are addressed 1 to Count.
        CacheManager = New ConstraintWriterGA(p_Context.OptRunInfo.AtomicConstraintObjects.Count)
        shtHidden = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True)
        ' Parse each constraint
        For I = 1 To p_Context.OptRunInfo.AtomicConstraintObjects.Count
            Dim pcons As OptAtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(I - 1)
            With pcons
                ' Prepare devbord cell
                If p_Context.OptRunInfo.ConstraintSolverMode Or .ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                    sDevColTemp = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetCell(I, OptimizerGAConstraintTempColumn.Deviation).AddressLocal
                End If

                ' Stores the parent's one-based index, so several atomic rows split from one
                ' parent share the same value.
                CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.InterfaceConstraintIndex, pcons.ParentConstraint.CollectionIndex + 1)
                CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.AtomicConstraintIndex, I)
                ' The leading apostrophe makes Excel store the formula as text, so it is shown
                ' rather than evaluated.
                CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.AtomicFormula, "'" & pcons.AtomicFormula)

                If pcons.RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                    CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.SimpleFormatLeftValue, pcons.SimpleEntry_LeftValue)
                    CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.SimpleFormatRightValue, pcons.SimpleEntry_RightValue)
                    ' The generated formulas refer to the cells holding the left and right bounds,
                    ' not to literal values, so the sheet re-evaluates them when those cells
                    ' change.
                    sLeftSideTemp = shtHidden.AtomicConstraintSection_GA_GetCell(I, OptimizerGAConstraintTempColumn.SimpleFormatLeftValue).AddressLocal
                    sRightSideTemp = shtHidden.AtomicConstraintSection_GA_GetCell(I, OptimizerGAConstraintTempColumn.SimpleFormatRightValue).AddressLocal

                    ' External:=True qualifies the reference with workbook and sheet, which is
                    ' needed because the mirror cell lives on the hidden sheet, not the model
                    ' sheet.
                    Formula = "=" & pcons.SimpleEntry_ConstrainedCell.AddressLocal(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True)
                    CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue, Formula)
                    sSingleConAddr = shtHidden.AtomicConstraintSection_GA_GetCell(I, OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue).Address
                End If

                ' Constraint types other than Hard and Soft get only the index, formula and
                ' simple-value columns.
                Select Case pcons.ParentConstraint.ConstraintType
                    ' -------------------------------------------------------
                    ' Hard constraints
                    Case OptimizerConstraintType.Hard
                        ' Format constraint and write to sheet
                        If pcons.RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                            ' Builds a call of the form EvConstSHAtomic(leftCell, leftOp,
                            ' constrainedCell, rightOp, rightCell) that tests the mirrored
                            ' constrained value against both bounds.
                            Formula = "=EvConstSHAtomic(" & sLeftSideTemp & "," & pcons.ParentConstraint.SimpleEntry_LeftOperator _
                                & "," & sSingleConAddr & "," & pcons.ParentConstraint.SimpleEntry_RightOperator & "," &
                                sRightSideTemp & ")"
                            ' Qualification runs before caching, so the cached text is the
                            ' qualified form of the call.
                            OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, Formula)
                            CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.ConstraintValue, Formula)

                            ' Prepare devbord cell
                            If p_Context.OptRunInfo.ConstraintSolverMode Then
                                Formula = "=EvDevSSAtomic(" & sLeftSideTemp & "," & pcons.ParentConstraint.SimpleEntry_LeftOperator _
                                            & "," & sSingleConAddr & "," & pcons.ParentConstraint.SimpleEntry_RightOperator _
                                            & "," & sRightSideTemp & ")"
                                OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, Formula)
                                CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.Deviation, Formula)
                            End If
                        Else
                            ' A formula-mode parent points every one of its atomic rows at the
                            ' parent's single formula cell. Otherwise the US-locale runtime
                            ' formula gets an "=" added if it lacks one, so "A1<=5" becomes
                            ' "=A1<=5".
                            If pcons.ParentConstraint.EntryMode = OptimizerConstraintEntryMode.Formula Then
                                Formula = "=" & shtHidden.Constraints_FormulaCell(pcons.ParentConstraint.CollectionIndex + 1).Address
                            Else
                                Formula = IIf(pcons.RuntimeFormulaUS.StartsWith("="), "", "=") & pcons.RuntimeFormulaUS
                            End If

                            CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.ConstraintValue, Formula)

                            ' Prepare devbord cell
                            If p_Context.OptRunInfo.ConstraintSolverMode Then
                                ' When the formula splits into two sides and an operator, EvDevFS
                                ' measures the deviation. If it cannot be split, the deviation is
                                ' 0 when the parent formula cell is TRUE and 1 when it is FALSE.
                                If OptUtilsConstraints.SeparateFormula(pcons.RuntimeFormulaUS, sFirstCellAddr, sSecondCellAddr, eConsOp) Then
                                    Formula = "=EvDevFS(" & sFirstCellAddr & "," & eConsOp & "," & sSecondCellAddr & ")"
                                    OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, Formula)
                                Else
                                    Formula = "=IF(" & shtHidden.Constraints_FormulaCell(pcons.ParentConstraint.CollectionIndex + 1).Address & ",0,1)"
                                End If
                                CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.Deviation, Formula)
                            End If
                        End If

                        ' Prepare functioncol cell
                        If p_Context.OptRunInfo.ConstraintSolverMode Then
                            ' The solver-value column simply mirrors this row's deviation cell.
                            Formula = "=" & sDevColTemp
                            CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.ConstraintSolverValue, Formula)
                        End If

                        ' -------------------------------------------------------
                        ' Soft constraints 
                    Case OptimizerConstraintType.Soft
                        ' A simple soft constraint uses the same deviation call that hard
                        ' constraints use in solver mode.
                        If pcons.RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                            Formula = "=EvDevSSAtomic(" & sLeftSideTemp & "," & pcons.ParentConstraint.SimpleEntry_LeftOperator _
                                            & "," & sSingleConAddr & "," & pcons.ParentConstraint.SimpleEntry_RightOperator _
                                            & "," & sRightSideTemp & ")"
                            OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, Formula)
                            CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.Deviation, Formula)
                        Else
                            ' A soft constraint needs a numeric deviation for its penalty, so a
                            ' formula that cannot be split is rejected with the parent's formula
                            ' text in the message.
                            If OptUtilsConstraints.SeparateFormula(pcons.RuntimeFormulaUS, sFirstCellAddr, sSecondCellAddr, eConsOp) Then
                                Formula = "=EvDevFS(" & sFirstCellAddr & "," & eConsOp & "," & sSecondCellAddr & ")"
                                OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, Formula)
                                CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.Deviation, Formula)
                            Else
                                Throw New PalException("Invalid soft constraint formula (not separable): " & pcons.ParentConstraint.Formula_FormulaEntryMode(False))
                            End If
                        End If
                        ' Get worksheet address of constraint formula cell
                        sSoftConsFormula = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetCell(I, OptimizerGAConstraintTempColumn.ConstraintValue).AddressLocal
                        ' Format constraint with penalty formula, deviation taken from devbord cell
                        sPenaltyFormula = UCase(pcons.ParentConstraint.PenaltyFunctionFormula(False))
                        ' The penalty formula is upper-cased first, so the DEVIATION token matches
                        ' whatever case the user typed. For example, "=100*deviation^2" with a
                        ' deviation cell at $H$3 becomes "=100*$H$3^2". Every other part of the
                        ' formula is upper-cased as well.
                        sPenaltyFormula = Replace(sPenaltyFormula, "DEVIATION", sDevColTemp)
                        ' Remove leading = if necessary and add it back on
                        Formula = "=EvConstSoft(" & DT.Core.StringUtil.RemoveLeadingString(sPenaltyFormula, "=") & ")"
                        OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, Formula)
                        CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.ConstraintValue, Formula)

                        ' Prepare functioncol cell
                        Formula = "=" & sSoftConsFormula
                        ' The RISKOptimizerValue column points at the soft row's ConstraintValue
                        ' cell, which holds the penalty result.
                        CacheManager.CacheValue(I, OptimizerGAConstraintTempColumn.RISKOptimizerValue, Formula)

                End Select
            End With
        Next I
        ' Writing happens only after every row has been cached. If the soft-constraint exception
        ' is thrown, no rows reach the hidden sheet.
        CacheManager.WriteToHiddenSheet(p_Context)

    End Sub

#End Region

End Class
