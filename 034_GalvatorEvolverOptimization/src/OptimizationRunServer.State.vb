Partial Public Class OptimizationRunServer

    ''' <summary>
    ''' The Excel interface state saved when the optimization is set up; cleanup restores it.
    ''' </summary>
    Private m_InterfaceState As Galvator.DT.XLUtil.InterfaceState

End Class
