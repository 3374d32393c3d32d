''' <summary>Axis scaling with manual bounds, on a scatter graph of ten points.</summary>
Public Class GraphAxisTests

    Private Shared Function ScatterGraph() As Graph
        Dim data(1, 9) As Double
        For i As Integer = 0 To 9
            data(0, i) = i + 1
            data(1, i) = 2 * (i + 1)
        Next
        Dim g As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, "")
        g.Curves.Add(CurveType.ScatterCurve, Factory.CreateScatterDataSource(data), "Sales vs Price")
        Return g
    End Function

    ' Equal bounds leave no range; the maximum is moved above the minimum, also below zero.
    <Fact>
    Public Sub EqualManualBoundsBelowZeroGetAMaximumAboveTheMinimum()
        Using g As Graph = ScatterGraph()
            g.YAxis.Minimum = -1
            g.YAxis.Maximum = -1
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            Assert.True(g.YAxis.Maximum > g.YAxis.Minimum, g.YAxis.Minimum & ".." & g.YAxis.Maximum)
        End Using
    End Sub

    ' 2..23 is no nice range; 8 ticks put the inner ticks on whole numbers (5, 8, ... 20).
    <Fact>
    Public Sub FixedBoundsGetTheTickCountWithRoundInnerTicks()
        Using g As Graph = ScatterGraph()
            g.XAxis.Minimum = 2
            g.XAxis.Maximum = 23
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            Assert.Equal(8, g.XAxis.NumTicks)
        End Using
    End Sub
End Class
