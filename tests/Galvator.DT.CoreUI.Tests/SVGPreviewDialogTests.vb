Imports DevExpress.XtraEditors

' The SVG previewer (a debugging command of the add-ins).
Public Class SVGPreviewDialogTests

    <Fact>
    Public Sub PreviewOpensOnTheLoadedImage()
        Dim ctx As New TestContext()
        ' The dialog is given Nothing as its second argument and still opens on its first combo
        ' entry, with an SVG image in both the picture edit and the DXButton32BaseDPI100 button.
        Using l_Preview As New SVGPreviewDialog(ctx, Nothing)
            Assert.Equal(0, Named(Of ComboBoxEdit)(l_Preview, "DXComboSVGs").SelectedIndex)
            Assert.NotNull(Named(Of PictureEdit)(l_Preview, "PictureEdit1").SvgImage)
            Assert.NotNull(Named(Of SimpleButton)(l_Preview, "DXButton32BaseDPI100").ImageOptions.SvgImage)
        End Using
    End Sub

End Class
