' Edits one input group of the advanced sensitivity analysis, shown modally over the form supplied
' by the caller. DisplayDialog treats a Nothing group as a request to add a new one, loads the
' group into the view, and writes the edits back on OK. On Cancel it sets the caller's reference
' to Nothing. Range selection requests from the view are passed to the base controller.
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.Risk.Reporting
Imports System.Windows.Forms

''' <summary>
''' Controller for the IAdvancedSensitivityInputDialog
''' </summary>
Friend Class AdvancedSensitivityInputDialogController
    Inherits DialogController

    Private WithEvents m_View As IAdvancedSensitivityInputDialog

    ''' <summary>
    ''' Private constructor - clients must call the static Display() method to create
    ''' and display a new instance.
    ''' </summary>
    Private Sub New(ByVal p_Dialog As AdvancedSensitivityInputDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    ''' <summary>
    ''' Creates a new instance of this controller and displays it modally.
    ''' </summary>
    Public Shared Sub Display(ByRef p_Settings As AdvSensitivityAnalysisSetup.InputGroup, ByVal p_ParentForm As Form)
        Using view As New AdvancedSensitivityInputDialog(g_Context)
            Dim controller As New AdvancedSensitivityInputDialogController(view)
            controller.DisplayDialog(p_Settings, p_ParentForm)
        End Using
    End Sub

    Private Sub DisplayDialog(ByRef p_Settings As AdvSensitivityAnalysisSetup.InputGroup, ByVal p_ParentForm As Form)
        If p_Settings Is Nothing Then
            ' Creating the group here means the view always receives an object, and on OK the
            ' caller's variable holds the new group.
            p_Settings = New AdvSensitivityAnalysisSetup.InputGroup(g_Context)
        End If
        m_View.SetDialogState(p_Settings)

        Select Case DirectCast(g_Context, AddinContext).DisplayModalDialog(Me, p_ParentForm, Nothing)
            Case DialogResult.OK
                m_View.GetDialogState(p_Settings)
            Case DialogResult.Cancel
                ' The caller's variable is cleared even when an existing group was passed in,
                ' because the reference is ByRef. The object itself is not updated through
                ' GetDialogState.
                p_Settings = Nothing
            Case Else
                Throw New ArgumentOutOfRangeException("IAdvancedSensitivityInputDialog returned value")
        End Select
    End Sub

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub
End Class
