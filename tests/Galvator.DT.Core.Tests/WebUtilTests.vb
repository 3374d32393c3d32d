Public Class WebUtilTests

    ' Every place has its address, well formed once a caller fills in product and version, except those the code holds
    ' no address for, which are refused.
    <Fact>
    Public Sub EveryPlaceButThoseWithoutAnAddressResolves()
        Dim l_Refused = {GalvatorHTTP.Base, GalvatorHTTP.OL8GettingStartedGuide, GalvatorHTTP.Store}
        For Each p As GalvatorHTTP In [Enum].GetValues(GetType(GalvatorHTTP))
            If l_Refused.Contains(p) Then
                Assert.Throws(Of ArgumentOutOfRangeException)(Function() WebUtil.GetHTTP(p))
            Else
                Assert.True(Uri.IsWellFormedUriString(String.Format(WebUtil.GetHTTP(p), "risk", 8), UriKind.Absolute), p.ToString())
            End If
        Next
    End Sub

    ' Help addresses lie under the production or test help system in the language's folder; a licensing address asks
    ' for the language only when it is not English.
    <Fact>
    Public Sub AddressesTakeTheHelpSystemAndTheLanguage()
        Assert.Equal(WebUtil.HELP_SYSTEM_ROOT_TEST & "de/Default.htm", WebUtil.GetHTTP(GalvatorHTTP.HelpLaunchPage, Language.German, True))
        Assert.Equal(WebUtil.HELP_SYSTEM_ROOT_PRODUCTION & "en/Guides/License-Installation-Guide.pdf", WebUtil.GetHTTP(GalvatorHTTP.HelpLicenseInstallationGuide))
        Assert.EndsWith("/UserActivation?lang=fr", WebUtil.GetHTTP(GalvatorHTTP.LicensingManualActivation, Language.French))
        Assert.EndsWith("/UserActivation", WebUtil.GetHTTP(GalvatorHTTP.LicensingManualActivation))
    End Sub

End Class
