Imports System.Windows.Forms

Public Class ResultsDBExportDialogTests

    ' Browse beside the export's file location opens the save dialog for a results database (a file filter the
    ' file dialog refuses throws an ArgumentException instead).
    <Fact>
    Public Sub BrowseOpensTheSaveDialog()
        Using l_Dialog As New ResultsDBExportDialog(NewRiskContext())
            l_Dialog.Show()
            Dim l_Browse = CType(l_Dialog.Controls.Find("DXButtonBrowse", True).Single(), IButtonControl)
            Dim l_Shown As New List(Of String)
            Using l_Timer As New Timer With {.Interval = 200}
                AddHandler l_Timer.Tick, Sub()
                                             For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot l_Dialog).ToList()
                                                 l_Shown.Add(f.Text)
                                                 f.Close()
                                             Next
                                         End Sub
                l_Timer.Start()
                l_Browse.PerformClick()
            End Using
            Assert.Equal({"Export Simulation Results"}, l_Shown)
        End Using
    End Sub

End Class
