Imports DevExpress.XtraTab

' The header painter of PalTabControl.
Public Class PalSkinTabPainterTests

    <Fact>
    Public Sub MinimumWidthCountsEveryVisiblePageAfterAHiddenOne()
        Using l_Form As New Form() With {.Width = 800, .Height = 300}
            Dim l_Tabs As New PalTabControl() With {.Dock = DockStyle.Fill, .HeaderText = "x"}
            l_Form.Controls.Add(l_Tabs)
            l_Tabs.TabPages.Add(New XtraTabPage("Hidden") With {.TabPageWidth = 100, .PageVisible = False})
            l_Tabs.TabPages.Add(New XtraTabPage("First") With {.TabPageWidth = 100})
            l_Tabs.TabPages.Add(New XtraTabPage("Second") With {.TabPageWidth = 100})
            l_Form.Show()
            l_Tabs.Refresh()
            ' The two visible headers are 100 wide each; the header text and margin come on top.
            Assert.InRange(l_Tabs.MinimumSize.Width, 200, 299)
        End Using
    End Sub

End Class
