Public Class LegendTests

    ' The first colour set on an automatic legend makes its formatting custom, so it is saved with the graph.
    <Fact>
    Public Sub CustomLegendColourSurvivesRoundTrip()
        Dim data(,) As Double = {{1, 2, 3, 4}, {2, 3, 5, 4}}
        Dim text As String
        Using g As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, "")
            g.Curves.Add(CurveType.ScatterCurve, Factory.CreateScatterDataSource(data), "Sales vs Price")
            g.Legend.Color = Color.Navy
            Assert.False(g.Legend.FormattingIsAutomatic)
            text = g.SerializeToString()
        End Using
        Using copy As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, text)
            Assert.Equal(Color.Navy.ToArgb(), copy.Legend.Color.ToArgb())
        End Using
    End Sub
End Class
