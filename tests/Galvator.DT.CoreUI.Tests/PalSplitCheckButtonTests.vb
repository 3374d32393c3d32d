Imports System.Drawing
Imports DevExpress.XtraEditors

' The drop-down toggle button: its checked state shows as a light blue fill behind the image.
Public Class PalSplitCheckButtonTests

    <Fact>
    Public Sub ClickingTheButtonPartTogglesTheFill()
        Using l_Form As New Form()
            Dim l_Button As New PalSplitCheckButton()
            l_Form.Controls.Add(l_Button)
            l_Button.Image = New Bitmap(8, 8)
            Dim l_Checked As Boolean? = Nothing
            AddHandler l_Button.CheckedChanged, Sub() l_Checked = l_Button.Checked
            l_Form.Show()
            Application.DoEvents()
            Dim l_DDButton = Named(Of DropDownButton)(l_Button, "DDButton")
            ' The pointer rests on the button's body, away from its arrow.
            Cursor.Position = l_DDButton.PointToScreen(New Point(4, l_DDButton.Height \ 2))
            l_DDButton.PerformClick()
            Assert.Equal(True, l_Checked)
            Assert.Equal(Color.FromArgb(161, 208, 247).ToArgb(), CType(l_DDButton.ImageOptions.Image, Bitmap).GetPixel(0, 0).ToArgb())
            l_DDButton.PerformClick()
            Assert.Equal(False, l_Checked)
            Assert.Equal(0, CType(l_DDButton.ImageOptions.Image, Bitmap).GetPixel(0, 0).A)
        End Using
    End Sub

End Class
