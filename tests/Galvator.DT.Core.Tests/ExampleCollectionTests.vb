''' <summary>
''' Tests loading of the example catalogue: each test instance writes XML to its own temp file,
''' builds an ExampleCollection from that path, and Dispose deletes the file when the test ends.
''' </summary>
Public Class ExampleCollectionTests
    Implements IDisposable

    Private ReadOnly m_File As String = Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(m_File)
    End Sub

    Private Function Load(p_Xml As String) As ExampleCollection
        File.WriteAllText(m_File, p_Xml)
        Return New ExampleCollection(m_File)
    End Function

    <Fact>
    Public Sub LoadsTheCatalogueWithDirectExamplesNumberedBeforeSubcategories()
        Dim c = Load("<examples xmlns='http://www.example.org/galvator/examplecollection'>" &
            "<category name='Finance'>" &
            "<subcategory name='Options' packFeature='TimeSeries'><object name='Call' filePath='call.xlsx'/></subcategory>" &
            "<object name='NPV' filePath='npv.xlsx' beginGroup='true' packFeature='Copulas'/>" &
            "</category><category name='Energy'><object name='Oil' filePath='oil.xlsx'/></category></examples>")
        Assert.Equal({"Finance", "Energy"}, c.Categories.Select(Function(x) x.Name))
        ' IDs run through the categories in order, and within Finance the direct NPV example gets
        ' 0 before Call from the Options subcategory; Oil in Energy gets 2, so ID 3 is out of
        ' range.
        Assert.Equal({"NPV", "Call", "Oil"}, Enumerable.Range(0, 3).Select(Function(i) c.ExampleFromID(i).Name))
        Assert.Equal(PackFeature.Copulas, c.ExampleFromID(0).PackFeature)
        Assert.True(c.ExampleFromID(0).BeginGroup)
        Assert.Equal(PackFeature.TimeSeries, c.Categories(0).Subcategories(0).PackFeature)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() c.ExampleFromID(3))
    End Sub

    <Fact>
    Public Sub RejectsAFileOutsideTheCatalogueSchema()
        ' Lacking the catalogue namespace, the document fails schema validation, and loading
        ' throws exactly Exception with a message naming the xml schema.
        Dim ex = Assert.Throws(Of Exception)(Function() Load("<examples><category name='Finance'/></examples>"))
        Assert.Contains("xml schema", ex.Message)
    End Sub
End Class
