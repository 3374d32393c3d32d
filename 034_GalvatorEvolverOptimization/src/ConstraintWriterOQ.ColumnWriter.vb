Partial Public Class ConstraintWriterOQ
    ''' <summary> One row per atomic constraint, one column per OptimizerOQConstraintTempColumn member. </summary>
    Private m_ColumnWriter As Galvator.DT.XLUtil.ExcelColumnWriter
End Class
