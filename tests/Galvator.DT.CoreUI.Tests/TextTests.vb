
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

    ' The table settings dialog (a results table's Customize command): its caption, controls and grid column headers;
    ' and the messages a field's validation gives for an empty entry, one below its minimum, one above its maximum and a
    ' date not after the field it must follow. None is a raw key or a text that only repeats its key.
    <Fact>
    Public Sub TableSettingsHeadersAndValidationMessagesAreEnglish()
        Dim ctx As New TestContext()
        Dim l_Fields As New PalFieldInfoCollection("Statistics", "Statistics")
        l_Fields.Add(New PalFieldInfo("Mean") With {.Caption = "Mean"})
        Dim l_Raw As New List(Of String)
        Using l_Dialog As New TableSettingsDialog(ctx)
            l_Dialog.SetDialogState(l_Fields)
            l_Dialog.Show()
            Application.DoEvents()
            Dim l_View = CType(Named(Of DevExpress.XtraGrid.GridControl)(l_Dialog, "DXTableSettings").MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            l_Raw.AddRange(RawKeys(l_Dialog))
            l_Raw.AddRange(l_View.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Select(Function(c) c.Caption).Where(AddressOf ShowsKey))
            l_Dialog.Close()
        End Using
        Assert.Empty(l_Raw)
        Dim l_Error As String = ""
        Dim l_Iterations As New DisplayTextManager()
        l_Iterations.ConfigureDoubleField(ctx, "Iterations", TextManagerPercentSupport.DisallowPercent, 1.0, 100.0)
        Assert.False(l_Iterations.Validate("", l_Error, ""))
        Assert.Equal("Iterations must not be empty.", l_Error)
        Assert.False(l_Iterations.Validate("", l_Error, "0"))
        Assert.Equal("Iterations must not be less than 1.", l_Error)
        Assert.False(l_Iterations.Validate("", l_Error, "200"))
        Assert.Equal("Iterations must not be greater than 100.", l_Error)
        Dim l_Start As New DisplayTextManager()
        l_Start.ConfigureDateField(ctx, "Start Date")
        Dim l_End As New DisplayTextManager()
        l_End.ConfigureDateField(ctx, "End Date", l_Start, True)
        Assert.False(l_End.Validate("", l_Error, "1/1/2020", p_MinimumFieldText:="1/1/2020"))
        Assert.Equal("End Date must be after Start Date.", l_Error)
    End Sub

End Class
