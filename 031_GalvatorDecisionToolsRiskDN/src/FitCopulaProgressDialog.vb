' Shows a modal progress window for an interactive copula fit and closes it once the fit finishes
' or is canceled. A timer polls the fit definition's status and text, and both the Cancel button
' and the title-bar close forward a cancel request to it. Each status read and cancel request
' holds a lock on the fit definition. ShowWindow returns True unless the fit ended canceled.
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core

Friend Class FitCopulaProgressDialog

  Private m_FitDefinition As CopulaFitDefinition
  ''' <summary>
  ''' Set only by CloseWindow; stays False if the window closes any other way, so ShowWindow then
  ''' reports success.
  ''' </summary>
  Private m_Canceled As Boolean

  Public Sub New()

    InitializeComponent()

  End Sub

  Public Function ShowWindow(ByVal p_FitDefinition As CopulaFitDefinition) As Boolean

    m_FitDefinition = p_FitDefinition

    LocalizeWindow()
    UpdateWindow()
    ' While enabled, the timer also tells FormClosing that the fit is still running.
    Me.TimerProgressCheck.Enabled = True

    Root.AppContext.PrepareToDisplayModalForm(Me, Me.Container)
    Me.ShowDialog(ExcelUtil.ApplicationWin32Window(Root.ExcelApplication))
    Root.AppContext.ModalFormClosed(Me)

    m_FitDefinition = Nothing
    Call Me.Dispose()
    Return Not m_Canceled

  End Function

  Public Sub LocalizeWindow()

    '-------------------------------------------------------------------------
    ' Set up all static elements for the dialog
    '-------------------------------------------------------------------------

    Me.Text = GetResourceString("FitCopulaProgressDialog_WindowCaption")

    Me.ButtonCancel.Text = GetCommonString(CommonString.constButton_Cancel)

    Root.AppContext.ApplyRecommendedFontToFormControls(Me)

  End Sub

  Public Sub CloseWindow(ByVal p_Canceled As Boolean)
    ' Disabling the timer first stops further polling and lets a later FormClosing go through.
    Me.TimerProgressCheck.Enabled = False
    m_Canceled = p_Canceled
    ' Hiding ends the ShowDialog modal loop, which returns control to ShowWindow.
    Me.Hide()
  End Sub

  Public Sub UpdateWindow()

    SyncLock (m_FitDefinition)
      Dim l_Status As String = ""
      Select Case m_FitDefinition.PerformFitInteractively_GetStatus(l_Status)
        Case FittingStatus.Canceled
          CloseWindow(True)
        Case FittingStatus.Completed
          CloseWindow(False)
      End Select
      ' On the final tick, the status text is still written after CloseWindow.
      TextBoxStatus.Text = l_Status
    End SyncLock

  End Sub

  Private Sub TimerProgressCheck_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerProgressCheck.Tick
    UpdateWindow()
  End Sub

  ''' <summary>
  ''' Closing from the title bar while the fit runs is treated like Cancel: the request is passed
  ''' on and the dialog closes on a later tick, once the status reports Canceled.
  ''' </summary>
  Private Sub FitCopulaProgressDialog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    If e.CloseReason = CloseReason.UserClosing AndAlso Me.TimerProgressCheck.Enabled Then
      e.Cancel = True
      ButtonCancel_Click(sender, EventArgs.Empty)
    End If
  End Sub

  Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
    SyncLock (m_FitDefinition)
      m_FitDefinition.PerformFitInteractively_CanceledByUser()
    End SyncLock
  End Sub

End Class
