Imports System.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

' The plain context menu WinFormUtil gives text editors.
Public Class WinFormUtilTests

    <Fact>
    Public Sub ReopeningATextEditorsMenuKeepsOneSetOfItems()
        ' Both are disposed at the end; the bar manager is tied to the form so it can hand out the
        ' text edit's popup menu.
        Using l_Form As New Form(), l_Manager As New BarManager()
            l_Manager.Form = l_Form
            Dim l_Edit As New TextEdit()
            l_Form.Controls.Add(l_Edit)
            WinFormUtil.RemoveIconsFromTextEditContextMenu(l_Form, l_Manager)
            Dim l_Menu As PopupMenu = l_Manager.GetPopupContextMenu(l_Edit)
            ' Three show and hide cycles: if each opening added its items again, both the link and
            ' the item counts would pass six.
            For l_Opening As Integer = 1 To 3
                l_Menu.ShowPopup(Point.Empty)
                l_Menu.HidePopup()
            Next
            ' Undo, Cut, Copy, Paste, Delete and Select All.
            Assert.Equal(6, l_Menu.ItemLinks.Count)
            Assert.Equal(6, l_Manager.Items.Count)
        End Using
    End Sub

End Class
