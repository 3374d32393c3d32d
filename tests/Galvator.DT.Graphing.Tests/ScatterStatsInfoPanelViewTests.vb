' The scatter graph's statistics grid (ScatterStatsInfoPanelView, infotabscatter.vb).
Public Class ScatterStatsInfoPanelViewTests

    ''' <summary>
    ''' Renders the graph and lays out the legend at a host width of 200 before reading the grid, so
    ''' each call counts the rows for the graph's current settings rather than for a previous
    ''' layout.
    ''' </summary>
    Private Shared Function RowsOf(p_Graph As Graph) As Integer
        Dim l_Rows, l_Columns As Integer
        p_Graph.ConstructBitmap(New Size(640, 480), False).Dispose()
        p_Graph.Legend.HostControlUpdate(200)
        Dim l_View As InfoPanelView = p_Graph.Legend("Statistics")
        l_View.BeginUpdate()
        l_View.GetGridStructure(l_Rows, l_Columns)
        Return l_Rows
    End Function

    <Fact>
    Public Sub HidingAndShowingDelimitersResizesTheGrid()
        Dim data(1, 4) As Double
        For i As Integer = 0 To 4
            data(0, i) = 10 * i
            data(1, i) = 3 * i + 1
        Next
        Using g As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, "")
            g.Curves.Add(CurveType.ScatterCurve, Factory.CreateScatterDataSource(data), "Cost vs sales")
            g.Legend.InfoPanelEnabled = True
            Assert.True(g.Delimiters.Visible)
            Dim l_Shown As Integer = RowsOf(g)
            g.Delimiters.Visible = False
            ' Hiding the delimiters removes exactly six rows from the statistics grid, and showing
            ' them again must bring back the first count, so the change can be undone.
            Assert.Equal(l_Shown - 6, RowsOf(g))
            g.Delimiters.Visible = True
            Assert.Equal(l_Shown, RowsOf(g))
        End Using
    End Sub
End Class
