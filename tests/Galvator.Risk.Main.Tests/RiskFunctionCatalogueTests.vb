''' <summary>Default distribution formulas and function images, as the distribution gallery asks for them.</summary>
Public Class RiskFunctionCatalogueTests

    <Fact>
    Public Sub DefaultNumericGivesTheSampleFormulaOfTheType()
        ' With Nothing as the context, Binomial gives the fixed sample "RiskBinomial(5,.5)".
        ' Triang is checked only for its prefix. DistributionType.None has no sample and throws
        ' ArgumentOutOfRangeException.
        Assert.Equal("RiskBinomial(5,.5)", RiskDistributionDefaults.DefaultNumeric(Nothing, DistributionType.Binomial, False))
        Assert.StartsWith("RiskTriang(", RiskDistributionDefaults.DefaultNumeric(Nothing, DistributionType.Triang, False))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() RiskDistributionDefaults.DefaultNumeric(Nothing, DistributionType.None, False))
    End Sub

    <Fact>
    Public Sub FunctionImageDropsThePrefixAndAlternateSuffix()
        ' "NormalAltD" and "RiskGBM" both find a 32x32 image, so the alternate suffix and the Risk
        ' prefix are both dropped before the lookup. An unknown name gives Nothing.
        Dim l_Image As Bitmap = RiskFunctions.FunctionImage(Nothing, "NormalAltD", False)
        Assert.NotNull(l_Image)
        Assert.Equal(New Size(32, 32), l_Image.Size)
        Assert.NotNull(RiskFunctions.FunctionImage(Nothing, "RiskGBM", False))
        Assert.Null(RiskFunctions.FunctionImage(Nothing, "NoSuchFunction", False))
    End Sub

End Class
