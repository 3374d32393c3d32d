Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI

''' <summary>
''' Provides access to the Report Placemend Options dialog box
''' </summary>
Friend Class ReportPlacementOptionsDialogController
  Inherits DialogController
  Private m_View As IReportPlacementOptionsDialog 'Interface exposed to the DialogController
  ''' <summary>
  ''' Public entry point for displaying the Report Placement Options dialog. 
  ''' </summary>
  Public Shared Function Display(ByRef p_Location As ReportPlacement, Optional ByVal p_MultipleReports As Boolean = False) As Boolean
    ' Using disposes the form when Display returns, even on an exception, so the controller must
    ' not be used after this block.
    Using View As New Galvator.Risk.ResultsUI.ReportPlacementOptionsDialog(g_Context, p_MultipleReports)
      Dim Controller As New ReportPlacementOptionsDialogController(View)
      ' True only when the user confirmed with OK; p_Location is then updated in place.
      Return Controller.DisplayDialog(p_Location)
    End Using
  End Function
  ''' <summary>
  ''' Private constructor used internally 
  ''' </summary>
  Private Sub New(ByVal p_Dialog As ResultsUI.ReportPlacementOptionsDialog)
    MyBase.New(p_Dialog)
    m_View = p_Dialog
  End Sub
  ''' <summary>
  ''' Displays the dialog modally. Called only by the public entry point
  ''' </summary>
  Private Function DisplayDialog(ByRef p_Location As ReportPlacement) As Boolean
    ' Seeding from the caller's placement means a Cancel leaves p_Location exactly as passed in.
    m_View.SetDialogState(p_Location)
    If g_Context.DisplayModalDialog(Me) = DialogResult.OK Then
      ' The edited state is written back through the ByRef parameter only on OK.
      m_View.GetDialogState(p_Location)
      Return True
    Else
      Return False
    End If
  End Function
End Class
