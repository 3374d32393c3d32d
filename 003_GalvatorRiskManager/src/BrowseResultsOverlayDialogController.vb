' Runs the dialog for choosing which simulated results to overlay on a graph, capped at a maximum
' number of curves. Display creates the view and controller and returns whether the user accepted.
' On acceptance, the view writes its selection back into the caller's list. When the view asks for
' model references, the handler queries the user and passes the chosen references back through the
' event's ByRef argument.
Imports System.Collections.Generic
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class BrowseResultsOverlayDialogController
    Inherits DialogController

    'Run the dialog
    Public Overloads Shared Function Display(p_ParentForm As Form, ByRef p_CurveSources As List(Of SimulatedResultReference), p_MaxNumCurves As Integer, p_InputsAllowed As Boolean, p_TheoInputsAllowed As Boolean) As Boolean
        Using view = New BrowseResultOverlaysDialog(g_Context, p_MaxNumCurves, p_InputsAllowed, p_TheoInputsAllowed)
            Dim controller As New BrowseResultsOverlayDialogController(view)
            Return controller.DisplayDialog(p_ParentForm, p_CurveSources)
        End Using
    End Function
    Private WithEvents m_View As IBrowseResultsGraphOverlayDialog
    Private Sub New(p_Dialog As BrowseResultOverlaysDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    ''' <summary>
    ''' Show the dialog
    ''' </summary>
    ''' <returns>True if the dialog was accepted and the list of results to overlay was updated</returns>
    Private Function DisplayDialog(p_ParentForm As Form, ByRef p_CurveSources As List(Of SimulatedResultReference)) As Boolean
        ' The view starts from the caller's current list.
        m_View.SetDialogState(p_CurveSources)

        Dim result As DialogResult
        result = g_Context.DisplayModalDialog(Me, p_ParentForm, Nothing)
        If result = DialogResult.OK Then
            ' Only an OK result updates the list; any other result leaves it as passed in.
            m_View.GetDialogState(p_CurveSources)
            Return True
        Else
            Return False
        End If
    End Function


    Private Sub QueryModelReference(p_Type As SimulatedResultReferenceType, ByRef p_References As List(Of SimulatedResultReference)) Handles m_View.QueryModelReferences
        ' The query result replaces whatever list the view passed in.
        p_References = ModelSelection.QueryUserForModelReferences(p_Type, Nothing, "", 1, 100, -1, False)
    End Sub
End Class
