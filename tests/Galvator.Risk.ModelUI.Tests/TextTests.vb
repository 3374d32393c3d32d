Imports System.Windows.Forms

''' <summary>The model dialogs show English text: a key the string table lacks would show as "&lt;key&gt;".</summary>
Public Class TextTests

    <Fact>
    Public Sub ModelDialogsShowNoRawKey()
        Dim l_Context = NewRiskContext()
        ' The context gets simulation settings before the array below builds every dialog at once.
        l_Context.SimulationSettings = New SimulationSettings(l_Context)
        Dim l_Dialogs As Form() = {New FunctionSwapOutDialog(l_Context), New DistributionArtistOptionsDialog(l_Context), New ColorCellsPreferencesDialog(l_Context),
            New SaveSimulationDataDialog(l_Context), New SensitivitySettingsDialog(l_Context, MainUI.ISensitivitySettingsDialog.DisplayMode.TornadoGraph)}
        Dim l_Raw As New List(Of String)
        For Each l_Dialog As Form In l_Dialogs
            Using l_Dialog
                l_Dialog.Show()
                ' DoEvents lets pending messages run, so text filled in after Show is in place
                ' before it is scanned.
                Application.DoEvents()
                ' Each raw key is prefixed with its dialog's name, so a failure shows which window
                ' displayed it.
                l_Raw.AddRange(RawKeys(l_Dialog).Select(Function(t) l_Dialog.Name & "." & t))
                l_Dialog.Close()
            End Using
        Next
        ' An empty list means no raw key was found in any of the five dialogs.
        Assert.Empty(l_Raw)
    End Sub

End Class
