''' <summary>The model window 003's ModelListDialogController opens. Its tables need a model scan, which needs the
''' XLL (no stand-in), so this covers what the window asks of the controller by itself.</summary>
Public Class ModelListDialogTests

    <Fact>
    Public Sub ModelListDialogAsksForTheTableOfEachTabAndForTheIssuesView()
        Using l_Dialog As New ModelListDialog(NewRiskContext())
            Dim l_Modes As New List(Of ModelListDialogDisplayMode)
            Dim l_Issues As New List(Of Boolean)
            AddHandler l_Dialog.DisplayModeChanged, Sub(m) l_Modes.Add(m)
            AddHandler l_Dialog.IssuesViewChanged, Sub(b) l_Issues.Add(b)
            l_Dialog.Show()
            ' The tab index is the display mode, so the pages must stand in the enum's order.
            For Each l_Index In {3, 2, 1, 0}
                l_Dialog.DXTabMain.SelectedTabPageIndex = l_Index
            Next
            Assert.Equal(New ModelListDialogDisplayMode() {ModelListDialogDisplayMode.StatisticFunctions, ModelListDialogDisplayMode.Correlations,
                          ModelListDialogDisplayMode.Outputs, ModelListDialogDisplayMode.Inputs}, l_Modes.ToArray())
            l_Dialog.DXCheckButtonIssuesView.Checked = True
            Assert.Equal(New Boolean() {True}, l_Issues.ToArray())
        End Using
    End Sub

End Class
