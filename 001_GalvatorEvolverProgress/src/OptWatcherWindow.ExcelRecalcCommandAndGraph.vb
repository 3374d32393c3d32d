' The Evolver's part of the watcher window (compiled here from 011): its Excel recalculations command, handled by the
' watcher controller like the small progress window's, and the all-trials graph the controller saves as a picture.
Partial Friend Class OptWatcherWindow
    Friend Event CommandShowExcelRecalcuations(p_Option As OptimizerShowRecalculations)

    Friend ReadOnly Property GraphAllTrials As Galvator.DT.Graphing.GraphControl
        Get
            Return PalGraphAllTrials_EfficientFrontier
        End Get
    End Property
End Class
