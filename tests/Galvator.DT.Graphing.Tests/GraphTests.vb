' The graph's own render cycle (graph.vb).
Public Class GraphTests

    <Fact>
    Public Sub GraphDrawsAgainAfterCustomErrorTextIsCleared()
        Dim file As String = Path.Combine(Path.GetTempPath(), "graph-after-custom-error.png")
        Using g As Graph = NormalGraph()
            g.CustomErrorText = "Waiting for data"
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            ' Clearing the custom error text must let the next render draw the curve again, so the
            ' saved image is checked for coloured pixels as well as an empty error text.
            g.CustomErrorText = ""
            g.SaveImageFile(file, ImageFileFormat.PNG, 640, 480, False)
            Assert.Equal("", g.ErrorText)
        End Using
        Assert.True(ColouredPixels(file) > 100)
    End Sub
End Class
