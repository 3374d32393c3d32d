Option Compare Text
#Region "Imports statements"

Option Strict On

Imports Galvator.Evolver.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core
Imports Excel = Microsoft.Office.Interop.Excel

#End Region

''' <summary>This class writes information about a constraint to the interface column and to the hidden sheet.</summary>
Partial Public Class ConstraintWriterOQ

#Region "Private member variables"
    ''' <summary>
    ''' Number of rows in the hidden-sheet constraint section. WriteToHiddenSheet sizes its
    ''' target range by this count.
    ''' </summary>
    Private m_NumAtomicConstraints As Integer
#End Region

#Region "Constructors"
    Public Sub New(ByVal p_NumAtomicConstraints As Integer)
        m_NumAtomicConstraints = p_NumAtomicConstraints

        ' One flag per member of OptimizerOQConstraintTempColumn, indexed by the member's
        ' integer value. Every member value must lie in 0 to count-1, or the assignments below
        ' throw. Members not listed here, such as COLUMN_P_AlternateEqualityFormulaRawValue,
        ' keep the default False.
        Dim l_IsDoubleArray(System.Enum.GetNames(GetType(OptimizerOQConstraintTempColumn)).Count) As Boolean
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.Unused) = False
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.InterfaceConstraintIndex) = False 'Integer
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.AtomicConstraintIndex) = False 'string
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.AtomicFormula) = False 'string
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.RequirementLowerLimit) = False 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.RequirementUpperLimit) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.RequirementValueInitial) = True
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.RequirementValueAverage) = True
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.LowerDeviation) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.UpperDeviation) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.LowerDeviationAverage) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.UpperDeviationAverage) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.RequirementValueFinal) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.Delta) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.Deviation) = True 'double
        l_IsDoubleArray(OptimizerOQConstraintTempColumn.SoftConstraintPenalty) = False

        ' The grid has one row per atomic constraint and one column per enum member. The flags
        ' tell the writer which columns hold doubles.
        m_ColumnWriter = New ExcelColumnWriter(p_NumAtomicConstraints, System.Enum.GetNames(GetType(OptimizerOQConstraintTempColumn)).Count, l_IsDoubleArray.Skip(1).ToArray())
    End Sub
#End Region

    ''' <summary>
    ''' The column index is the enum member's integer value, so the enum order must match the
    ''' column order of the writer's grid.
    ''' </summary>
    Private Sub CacheValue(ByVal p_AtomicConstraintIndex As Integer, ByVal p_WhichColumn As OptimizerOQConstraintTempColumn, ByVal p_Val As Object)
        m_ColumnWriter.CacheValueOrFormula(p_AtomicConstraintIndex, CType(p_WhichColumn, Integer), p_Val)
    End Sub

#Region "6 HEADER INFO"
    ''' <summary>
    ''' The header info for atomic constraints always goes on the hidden sheet
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <remarks></remarks>
    Public Sub WriteToHiddenSheet(ByVal p_Context As EvolverContext)
        ' The header is added before the range is taken. Values cached by CacheConstraint are
        ' written here in one pass, so every constraint must be cached before this runs.
        p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_AddHeaderInfo()
        Dim l_Range As Microsoft.Office.Interop.Excel.Range = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_GetRange(m_NumAtomicConstraints)
        m_ColumnWriter.WriteValuesAndFormulas(l_Range)
        If p_Context.DebugLog.Enabled Then
            XLRange.WriteToDebugLog(p_Context, l_Range, "Runtime hidden sheet range with constraint info", 100)
        End If
    End Sub
#End Region

#Region "CacheConstraint"
    ''' <summary>Write the constraint's formulas and values onto the interface column and hidden sheet.</summary>
    ''' <param name="p_Context">An Evolver context</param>
    ''' <param name="p_AtomicConstraint">The atomic constraint</param>
    ''' <param name="p_FormulaForOptQuest">The formula to pass to OptQuest that will be computed and yield a constraint requirement value</param>
    ''' <param name="p_LowerRequirementLimit">The constraint's lower-bound requirement value</param>
    ''' <param name="p_UpperRequirementLimit">The constraint's upper-bound requirement value</param>
    ''' <param name="p_OriginalValueOfEqualityConstraint">The current value of an equality constraint's formula as entered by the user in the constraint body</param>
    ''' <remarks></remarks>
    Public Sub CacheConstraint(ByVal p_Context As EvolverContext, ByVal p_AtomicConstraint As OptAtomicConstraint, ByVal p_LowerRequirementLimit As Double, ByVal p_UpperRequirementLimit As Double, ByVal p_FormulaForOptQuest As String, ByVal p_OriginalValueOfEqualityConstraint As Double)
        Dim l_DeviationObtainFormula As String
        Dim l_DeviationUpperFormula As String
        Dim l_MaxDeviationFormula As String

        Dim l_ConFormula As String
        Dim l_PenaltyFunctionFormula As String

        l_ConFormula = ""
        Dim l_AtomicConstraintIndex As Integer = p_AtomicConstraint.AtomicConstraintIndex
        Dim l_HiddenSheet As OptHiddenSheet = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True)
        'J & K 
        Dim lastConstraintRowXLR_ColJ As Excel.Range = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementLowerLimit)
        ' The variable suffixes do not follow the enum letters. ColJ is the lower-limit cell
        ' (E), ColK the upper-limit cell (F), ColL the OptQuest formula cell (G) and ColR the
        ' penalty raw-value cell (Q), all on this constraint's row.
        Dim lastConstraintRowXLR_ColK As Excel.Range = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementUpperLimit)
        Dim lastConstraintRowXLR_ColL As Excel.Range = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementValueInitial)
        Dim lastConstraintRowXLR_ColR As Excel.Range = l_HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementValueFinal)

        'Write out Column B
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.InterfaceConstraintIndex, p_AtomicConstraint.ParentConstraint.CollectionIndex)

        'Write out Column C
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.AtomicConstraintIndex, l_AtomicConstraintIndex)

        'Write out Column D
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.AtomicFormula, "'" & p_AtomicConstraint.AtomicFormula)

        'Write out Column E, Lower Deviation Formula, fixed 
        Dim l_OQ_LowerLimit As Double = If(Double.IsNaN(p_LowerRequirementLimit), DoubleUtil.VB6NaN, p_LowerRequirementLimit)
        ' A Double.NaN limit is stored as DoubleUtil.VB6NaN instead. Any other limit is stored
        ' unchanged. The upper limit below follows the same rule.
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementLowerLimit, l_OQ_LowerLimit)

        'Write out Column F, Upper Deviation Formula, fixed
        Dim l_OQ_UpperLimit As Double = If(Double.IsNaN(p_UpperRequirementLimit), DoubleUtil.VB6NaN, p_UpperRequirementLimit)
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementUpperLimit, l_OQ_UpperLimit)

        'write out column G
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementValueInitial, p_FormulaForOptQuest)

        'Write out Column L
        l_ConFormula = "=" & lastConstraintRowXLR_ColL.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)
        ' Column Q gets a formula pointing at this row's column G cell, such as =$G$5. Address
        ' returns absolute references by default. EvaluatedSolution.ReadConstraintValues reads
        ' this column back as each constraint's requirement value.
        CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementValueFinal, l_ConFormula)

        'Write the original value of the equality constraint. 
        If Not Double.IsNaN(p_OriginalValueOfEqualityConstraint) Then
            ' A NaN argument means there is no original value, and this cell is not cached.
            CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.OriginalValueOfEqualityConstraint, p_OriginalValueOfEqualityConstraint)
        End If

        'if soft constraint
        If p_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then

            'get reference to the hidden sheet
            Dim l_HiddenExcelSheet As OptHiddenSheet = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True)

            'write result into col i
            Dim xlr_ColI As Excel.Range = l_HiddenExcelSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.LowerDeviation)
            Dim xlr_ColJ As Excel.Range = l_HiddenExcelSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.UpperDeviation)
            Dim xlr_ColK As Excel.Range = l_HiddenExcelSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.LowerDeviationAverage)
            Dim xlr_ColL As Excel.Range = l_HiddenExcelSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.UpperDeviationAverage)
            Dim xlr_ColN As Excel.Range = l_HiddenExcelSheet.AtomicConstraintSection_OptQuest_GetCell(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.Deviation)

            '--- col i formula, in the Model sheet, OQ370Constraint section -----
            l_DeviationObtainFormula = "=OptQuest_LowerDeviation(" & lastConstraintRowXLR_ColJ.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) & "," & lastConstraintRowXLR_ColL.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) & ")"
            ' The argument order matters. The lower deviation takes the lower-limit cell first
            ' and the formula cell second. The upper deviation, below, takes the formula cell
            ' first and the upper-limit cell second.
            Call OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, l_DeviationObtainFormula)
            CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.LowerDeviation, l_DeviationObtainFormula)

            '--- col j formula, in the Model sheet, OQ370Constraint section -----
            l_DeviationUpperFormula = "=OptQuest_UpperDeviation(" & lastConstraintRowXLR_ColL.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) & "," & lastConstraintRowXLR_ColK.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) & ")"
            Call OptUtilsGeneral.QualifyFunctionCallWithXLAName(p_Context, l_DeviationUpperFormula)
            CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.UpperDeviation, l_DeviationUpperFormula)

            '--- max of the lower and upper deviations -----
            l_MaxDeviationFormula = "=MAX(" & xlr_ColI.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) & "," & xlr_ColJ.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) & ")"
            ' Column N holds the larger of the two deviations. For example, a lower deviation
            ' of 0 and an upper deviation of 2.5 give 2.5.
            CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.Deviation, l_MaxDeviationFormula)

            '--- penalty function formula -----
            ' the Max function takes into account any floating point fuzziness around zero
            If p_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                ' The whole penalty formula is upper-cased, so any text literals inside it are
                ' upper-cased too. Every occurrence of DEVIATION is replaced by the column N
                ' address, including occurrences inside longer names. For example,
                ' DEVIATION^2*100 becomes $N$5^2*100.
                l_PenaltyFunctionFormula = Replace(UCase(p_AtomicConstraint.ParentConstraint.PenaltyFunctionFormula(False)), "DEVIATION", xlr_ColN.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
                l_PenaltyFunctionFormula = FormulaUtil.AddEqual(l_PenaltyFunctionFormula)

                ' Only soft constraints get a penalty formula in column O. For hard
                ' constraints, columns I, J, N and O are not cached by this method.
                CacheValue(l_AtomicConstraintIndex, OptimizerOQConstraintTempColumn.SoftConstraintPenalty, l_PenaltyFunctionFormula)
            End If

        End If
    End Sub
#End Region
End Class
