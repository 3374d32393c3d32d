Public Class SummaryBoxWhiskerStatsInfoPanelViewTests

    ''' <summary>A box-whisker graph of one simulation: each output has mean 10, standard deviation 2 and p_NumValues values.</summary>
    Private Shared Function BoxWhiskerGraph(p_NumValues As Integer, p_NumOutputs As Integer) As Graph
        Dim source As SummaryDataSource = Factory.CreateSummaryDataSource(1, p_NumOutputs)
        Dim stats(0, p_NumOutputs - 1) As SummaryStatistics, more(0, p_NumOutputs - 1) As AdditionalStatistics
        For i As Integer = 0 To p_NumOutputs - 1
            stats(0, i) = SummaryStatistics.DummyData(10, 4)
            more(0, i).NumValuesUsedForStatistics = p_NumValues
        Next
        source.SetData(stats, more)
        Dim g As Graph = Factory.CreateGraph(GraphType.SummaryBoxWhiskerGraph, GraphUsage.Normal, LanguageID.English, "")
        g.GlobalDataSource = source
        g.Legend.InfoPanelEnabled = True
        g.Legend.InfoPanelActiveView = "Statistics"
        g.ConstructBitmap(New Size(640, 480), False).Dispose()
        g.Legend.HostControlUpdate(200)
        Return g
    End Function

    Private Shared Function Cells(v As InfoPanelView) As String(,)
        Dim values As String(,) = Nothing
        v.BeginUpdate()
        v.GetGridInteriorData(values)
        Return values
    End Function

    ' 90% interval of the mean of 4 values with standard deviation 2: t(3) at 0.95 is 2.353, so the half-width is
    ' 2.353 * 2 / 2 = 2.35 (with t(4), 2.13).
    <Fact>
    Public Sub MeanConfidenceIntervalUsesOneDegreeOfFreedomLessThanTheValues()
        Using g As Graph = BoxWhiskerGraph(4, 1)
            Dim text As String = Cells(g.Legend("Statistics"))(3, 0)
            Assert.Equal(2.353, CDbl(text.Substring(2)), 2)
        End Using
    End Sub

    <Fact>
    Public Sub OutputOfOneValueStillGetsItsStatistics()
        Using g As Graph = BoxWhiskerGraph(1, 1)
            Assert.StartsWith("± ", Cells(g.Legend("Statistics"))(3, 0))
        End Using
    End Sub

    ' Every column of the statistics and outliers views is one output of the graph's one curve.
    <Fact>
    Public Sub EveryColumnBelongsToTheCurve()
        Using g As Graph = BoxWhiskerGraph(50, 2)
            For Each name As String In {"Statistics", "Outliers"}
                Dim v As InfoPanelView = g.Legend(name)
                v.BeginUpdate()
                Assert.Same(g.Curves(0), v.AssociatedCurve(1))
                Assert.Null(v.AssociatedCurve(2))
            Next
        End Using
    End Sub
End Class
