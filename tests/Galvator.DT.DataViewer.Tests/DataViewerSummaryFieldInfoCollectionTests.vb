Public Class DataViewerSummaryFieldInfoCollectionTests

    ' A clone of the summary fields keeps the product context of the fields it was made from.
    <Fact>
    Public Sub CloneKeepsTheContext()
        Dim ctx As New TestAddinContext()
        Dim fields As New DataViewerSummaryFieldInfoCollection("Summary", "Summary", ctx)
        Dim clone = DirectCast(fields.Clone(), DataViewerSummaryFieldInfoCollection)
        Assert.Same(ctx, clone.Context)
        Assert.Equal(fields.Count, clone.Count)
    End Sub

End Class
