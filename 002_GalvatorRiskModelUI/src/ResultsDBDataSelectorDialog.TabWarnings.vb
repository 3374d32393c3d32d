Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Partial Public Class ResultsDBDataSelectorDialog

    ''' <summary>
    ''' Shows the note of a display mode's fields (for example why some results are missing) as the warning
    ''' tooltip of that mode's tab page; a mode without a note shows none.
    ''' </summary>
    Private Sub UpdateTabWarnings(p_Tabs As PalTabControl, p_DisplayMode As ResultsSummaryWindowDisplayMode)
        Dim l_Page = p_Tabs.TabPages(CInt(p_DisplayMode))
        Dim l_Note As String = DialogConfiguration.GetFieldsByDisplayMode(p_DisplayMode)?.Note
        p_Tabs.WarningTooltips(l_Page).Enabled = Not String.IsNullOrEmpty(l_Note)
        p_Tabs.WarningTooltips(l_Page).Text = l_Note
    End Sub

End Class
