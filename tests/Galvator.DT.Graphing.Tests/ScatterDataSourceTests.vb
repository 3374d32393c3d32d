Public Class ScatterDataSourceTests

    ' Every valid x is 5, so standardized x is 0; the point with no x stays missing and falls in no region.
    <Fact>
    Public Sub MissingXStaysMissingWhenAllValidXAreEqual()
        Dim data(,) As Double = {{5, 5, 5, Double.NaN}, {1, 2, 3, 4}}
        Dim source As ScatterDataSource = Factory.CreateScatterDataSource(data)
        Dim standardized As Double(,) = source.DataArray(True, False)
        Assert.Equal(0.0, standardized(0, 0))
        Assert.True(Double.IsNaN(standardized(0, 3)), standardized(0, 3).ToString())
    End Sub
End Class
