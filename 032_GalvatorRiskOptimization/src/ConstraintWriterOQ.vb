Option Compare Text

Imports Excel = Microsoft.Office.Interop.Excel

''' <summary> Used while writing OptQuest constraint and simulation requirement information to the overall RISKOPTIMIZER hidden sheet. Does all the interaction 
''' with the .xla wrt where each constraint and requirement goes on the hidden sheet. </summary>
''' <remarks> </remarks>
Partial Public Class ConstraintWriterOQ
    ''' <summary>
    ''' Row count for the column writer and for the hidden-sheet range; it must equal the number
    ''' of atomic constraints later passed to CacheConstraint.
    ''' </summary>
    Private m_NumAtomicConstraints As Integer
    Public Sub New(ByVal p_NumAtomicConstraints As Integer)
        m_NumAtomicConstraints = p_NumAtomicConstraints

        ' One flag per column of OptimizerOQConstraintTempColumn; a column not listed below
        ' keeps False, the Boolean default.
        Dim l_ColumnValueNeedsQuotes([Enum].GetNames(GetType(Main.OptimizerOQConstraintTempColumn)).Count - 1) As Boolean
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.RequirementValueAverage) = False
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.InterfaceConstraintIndex) = False
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.AtomicConstraintIndex) = False
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.AtomicFormula) = False
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.RequirementLowerLimit) = False
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.RequirementUpperLimit) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.RequirementValueInitial) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.RequirementValueAverage) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.LowerDeviation) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.UpperDeviation) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.LowerDeviationAverage) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.UpperDeviationAverage) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.RequirementValueFinal) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.Delta) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.Deviation) = True
        l_ColumnValueNeedsQuotes(Main.OptimizerOQConstraintTempColumn.SoftConstraintPenalty) = False

        ' The writer holds one row per atomic constraint and one column per enum member, so
        ' the enum order sets the hidden-sheet column layout.
        m_ColumnWriter = New DT.XLUtil.ExcelColumnWriter(p_NumAtomicConstraints, [Enum].GetNames(GetType(Main.OptimizerOQConstraintTempColumn)).Count, l_ColumnValueNeedsQuotes)

    End Sub

    'Makes an exception to the column-writing pattern (that the rest of the class members have) bc we don't cache solver model parts on progress form anymore, we just put them on the hidden sheet
    Private Sub CacheValue(ByVal p_AtomicConstraintIndex As Integer, ByVal p_WhichColumn As Main.OptimizerOQConstraintTempColumn, ByVal p_Val As Object)
        m_ColumnWriter.CacheValueOrFormula(p_AtomicConstraintIndex, p_WhichColumn, p_Val) 'sets cached value, formula (which we don't expect any of for OQ) and text/numeric indicator
    End Sub

    ''' <summary>
    ''' Call this only after CacheConstraint has run for every atomic constraint; only cached
    ''' values and formulas reach the sheet.
    ''' </summary>
    Public Sub WriteToHiddenSheet(ByVal p_Context As Main.RiskContext)
        'set all current column values to the hidden sheet
        p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_OptQuest_AddHeaderInfo()
        ' The range is sized from the constructor count, so its rows line up with the atomic
        ' constraint indexes used for caching.
        Dim l_Range As Excel.Range = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_OptQuest_GetRange(m_NumAtomicConstraints)
        m_ColumnWriter.WriteValuesAndFormulas(l_Range)

        If p_Context.DebugLog.Enabled Then
            DT.XLUtil.XLRange.WriteToDebugLog(p_Context, l_Range, "Runtime hidden sheet range with constraint info")
        End If
    End Sub

    'most things from here on are in leu of the legacy "progress form"

    ''' <summary> Caches the hidden sheet values and formulas of one atomic constraint </summary>
    Public Sub CacheConstraint(ByVal p_Context As Main.RiskContext, ByVal p_AtomicConstraint As Main.OptAtomicConstraint, ByVal p_LowerRequirementLimit As Double, ByVal p_UpperRequirementLimit As Double, ByVal p_FormulaForOptQuest As String, ByVal p_OriginalValueOfEqualityConstraint As Double)
        ' This index picks both the writer row and the hidden-sheet cell, so every address
        ' built below points into the row this constraint is written to.
        Dim l_AtomicConstraintIndex As Integer = p_AtomicConstraint.AtomicConstraintIndex
        Dim l_Result As String = ""

        'helper variables
        Dim l_MomentCacheRange_Original_LowerLimit As Excel.Range
        Dim l_MomentCacheRange_Original_UpperLimit As Excel.Range
        Dim l_MomentCacheRange_Original_ConstraintValue As Excel.Range
        Dim l_MomentCacheRange_SimMean_ConstraintValue As Excel.Range
        Dim l_MomentCacheRange_Original_LowerDeviation As Excel.Range
        Dim l_MomentCacheRange_Original_UpperDeviation As Excel.Range
        Dim l_MomentCacheRange_SimMean_LowerDeviation As Excel.Range = Nothing
        Dim l_MomentCacheRange_SimMean_UpperDeviation As Excel.Range = Nothing
        Dim l_MomentCacheRange_Mean_DeviationFromTarget As Excel.Range

        Dim l_HiddenSheet As Main.OptHiddenSheet
        l_HiddenSheet = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet 'do all this work from the standpoint of optquest formula as that is where the HiddenSheet is writing from
        ' The NegativeDeviation and PositiveDeviation columns hold the lower and upper
        ' requirement limits (see the caching below), so these cells are the limits, whatever
        ' the column names say.
        l_MomentCacheRange_Original_LowerLimit = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementLowerLimit)
        l_MomentCacheRange_Original_UpperLimit = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementUpperLimit)
        l_MomentCacheRange_Original_ConstraintValue = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueInitial)
        l_MomentCacheRange_SimMean_ConstraintValue = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueFinal)

        'put in original header etc information
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.InterfaceConstraintIndex, p_AtomicConstraint.ParentConstraint.CollectionIndex)
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.AtomicConstraintIndex, l_AtomicConstraintIndex)
        ' The leading apostrophe makes Excel store the atomic formula as text instead of
        ' evaluating it.
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.AtomicFormula, "'" & p_AtomicConstraint.AtomicFormula)

        'put in the requirements
        Dim l_LowerRequirement = If(Double.IsNaN(p_LowerRequirementLimit), DT.Core.DoubleUtil.VB6NaN, p_LowerRequirementLimit)
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementLowerLimit, l_LowerRequirement)
        Dim l_UpperRequirement As Double = If(Double.IsNaN(p_UpperRequirementLimit), DT.Core.DoubleUtil.VB6NaN, p_UpperRequirementLimit)
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementUpperLimit, l_UpperRequirement)
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueInitial, p_FormulaForOptQuest)

        'a deterministic constraint hands the OptQuest formula on as it is
        If Not p_AtomicConstraint.TreatAsStochasticIterationConstraint Then
            ' For a deterministic constraint the SimMean column just mirrors the OQFormula
            ' cell; the stochastic branch further down writes its own formula here instead.
            l_Result = "=" & l_MomentCacheRange_Original_ConstraintValue.Address(, , Excel.XlReferenceStyle.xlA1)
            CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueFinal, l_Result)
        End If

        'This really sets the original value of the cell associated w/equality stochastic constraint, need to know what it is before running iterations
        If Not Double.IsNaN(p_OriginalValueOfEqualityConstraint) Then
            CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.OriginalValueOfEqualityConstraint, p_OriginalValueOfEqualityConstraint) 'No formula, just value
        End If

        If p_AtomicConstraint.ParentConstraint.ConstraintType = Main.OptimizerConstraintType.Soft Or p_AtomicConstraint.TreatAsStochasticIterationConstraint Then

            Dim l_HiddenSheet2 As Main.OptHiddenSheet
            l_HiddenSheet2 = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet
            ' The variable names don't match the columns: go by the column argument. The
            ' "Original" deviation cells are the per-trial deviation columns, and the
            ' "SimMean" deviation cells are the MaxPositiveDeviation columns.
            l_MomentCacheRange_Original_LowerDeviation = l_HiddenSheet2.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.LowerDeviation)
            l_MomentCacheRange_Original_UpperDeviation = l_HiddenSheet2.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.UpperDeviation)
            ' These two cells are assigned only in this block. The stochastic block further
            ' down reads them, which works because any stochastic constraint also enters this
            ' block.
            l_MomentCacheRange_SimMean_LowerDeviation = l_HiddenSheet2.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.LowerDeviationAverage)
            l_MomentCacheRange_SimMean_UpperDeviation = l_HiddenSheet2.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.UpperDeviationAverage)
            l_MomentCacheRange_Mean_DeviationFromTarget = l_HiddenSheet2.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.Deviation)

            'note: this no longer handles 2-sided deviations (which requirementLimit2 was used for). Since there are only whacky 1-constraint 2nd-level constraints now w/2 deviations, not worth the effort right now.
            l_Result = "=" & "OptQuest_LowerDeviation(" & l_MomentCacheRange_Original_LowerLimit.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_Original_ConstraintValue.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
            ' Lower deviation is built from the lower limit and the constraint value, and
            ' upper deviation from the constraint value and the upper limit; argument order
            ' matters.
            CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.LowerDeviation, l_Result)
            l_Result = "=" & "OptQuest_UpperDeviation(" & l_MomentCacheRange_Original_ConstraintValue.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_Original_UpperLimit.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
            CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.UpperDeviation, l_Result)

            If p_AtomicConstraint.TreatAsStochasticIterationConstraint Then
                'a stochastic constraint takes the simulation mean of both deviations
                l_Result = "=RiskMean(" & l_MomentCacheRange_Original_LowerDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
                ' Each RiskMean takes the simulation mean of the per-trial deviation cell
                ' beside it.
                CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.LowerDeviationAverage, l_Result)
                l_Result = "=RiskMean(" & l_MomentCacheRange_Original_UpperDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
                CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.UpperDeviationAverage, l_Result)

                ' Penalty is the larger mean deviation, e.g. mean lower 0 and mean upper 3.5
                ' give 3.5.
                l_Result = "=MAX(" & l_MomentCacheRange_SimMean_LowerDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_SimMean_UpperDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
                CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.Deviation, l_Result)
            Else
                ' A soft constraint that isn't stochastic gets its penalty from the per-trial
                ' deviations, with no mean taken.
                l_Result = "=MAX(" & l_MomentCacheRange_Original_LowerDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_Original_UpperDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
                CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.Deviation, l_Result)
            End If

            If p_AtomicConstraint.ParentConstraint.ConstraintType = Main.OptimizerConstraintType.Soft Then
                'deviation calc used to write a "PenaltyFunction" that included an actual deviation calculation for the sim value and the constraint 
                '(e.g deviation=RiskMean(B2)-80: PenaltyFunction=-deviation*NegativePenaltyFunctionResult.
                'For OQ there is no "PenaltyFunction". That's replaced instead by OQPenalty and it only handles the penalty business, not the Deviation business.
                'However, we're going to re-write the old-school version of a penalty function in our new column OQPenalty_Raw in case it's useful,
                'with the word "deviation" replaced by the address of the OQPenalty cell.
                l_Result = Replace(UCase(p_AtomicConstraint.ParentConstraint.PenaltyFunctionFormula(False)), "DEVIATION", l_MomentCacheRange_Mean_DeviationFromTarget.Address(, , Excel.XlReferenceStyle.xlA1))
                l_Result = DT.XLUtil.FormulaUtil.AddEqual(l_Result)
                CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.SoftConstraintPenalty, l_Result)
            End If
        End If

        If p_AtomicConstraint.TreatAsStochasticIterationConstraint Then
            ' This cell receives the simulation mean of the constraint value on the next line
            ' and is then passed on as the statistic.
            Dim l_MomentCacheRange_Statistic_Value As Excel.Range = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueAverage)
            l_Result = "=RiskMean(" & l_MomentCacheRange_Original_ConstraintValue.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
            CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueAverage, l_Result)
            ' This overwrites any mirror formula, so a stochastic constraint's SimMean column
            ' always holds the final requirement value built from the mean, both limits and
            ' both mean deviations.
            l_Result = "=" & "OptQuest_FinalRequirementValue(" & l_MomentCacheRange_Statistic_Value.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_Original_LowerLimit.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_Original_UpperLimit.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_SimMean_LowerDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_SimMean_UpperDeviation.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
            CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.RequirementValueFinal, l_Result)
        End If

        'cache how the constraint value seen by OptQuest stands against the requirement limits
        l_Result = "=" & "OptQuest_Delta" & "(" & l_MomentCacheRange_Original_LowerLimit.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_SimMean_ConstraintValue.Address(, , Excel.XlReferenceStyle.xlA1) & "," & l_MomentCacheRange_Original_UpperLimit.Address(, , Excel.XlReferenceStyle.xlA1) & ")"
        CacheValue(l_AtomicConstraintIndex, Main.OptimizerOQConstraintTempColumn.Delta, l_Result)

    End Sub

End Class
