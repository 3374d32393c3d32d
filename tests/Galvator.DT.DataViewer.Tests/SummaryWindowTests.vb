Imports System.Windows.Forms

Public Class SummaryWindowTests

    ' Back from a graph view, the summary view shows its grid and no graph over it. (The graph views
    ' need native snapshots, which cannot be made here, so the test leaves a trend graph in the graph
    ' control as the trend view does.)
    <Fact>
    Public Sub SummaryViewHidesTheGraphOfTheLastGraphView()
        Dim ctx As New TestAddinContext()
        Dim settings As New Settings(ctx, New TestDataSet(), Nothing, "", Nothing)
        Using window As New SummaryWindow(ctx, settings, False)
            window.Show()
            Application.DoEvents()
            window.GraphControl.Graph = New Galvator.DT.Graphing.SummaryTrendGraph(Galvator.DT.Graphing.GraphUsage.Normal, "", ctx)
            window.UpdateWindow()
            Application.DoEvents()
            Assert.True(window.GridSummary.Visible)
            Assert.Null(window.GraphControl.Graph)
            Assert.False(window.GraphControl.Visible)
            window.Close()
        End Using
    End Sub

End Class
