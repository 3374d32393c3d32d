Public Class StandardLegendTests

    ' A curve without a data source has no legend item: the empty legend takes no negative height.
    <Fact>
    Public Sub LegendWithoutItemsTakesNoNegativeHeight()
        Using g As Graph = Factory.CreateGraph(GraphType.DistributionGraph, GraphUsage.Normal, LanguageID.English, "")
            g.Curves.Add(CurveType.DistributionCurve, Nothing, "Not run")
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            Assert.True(g.Legend.LayoutRectangle.Height >= 0, g.Legend.LayoutRectangle.ToString())
        End Using
    End Sub
End Class
