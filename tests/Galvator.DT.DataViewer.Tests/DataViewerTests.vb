Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Public Class DataViewerTests

    ' Job: the summary window opens on a data set with its table of statistics columns (run under Xvfb).
    ' (The views that draw the variables' values need native snapshots, which cannot be made here.)
    <Fact>
    Public Sub SummaryWindowOpensOnADataSet()
        Dim ctx As New TestAddinContext()
        Dim settings As New Settings(ctx, New TestDataSet(), Nothing, "", Nothing)
        Using window As New SummaryWindow(ctx, settings, False)
            window.Show()
            Application.DoEvents()
            Assert.True(window.Visible)
            Assert.True(window.GridSummary.Visible)
            Assert.True(window.DXCheckButtonSummaryView.Checked)
            Dim shown = window.GridViewSummary.VisibleColumns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Select(Function(c) c.FieldName).ToArray()
            Assert.Equal({"Name", "Graph", "Min", "Mean", "Max", "SD", "LPercentile", "UPercentile", "Count"}, shown)
            window.Close()
        End Using
    End Sub

    ' Snapshots are cached per variable; past the cache size the one unused longest is made again.
    <Fact>
    Public Sub SnapshotCacheDropsTheLeastRecentlyUsed()
        Dim ds As New TestDataSet(2)
        For Each i In {0, 1, 0, 2, 0, 1}
            ds.GetDataSnapshot(i)
        Next
        Assert.Equal({0, 1, 2, 1}, ds.Made.ToArray())
    End Sub

    ' One summary field per column, in column order; the percentile columns keep their value in the caption.
    <Fact>
    Public Sub SummaryFieldsFollowTheColumnsAndKeepPercentilesInCaptions()
        Dim fields As New DataViewerSummaryFieldInfoCollection("Summary", "Summary", New TestAddinContext())
        Assert.Equal([Enum].GetValues(GetType(DataViewerSummaryColumn)).Cast(Of DataViewerSummaryColumn).ToArray(),
                     fields.OfType(Of DataViewerSummaryFieldInfo).Select(Function(f) f.SummaryColumn).ToArray())
        Assert.Equal(0.05, fields.P1Value, 6)
        fields.P2Value = 0.9
        Assert.Equal(0.9, fields.P2Value, 6)
    End Sub

    ' Per-data-set settings live in a hidden sheet, keyed by the tag range and the data set's signature;
    ' settings equal to the defaults clear the row.
    <Fact>
    Public Sub DataSetSettingsAreKeptPerRangeAndSignature()
        Dim ctx As New TestAddinContext()
        Dim tag As Excel.Range = ctx.ExcelApplication.ActiveWorkbook.Worksheets(1).Range("A1:B10")
        Dim ds As New TestDataSet()
        Dim first As New Settings(ctx, ds, tag, "sig", Nothing) With {.TrendGraphSerialization = "trend-1"}
        first.WriteDataSetSerialization()
        Assert.Equal(Excel.XlSheetVisibility.xlSheetHidden, CType(tag.Worksheet.Parent.Worksheets("_Galvator_DataViewerSettings").Visible, Excel.XlSheetVisibility))
        Assert.Equal("trend-1", New Settings(ctx, ds, tag, "sig", Nothing).TrendGraphSerialization)
        Assert.Equal("", New Settings(ctx, ds, tag, "other", Nothing).TrendGraphSerialization)
        first.TrendGraphSerialization = ""
        first.WriteDataSetSerialization()
        Assert.Equal("", New Settings(ctx, ds, tag, "sig", Nothing).TrendGraphSerialization)
    End Sub

End Class
