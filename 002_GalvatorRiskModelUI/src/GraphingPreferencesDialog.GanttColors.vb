Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Partial Public Class GraphingPreferencesDialog

    ''' <summary>
    ''' The preferences SetDialogState is reading, for SetGanttColors.
    ''' </summary>
    Private m_GanttPreferences As GraphingPreferences

    ''' <summary>
    ''' Shows one Gantt colour: the automatic colour as default, the stored colour, and the stored
    ''' semi-transparency (so it must run after that setting has been read).
    ''' </summary>
    Private Sub SetGanttColors(ByVal p_Picker As PalColorPicker, ByVal p_Color As AutomaticGraphColor)
        p_Picker.DefaultColor = m_GanttPreferences.AutomaticColor(p_Color)
        p_Picker.Color = m_GanttPreferences.AutomaticColor(p_Color, False)
        p_Picker.SemitransparentDisplay = m_GanttPreferences.GanttSemiTransparentColors
    End Sub

End Class
