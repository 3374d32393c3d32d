Public Class SummaryDomainAxisTests

    Private Shared Function RoundTrip(g As Graph) As Graph
        Return Factory.CreateGraph(GraphType.SummaryTrendGraph, GraphUsage.Normal, LanguageID.English, g.SerializeToString())
    End Function

    ' Automatic tick labels store no start month and year: after loading, manual labels would start where a new
    ' axis starts, in January of this year.
    <Fact>
    Public Sub AutomaticLabelsLoadWithTheNewAxisStart()
        Using g As Graph = Factory.CreateGraph(GraphType.SummaryTrendGraph, GraphUsage.Normal, LanguageID.English, ""), copy As Graph = RoundTrip(g)
            Dim axis As Object = copy.XAxis
            Assert.True(axis.TickLabelingIsAutomatic)
            Assert.Equal(1, CInt(axis.TickLabelingStartingMonth))
            Assert.Equal(Today.Year, CInt(axis.TickLabelingStartingYear))
        End Using
    End Sub
End Class
