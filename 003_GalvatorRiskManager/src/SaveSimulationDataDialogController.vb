' Lets the user edit how simulation data is stored, with an estimated file size passed to the view
' alongside the settings. Display returns True only on OK, after the view has written its values
' into the settings object, and then refreshes the Excel interface.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class SaveSimulationDataDialogController
    Inherits DialogController

    Private WithEvents m_View As ISaveSimulationDataDialog
    Public Overloads Shared Function Display(p_Settings As Risk.Main.SimulationDataStorageSettings, p_EstimatedFileSize As Long) As Boolean
        Using view = New SaveSimulationDataDialog(g_Context)
            Dim controller As New SaveSimulationDataDialogController(view)
            Dim result As Boolean = controller.DisplayDialog(p_Settings, p_EstimatedFileSize)
            If result Then
                g_ExcelInterface.Update(False, True, False)
            End If
            Return result
        End Using
    End Function
    Public Sub New(p_Dialog As SaveSimulationDataDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Private Function DisplayDialog(p_Settings As SimulationDataStorageSettings, p_EstimatedFileSize As Long) As Boolean
        ' The view receives both the settings and the estimated file size before the dialog opens.
        m_View.SetDialogState(p_Settings, p_EstimatedFileSize)
        Dim result As Boolean = g_Context.DisplayModalDialog(Me, Nothing, Nothing) = DialogResult.OK
        ' Non-OK results leave p_Settings as it was.
        If result Then m_View.GetDialogState(p_Settings)
        Return result
    End Function
End Class
