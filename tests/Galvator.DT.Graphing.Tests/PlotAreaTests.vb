Public Class PlotAreaTests

    ' A graph drawn off-screen has no control host; a zoom begun and cancelled there leaves the state off.
    <Fact>
    Public Sub ScalingZoomWithoutControlHostBeginsAndCancels()
        Dim data(,) As Double = {{1, 2, 3, 4}, {2, 3, 5, 4}}
        Using g As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, "")
            g.Curves.Add(CurveType.ScatterCurve, Factory.CreateScatterDataSource(data), "Sales vs Price")
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            g.PlotArea.BeginScalingZoom()
            Assert.True(g.PlotArea.ScalingZoomInProgress)
            g.PlotArea.CancelScalingZoom()
            Assert.False(g.PlotArea.ScalingZoomInProgress)
        End Using
    End Sub
End Class
