' Shows a small topmost notice in the lower-right corner of the parent window. It slides in, stays
' for DISPLAY_DURATION milliseconds, then slides out and closes itself. DisplayForm configures,
' positions and animates the form, and the form's FormShown event starts a System.Timers timer
' whose Elapsed event leads to Form_FormClosedByTimer. Clicking the more-info label instead stops
' the timer, opens the full check-for-updates dialog and closes the notice.
Imports System.Timers
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class QuickInfoFormController

#Region "Constants and Enumerations"

    ''' <summary>
    ''' With 5000 ms the notice stays five seconds, and each slide takes 400 ms.
    ''' </summary>
    Private Const DISPLAY_DURATION As Integer = 5000
    Private Const ANIMATION_DURATION As Integer = 400

#End Region
#Region "Variables"

    Private WithEvents m_Form As QuickInfoForm
    Private ReadOnly m_Timer As New Timer

#End Region
#Region "Public Interface"

    Public Shared Sub Display()

        Dim Form As New QuickInfoForm
        Dim Controller As New QuickInfoFormController(Form)

        Call Controller.DisplayForm()

    End Sub

#End Region
#Region "Construction"

    Private Sub New(p_Form As QuickInfoForm)

        m_Form = p_Form

    End Sub

#End Region
#Region "Public Methods"

    Public Sub DisplayForm()

        g_DebugLog.WriteText("QuickInfoFormController::DisplayForm")

        ' Update the form state
        Call UpdateForm()

        ' Position the form
        Dim Position As New FormPosition(g_Configuration.ParentHwnd, m_Form, FormPosition.AnchorPoint.LowerRight)
        Call Position.ApplyToForm(m_Form)

        ' Set it to TopMost and display it
        Call WindowAPI.SetTopmost(m_Form.Handle, True)
        ' AnimateWindow with AW_ACTIVATE shows and activates the window during the slide, before
        ' DisplayModelessWindow calls Show.
        Call Form_AnimateForm(m_Form.Handle, AnimationDirection.OnScreen)

        ' The position was applied above, so none is passed here.
        Call g_Context.DisplayModelessWindow(m_Form, , Nothing)

    End Sub

#End Region
#Region "Private Methods"

    Private Sub UpdateForm()

        m_Form.ConfigureFormState()

    End Sub

#End Region
#Region "Event Handlers - Form"

    Private Sub Form_Shown() Handles m_Form.FormShown

        m_Timer.Interval = DISPLAY_DURATION
        m_Timer.Enabled = True
        m_Timer.Start()

        ' Elapsed is raised on a thread-pool thread, which is why Form_FormClosedByTimer marshals
        ' its work back to the form with BeginInvoke.
        AddHandler m_Timer.Elapsed, AddressOf Form_FormClosedByTimer

    End Sub

    Private Sub Form_MoreInfoLabelClicked(p_AllowPostpone As Boolean) Handles m_Form.MoreInfoLabelClicked

        g_DebugLog.WriteText("QuickInfoFormController::Form_MoreInfoLabelClicked")

        ' Deactivate the timer.
        If m_Timer.Enabled Then
            ' Stopping first keeps a later tick from trying to slide out a form that is already
            ' closed.
            m_Timer.Stop()
        End If

        ' Close the dialog.
        Call CheckForUpdatesDialogController.Display(p_AllowPostpone)
        Call Form_CloseAndDispose()

    End Sub

    Private Sub Form_AnimateForm(p_Handle As System.IntPtr, p_AnimationDirection As AnimationDirection) Handles m_Form.AnimateForm

        Select Case p_AnimationDirection
            Case AnimationDirection.OnScreen
                ' AW_HOR_NEGATIVE slides the window in from right to left, and the off-screen case
                ' reverses this with AW_HOR_POSITIVE and hides it. Any other direction throws.
                Call WindowAPI.AnimateWindow(p_Handle, ANIMATION_DURATION, WindowAPI.AnimateWindowFlags.AW_ACTIVATE Or WindowAPI.AnimateWindowFlags.AW_HOR_NEGATIVE Or WindowAPI.AnimateWindowFlags.AW_SLIDE)
            Case AnimationDirection.OffScreen
                Call WindowAPI.AnimateWindow(p_Handle, ANIMATION_DURATION, WindowAPI.AnimateWindowFlags.AW_HIDE Or WindowAPI.AnimateWindowFlags.AW_HOR_POSITIVE Or WindowAPI.AnimateWindowFlags.AW_SLIDE)
            Case Else
                Throw New ArgumentException("AnimationDirection")
        End Select

    End Sub

    Private Sub Form_FormActivated(p_Active As Boolean) Handles m_Form.FormActivated

        If p_Active Then
            StartupForm.DialogCount += 1
        Else
            StartupForm.DialogCount -= 1
        End If

    End Sub

    Private Sub Form_FormClosedByTimer() Handles m_Form.FormClosedByTimer

        g_DebugLog.WriteText("QuickInfoFormController::Form_FormClosedByTimer")

        ' Deactivate the timer.
        If m_Timer.Enabled Then
            ' The timer auto-resets by default, so without Stop it would raise Elapsed again every
            ' five seconds.
            m_Timer.Stop()
        End If

        ' Close the dialog.
        If Not m_Form.IsDisposed Then
            m_Form.BeginInvoke(Sub()
                                   Call Form_AnimateForm(m_Form.Handle, AnimationDirection.OffScreen)
                                   Call Form_CloseAndDispose()
                               End Sub)
        End If

    End Sub

    Private Sub Form_CloseAndDispose()

        g_DebugLog.WriteText("QuickInfoFormController::Form_CloseAndDispose")

        Call m_Form.Close()
        If Not m_Form.IsDisposed Then
            Call m_Form.Dispose()
        End If

    End Sub

#End Region

End Class
