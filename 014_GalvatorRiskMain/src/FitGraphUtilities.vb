' Provides two stateless shared helpers for fitted-distribution graphs: one joins the display
' functions of up to three fit results into a multi-line description, and the other assigns
' automatic colors, taking the first two curves' colors from graphing preferences and the rest
' from each curve's own recommendation.
Imports System.Collections.Generic
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

''' <summary>Methods used by both SinglePDFGraphManager and SinglePDFManyFitsGraphManager.</summary>
Public Class FitGraphUtilities

    Public Shared Function FitGraphAutomaticDescription(ByVal p_FitResults As IEnumerable(Of FitResult)) As String
        Dim autoDescription As String = ""
        Dim countResults As Integer = 0
        For Each result As FitResult In p_FitResults
            autoDescription &= result.DisplayFunction & ControlChars.CrLf
            countResults += 1
            ' Four or more results give an empty string rather than a partial list. After the
            ' fourth item countResults is 4, so the function returns at once.
            If countResults > 3 Then Return ""
        Next
        ' Drops the separator left after the last line, so two results give the first display
        ' function, a CrLf, then the second.
        autoDescription = StringUtil.RemoveTrailingString(autoDescription, ControlChars.CrLf)
        Return autoDescription
    End Function

    Public Shared Sub ConfigureAutomaticColors(ByVal p_Context As RiskContext, ByVal p_Graph As Graph, ByVal p_ApplyUserPreferences As Boolean)
        ' Curves 0 and 1 are indexed directly, so the graph is expected to hold at least two
        ' curves.
        p_Graph.Curves(0).AutomaticColor = p_Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistSimulatedInput, Not p_ApplyUserPreferences)
        p_Graph.Curves(1).AutomaticColor = p_Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistSimulatedOutput, Not p_ApplyUserPreferences)
        ' Runs no iterations when the graph has exactly two curves.
        For i As Integer = 2 To p_Graph.Curves.Count - 1
            p_Graph.Curves(i).AutomaticColor = p_Graph.Curves(i).RecommendedAutomaticColor
        Next
    End Sub

End Class
