Imports System.Text.RegularExpressions

''' <summary>The dialogs as the ribbon opens them show English text, not the raw keys of strings missing from the resources.</summary>
Public Class TextTests
    Inherits StartedAddin

    ' A missing string reads as its key in angle brackets.
    Private Shared ReadOnly s_RawKey As New Regex("<[\w\.]+>")

    ' The caption, every control's text and the grids' column headers.
    Private Shared Sub AddTexts(p_Control As Control, p_Texts As List(Of String))
        p_Texts.Add(p_Control.Text)
        If TypeOf p_Control Is DataGridView Then p_Texts.AddRange(CType(p_Control, DataGridView).Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText))
        For Each l_Child As Control In p_Control.Controls
            AddTexts(l_Child, p_Texts)
        Next
    End Sub

    <Fact>
    Public Sub ModelSettingsAndPreferencesDialogsShowNoRawKeys()
        Started()
        CommandTests.StoredModel()
        Dim l_Texts As New List(Of String)
        For Each l_Command In {"EvolverCommand_Model", "EvolverCommand_Settings", "EvolverCommand_GeneralPreferences"}
            Assert.Empty(Answering(l_Command, Sub(f) AddTexts(f, l_Texts)))
        Next
        Assert.Contains("Evolver - Optimization Settings", l_Texts)
        Assert.Empty(l_Texts.Where(Function(t) s_RawKey.IsMatch(t)))
    End Sub

End Class
