Imports System.Globalization

' A product context as the add-ins make one (before the product is known, so no registry is read).
Friend Class TestContext
    Inherits ProductContext
    Public Sub New(p_Language As Language)
        MyBase.New(p_Language)
    End Sub
End Class

Public Class ProductContextTests

    <Fact>
    Public Sub GivesEnglishTextForKeysAndEnumValues()
        Dim ctx As New TestContext(Language.English)
        ' The trailing argument fills in the days suffix, giving "12 days"; passing False to
        ' EnumString yields the display text "Std. Deviation".
        Assert.Equal("12 days", ctx.ResourceString(LocalizedStringCategory.NumberFormatting, "Suffix_Days", "12"))
        Assert.Equal("N/A", ctx.CommonString(CommonString.ValueNA))
        Assert.Equal("Std. Deviation", ctx.EnumString(DistributionStatistic.StdDeviation, False))
    End Sub

    <Fact>
    Public Sub SpanishFallsBackToEnglishButOtherLanguagesHaveNoStringServer()
        Assert.Equal("Unable to display Help.", Localization.CommonString(CommonString.MessageUnableToDisplayX, Language.Spanish, "Help"))
        ' A Spanish request for a common string falls back to English, but a German context has no
        ' string server and throws ArgumentException when asked.
        Assert.Throws(Of ArgumentException)(Function() New TestContext(Language.German).CommonString(CommonString.ValueNA))
    End Sub

    <Fact>
    Public Sub MissingKeyShowsTheKeyAndUnmappedCategoryThrows()
        Dim ctx As New TestContext(Language.English)
        ' A key that is absent from a category returns a visible marker of the category and key in
        ' angle brackets instead of throwing, while a category with no resource mapping throws
        ' ArgumentOutOfRangeException.
        Assert.Equal("<NumberFormatting_NoSuchKey>", ctx.ResourceString(LocalizedStringCategory.NumberFormatting, "NoSuchKey"))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() ctx.ResourceString(LocalizedStringCategory.kReportsRuntimeException, "Any"))
    End Sub

    <Fact>
    Public Sub ProductInfoTextDependsOnEditionAndLicenceType()
        ' Only the repackaged Risk editions get a localized full name.
        Assert.Equal("Risk Enterprise", ProductInfo.FullProductName(Product.Risk, Language.English, ProductEdition.Enterprise))
        Assert.Equal(ProductInfo.ProductName(Product.Risk), ProductInfo.FullProductName(Product.Risk, Language.English, ProductEdition.Professional))
        ' A subscription licence has no name of its own and shows "Unknown License"; a trial
        ' watermark appends "Trial Version" to the product name.
        Assert.Equal("Unknown License", ProductInfo.LicenseTypeName(ProductLicenseType.Subscription, Language.English))
        Assert.Equal("Evolver Trial Version", ProductInfo.StandardWatermark(Product.Evolver, ProductLicenseType.Trial, Nothing, Language.English))
    End Sub

    <Fact>
    Public Sub ProductVersionDefaultMemberIncludesTheBuildOnRequest()
        Dim v As New ProductVersion("8.6.1", 42)
        ' Indexing the version with True appends the build number 42 after the three-part version.
        Assert.Equal("8.6.1.42", v(True))
        Assert.Equal("8.6.1", v(False))
    End Sub
End Class
