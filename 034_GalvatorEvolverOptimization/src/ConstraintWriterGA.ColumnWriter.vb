Partial Public Class ConstraintWriterGA
    ''' <summary> One row per atomic constraint, one column per OptimizerGAConstraintTempColumn member. </summary>
    Private m_ColumnWriter As Galvator.DT.XLUtil.ExcelColumnWriter
End Class
