' Shows a stopped optimization's watcher window as a modal dialog, rebuilt from saved stopping
' information. The shared Display method builds the window and a controller over it. The
' controller writes the stopping options into the view, blocks on the modal display, then reads
' the user's choices back into that same options object.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Public Class OptWatcherStoppedController
    Inherits AddinModalDialogController

    Public Shared Sub Display(ByVal p_Context As Risk.Main.RiskContext,
                              ByVal p_Configuration As OptWatcherConfiguration,
                              ByVal p_StoppingInformation As OptWatcherStoppingInformation,
                              ByVal p_StoppingOptions As Main.OptStoppingOptions)

        Using l_Form As New OptWatcherWindow(p_Context,
                                             p_Configuration,
                                             p_StoppingInformation)
            Dim l_Controller As New OptWatcherStoppedController(p_Context,
                                                                l_Form)
            l_Controller.DisplayDialog(p_StoppingOptions)
        End Using
    End Sub

#Region "Controller implementation"

    Private WithEvents m_View As IOptWatcherWindowStopped

    Private Sub New(ByVal p_Context As Main.RiskContext,
                    ByVal p_Dialog As OptWatcherWindow)
        MyBase.New(p_Context, p_Dialog)
        m_View = p_Dialog
    End Sub

    Private Sub DisplayDialog(ByVal p_StoppingOptions As Main.OptStoppingOptions)
        m_View.SetDialogState(p_StoppingOptions)

        ' This call blocks until the dialog closes, so GetDialogState below reads the final state
        ' and the caller sees it in p_StoppingOptions.
        Context.DisplayModalDialog(Me, Nothing, Nothing)

        m_View.GetDialogState(p_StoppingOptions)
    End Sub

#End Region

End Class
