Imports Excel = Microsoft.Office.Interop.Excel

''' <summary> Used while writing GA constraint information to the RISKOPTIMIZER hidden sheet: caches one row per atomic
''' constraint and one column per OptimizerGAConstraintTempColumn member, then writes them in one pass. </summary>
Partial Public Class ConstraintWriterGA
    Private m_NumAtomicConstraints As Integer

    Public Sub New(ByVal p_NumAtomicConstraints As Integer)
        m_NumAtomicConstraints = p_NumAtomicConstraints
        ' Columns are numbered from 1, so column c has flag c - 1. The columns below receive formulas.
        Dim l_IsFormulaColumn([Enum].GetNames(GetType(Main.OptimizerGAConstraintTempColumn)).Count - 1) As Boolean
        For Each l_Column In {Main.OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue, Main.OptimizerGAConstraintTempColumn.Deviation,
                              Main.OptimizerGAConstraintTempColumn.ConstraintValue, Main.OptimizerGAConstraintTempColumn.RISKOptimizerValue,
                              Main.OptimizerGAConstraintTempColumn.ConstraintSolverValue}
            l_IsFormulaColumn(l_Column - 1) = True
        Next
        m_ColumnWriter = New DT.XLUtil.ExcelColumnWriter(p_NumAtomicConstraints, l_IsFormulaColumn.Length, l_IsFormulaColumn)
    End Sub

    Public Sub CacheValue(ByVal p_AtomicConstraintIndex As Integer, ByVal p_WhichColumn As Main.OptimizerGAConstraintTempColumn, ByVal p_Val As Object)
        m_ColumnWriter.CacheValueOrFormula(p_AtomicConstraintIndex, p_WhichColumn, p_Val)
    End Sub

    ''' <summary> Writes the header and every cached value and formula to the GA section of the hidden sheet. </summary>
    Public Sub WriteToHiddenSheet(ByVal p_Context As Main.RiskContext)
        p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_GA_AddHeaderInfo()
        m_ColumnWriter.WriteValuesAndFormulas(p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_GA_GetRange(m_NumAtomicConstraints))
    End Sub

    Private m_ColumnWriter As DT.XLUtil.ExcelColumnWriter
End Class
