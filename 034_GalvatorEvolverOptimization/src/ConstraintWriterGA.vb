' Collects per-constraint values and formulas for the GA atomic-constraint table and writes them
' to the model's hidden sheet in one pass. The constructor picks which columns get min/max scaling
' and builds the column writer. It sizes the writer by constraint count and enum column count.
' Callers fill cells with CacheValue, then call WriteToHiddenSheet, which adds the section header
' before writing the cached data into a range sized by the constraint count.
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Partial Public Class ConstraintWriterGA


    Public Sub New(ByVal p_NumAtomicConstraints As Integer)

        Dim RequireMinMaxScaling(0 To [Enum].GetNames(GetType(OptimizerGAConstraintTempColumn)).Count) As Boolean
        m_NumAtomicConstraints = p_NumAtomicConstraints
        ' Index, formula and left/right-value columns stay unscaled; the constrained value,
        ' deviation and result-value columns are scaled.
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.InterfaceConstraintIndex) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.AtomicConstraintIndex) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.AtomicFormula) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.SimpleFormatLeftValue) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.SimpleFormatRightValue) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.Deviation) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.ConstraintValue) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.RISKOptimizerValue) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.ConstraintSolverValue) = True


        m_ColumnWriter = New ExcelColumnWriter(p_NumAtomicConstraints, [Enum].GetNames(GetType(OptimizerGAConstraintTempColumn)).Count, RequireMinMaxScaling.Skip(1).ToArray())

    End Sub

    Public Sub CacheValue(ByVal p_AtomicConstraintIndex As Integer, ByVal p_WhichColumn As OptimizerGAConstraintTempColumn, ByVal p_Val As Object)
        m_ColumnWriter.CacheValueOrFormula(p_AtomicConstraintIndex, p_WhichColumn, p_Val)
    End Sub

    Public Sub WriteToHiddenSheet(ByVal p_Context As EvolverContext)

        p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_AddHeaderInfo()
        m_ColumnWriter.WriteValuesAndFormulas(p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetRange(m_NumAtomicConstraints))
    End Sub

    Private m_NumAtomicConstraints As Integer
End Class
