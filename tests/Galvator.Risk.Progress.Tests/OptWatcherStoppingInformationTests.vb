Imports Galvator.Risk.Progress

''' <summary>The stopped watcher formats the optimization's values through its stopping information.</summary>
Public Class OptWatcherStoppingInformationTests

    Private Class EnglishContext
        Inherits ProductContext
        Public Sub New()
            MyBase.New(Language.English)
        End Sub
    End Class

    ' A constraint's statistic or plain value is formatted by the constraint's own number format, as in the watcher's constraint columns.
    <Fact>
    Public Sub ConstraintValuesAreFormattedByTheirNumberFormat()
        Dim l_Configuration As New OptWatcherConfiguration With {
            .AllConstraints_IsDate = New List(Of Boolean) From {False, False},
            .AllConstraints_NumberFormat = New List(Of String) From {"0.00", "0.00"},
            .AllConstraints_IsDistributed = New List(Of Boolean) From {True, False},
            .AllConstraints_DistributionStatistic = New List(Of OptimizerStatistic) From {OptimizerStatistic.Mean, OptimizerStatistic.Mean},
            .AllConstraints_DistributedRange = New List(Of Double) From {100.0, 100.0}}
        Dim l_Stopping As New OptWatcherStoppingInformation()
        l_Stopping.InitializeOptimizationFormatters(New EnglishContext(), l_Configuration)
        Assert.Equal("1.50", l_Stopping.FormatOptimizationValue(1.5, OptQuantityType.ConstrainedCell, 0))
        Assert.Equal("1.50", l_Stopping.FormatOptimizationValue(1.5, OptQuantityType.ConstrainedCell, 1))
    End Sub

End Class
