' Runs the modal what-if analysis status dialog for the given settings and model data. While it is
' open, the view can ask to edit settings. The dialog then closes for a while, the settings dialog
' runs, and if that is accepted the model data is recomputed and shown again. On OK the current
' model data is returned through p_ModelData. p_Settings is never reassigned here.
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Friend Class WhatIfAnalysisStatusDialogController
    Inherits DialogController

    Private m_ModelData As WhatIfAnalysisModelData
    Private m_Settings As WhatIfAnalysisSettings

    Private WithEvents m_View As IWhatIfAnalysisStatusDialog

    Public Shared Function Display(ByRef p_Settings As WhatIfAnalysisSettings, ByRef p_ModelData As WhatIfAnalysisModelData, Optional ByVal p_Parent As Form = Nothing) As Boolean

        Using s_DialogForm As ModelUI.WhatIfAnalysisStatusDialog = New ModelUI.WhatIfAnalysisStatusDialog(Globals.g_Context)

            Dim s_Controller As New WhatIfAnalysisStatusDialogController(s_DialogForm)
            Return s_Controller.DisplayDialog(p_Settings, p_ModelData, p_Parent)
        End Using
    End Function

    Private Sub New(p_Form As ModelUI.WhatIfAnalysisStatusDialog)

        MyBase.New(p_Form)

        m_View = p_Form
    End Sub

    Private Function DisplayDialog(ByRef p_Settings As WhatIfAnalysisSettings, ByRef p_ModelData As WhatIfAnalysisModelData, p_Parent As Form) As Boolean

        ' Kept in fields so the settings event handler can read and replace them while the modal
        ' dialog is running.
        Me.m_Settings = p_Settings

        Me.m_ModelData = p_ModelData

        Me.m_View.SetDialogState(p_Settings, p_ModelData)

        If Globals.g_Context.DisplayModalDialog(Me, p_Parent, Nothing) = DialogResult.OK Then

            ' Only on OK is recomputed model data handed back; on Cancel p_ModelData keeps the
            ' caller's value.
            p_ModelData = Me.m_ModelData

            Return True
        Else
            Return False
        End If

    End Function

    Private Sub DisplaySettingsDialog() Handles m_View.DisplaySettingsDialog

        CloseTemporarily(Sub()

                             Try
                                 ' Model data is recomputed only when this call returns True.
                                 If WhatIfAnalysisCommands.DisplaySettingsDialog(m_Settings, True) Then

                                     ' Set the new model data values:
                                     m_ModelData = WhatIfAnalysisCommands.AnalyzeStatusDlg_PutValues(m_Settings,
                                                                              WhatIfAnalysisCommands.RefreshLevel.AllWithNewAutoVarys)
                                     ' The view is refilled so it shows the recomputed values.
                                     m_View.SetDialogState(m_Settings, m_ModelData)
                                 End If
                             Catch exception As Exception
                                 Throw
                             End Try
                         End Sub)
    End Sub
End Class
