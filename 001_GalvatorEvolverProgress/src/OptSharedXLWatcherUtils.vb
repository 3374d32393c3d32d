' The Evolver's channel in the shared Excel/watcher channels (the rest is compiled here from 011): which Excel
' recalculations the user asked to see while the optimization runs.
Partial Public Class OptSharedXLWatcherUtils
    ' Next to the channels numbered 1-22 in XLWatcherChannels.
    Private Const XLWatcherChannel_ShowExcelRecalculations As Short = 23

    Public Shared Property WatcherXLChannel_ShowExcelRecalculations As OptimizerShowRecalculations
        Get
            Return CType(EvLib.EvReadTempDataInteger(XLWatcherChannel_ShowExcelRecalculations), OptimizerShowRecalculations)
        End Get
        Set
            EvLib.EvWriteTempDataInteger(XLWatcherChannel_ShowExcelRecalculations, Value)
        End Set
    End Property
End Class
