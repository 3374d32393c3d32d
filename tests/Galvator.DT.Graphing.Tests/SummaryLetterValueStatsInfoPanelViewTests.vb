Public Class SummaryLetterValueStatsInfoPanelViewTests

    ' 90% interval of the mean of 4 values with standard deviation 2: t(3) at 0.95 is 2.353, so the half-width is
    ' 2.353 * 2 / 2 = 2.35 (with t(4), 2.13).
    <Fact>
    Public Sub MeanConfidenceIntervalUsesOneDegreeOfFreedomLessThanTheValues()
        Using g As Graph = SummaryLetterValueDomainAxisTests.LetterValueGraph(1)
            g.Legend.InfoPanelEnabled = True
            g.Legend.InfoPanelActiveView = "Statistics"
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            g.Legend.HostControlUpdate(200)
            Dim v As InfoPanelView = g.Legend("Statistics")
            Dim values As String(,) = Nothing
            v.BeginUpdate()
            v.GetGridInteriorData(values)
            Assert.Equal(2.353, CDbl(values(3, 0).Substring(2)), 2)
        End Using
    End Sub

    ' Every column of the statistics and outliers views is one output of the graph's one curve.
    <Fact>
    Public Sub EveryColumnBelongsToTheCurve()
        Using g As Graph = SummaryLetterValueDomainAxisTests.LetterValueGraph(2)
            g.Legend.InfoPanelEnabled = True
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            g.Legend.HostControlUpdate(200)
            For Each name As String In {"Statistics", "Outliers"}
                Dim v As InfoPanelView = g.Legend(name)
                v.BeginUpdate()
                Assert.Same(g.Curves(0), v.AssociatedCurve(1))
            Next
        End Using
    End Sub
End Class
