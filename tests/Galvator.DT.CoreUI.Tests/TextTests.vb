
' The standard windows show English text: a key the string table lacks would show as "<key>".
Public Class TextTests

    <Fact>
    Public Sub AboutWelcomeAndSvgPreviewShowNoRawKey()
        Dim ctx As New TestContext()
        ctx.AttachLicense(New ReadOnlyLicense(ProductLicenseType.Trial))
        Dim l_Raw As New List(Of String)
        Dim about As New WindowProbe(Of AboutDialog)(Sub(f)
                                                         l_Raw.AddRange(RawKeys(f))
                                                         f.Close()
                                                     End Sub)
        Dim l_About As New AboutDialog(ctx)
        l_About.DisplayDialog()
        about.Check()
        Dim welcome As New WindowProbe(Of WelcomeScreen)(Sub(f)
                                                             l_Raw.AddRange(RawKeys(f))
                                                             f.Close()
                                                         End Sub)
        ctx.DisplayModalDialog(New WelcomeScreen(ctx))
        welcome.Check()
        ' The SVG previewer (a debugging command of the add-ins) reads its image collection from its .resx.
        Using l_Preview As New SVGPreviewDialog(ctx, Nothing)
            l_Raw.AddRange(RawKeys(l_Preview))
        End Using
        Assert.Empty(l_Raw)
    End Sub

End Class
