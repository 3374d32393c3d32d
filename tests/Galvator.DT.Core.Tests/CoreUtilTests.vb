Imports System.Globalization
Imports System.Threading

Public Class CoreUtilTests

    ' 0.07 scaled by 100 is 7 up to binary rounding, so its last digit is in the hundredths.
    <Fact>
    Public Sub FinalDigitOrderOfAPlainDecimal()
        Assert.Equal(-2, DoubleUtil.FinalDigitOrder(0.07))
        Assert.Equal(-3, DoubleUtil.FinalDigitOrder(0.125))
    End Sub

    ' Language names are English words, so they match whatever the user's culture.
    <Fact>
    Public Sub LanguageNamesMatchUnderTurkishCulture()
        Dim l_Old As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("tr-TR")
        Try
            Assert.Equal(Language.Chinese, Localization.LanguageFromName("Chinese"))
        Finally
            Thread.CurrentThread.CurrentCulture = l_Old
        End Try
    End Sub

End Class
