''' <summary>
''' Renders a tornado multi-graph whose first curve has no data source and whose second has two
''' bars, and saves it as a PNG in a folder under the temp path. The graph must report no error
''' text, and ColouredPixels must count more than 500 in the saved image.
''' </summary>
Public Class TornadoMultiGraphTests

    ' The only curve with bars comes second: its bars are still drawn.
    <Fact>
    Public Sub OnlySourcedCurveAfterAnEmptyOneDrawsItsBars()
        Dim bars() As TornadoBarDefinition = {
            Factory.CreateTornadoBarDefinition("Price", 70, 140, "", "", TornadoBarShadingStyle.None),
            Factory.CreateTornadoBarDefinition("Cost", 92, 106, "", "", TornadoBarShadingStyle.None)}
        Dim file As String = Path.Combine(Path.GetTempPath(), "graphing-tests", "tornado-multi.png")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Using g As Graph = Factory.CreateGraph(GraphType.TornadoMultiGraph, GraphUsage.Normal, LanguageID.English, "")
            g.Curves.Add(CurveType.TornadoMultiCurve, Nothing, "Not run")
            g.Curves.Add(CurveType.TornadoMultiCurve, Factory.CreateTornadoDataSource(bars, False, False), "Sales")
            g.SaveImageFile(file, ImageFileFormat.PNG, 640, 480, False)
            Assert.Equal("", g.ErrorText)
        End Using
        Assert.True(ColouredPixels(file) > 500, "the tornado draws no bars")
    End Sub
End Class
