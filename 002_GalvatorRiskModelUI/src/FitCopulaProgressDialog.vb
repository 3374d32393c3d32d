' Shows the progress of an interactive copula fit that runs elsewhere, polling its status on a
' timer. Every status read and cancel notice locks the shared fit definition, so the dialog never
' reads it while it is being updated. When the status turns Canceled or Completed, the window
' stops polling, records which in Canceled, and hides itself. The Cancel button and closing from
' the title bar both report a user cancel to the fit.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.Native
Imports Galvator.DT.CoreUI
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel

Public Class FitCopulaProgressDialog
    Inherits GalvatorDialog
    Implements IFitCopulaProgressDialog
    ''' <summary>
    ''' Shared with the fitting process and used as the lock object, so it must not be Nothing.
    ''' </summary>
    Private m_FitDefinition As CopulaFitDefinition

    Public Sub New(p_RiskContext As RiskContext, p_FitDefinition As CopulaFitDefinition)
        MyBase.New(p_RiskContext)
        InitializeComponent()

        Me.HelpButtonVisible = False
        Me.OKButtonVisible = False
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Me.DXLabelProgressText.Text = ""

        m_FitDefinition = p_FitDefinition
        Me.UpdateWindow()

        ' Polling starts only after the first direct status read has filled the label and bar.
        Me.TimerProgressCheck.Enabled = True
    End Sub

    Public Sub CloseWindow(p_Canceled As Boolean) Implements IFitCopulaProgressDialog.CloseWindow
        ' The disabled timer also marks the fit as finished, so a later FormClosing sends no
        ' cancel.
        Me.TimerProgressCheck.Enabled = False
        Me.Canceled = p_Canceled
        ' Hidden rather than closed, so the caller can still read Canceled.
        Me.Hide()
    End Sub

    Public Sub UpdateWindow() Implements IFitCopulaProgressDialog.UpdateWindow
        SyncLock m_FitDefinition 'lock so that we dont fetch data at the same time as the fitting process is updating it.
            Dim l_ProgressText As String = ""
            Dim l_PercentComplete As Double = Double.NaN

            'the next few lines assume the progress text actually states the exact fit being evaluated.
            Select Case m_FitDefinition.PerformFitInteractively_GetStatus(l_ProgressText, l_PercentComplete)
                Case FittingStatus.Canceled
                    Me.CloseWindow(True)
                Case FittingStatus.Completed
                    Me.CloseWindow(False)
            End Select

            Me.DXLabelProgressText.Text = l_ProgressText

            If Not Double.IsNaN(l_PercentComplete) Then
                ' For example, 0.374 gives 37 and 1.2 gives 120, clamped to 100, while NaN leaves
                ' the bar where it was.
                Dim l_PercentCompleteInt As Integer = CInt(l_PercentComplete * 100.0)
                If l_PercentCompleteInt < 0 Then
                    l_PercentCompleteInt = 0
                End If

                If l_PercentCompleteInt > 100 Then
                    l_PercentCompleteInt = 100
                End If

                Me.DXProgressMain.Position = l_PercentCompleteInt
            End If
        End SyncLock
    End Sub

    Private Sub TimerProgressCheck_Tick(sender As System.Object, e As System.EventArgs) Handles TimerProgressCheck.Tick
        Me.UpdateWindow()
    End Sub

    Protected Overrides Sub OnCancelClick(sender As Object, e As System.EventArgs)
        SyncLock m_FitDefinition
            ' Both calls run under the lock, so the fit cannot post a status update between them.
            MyBase.OnCancelClick(sender, e)

            m_FitDefinition.PerformFitInteractively_CanceledByUser()
        End SyncLock
    End Sub

    Private Sub FitCopulaProgressDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing from the title bar while the fit runs cancels the fit, as the Cancel button does.
        If e.CloseReason = CloseReason.UserClosing AndAlso Me.TimerProgressCheck.Enabled Then
            SyncLock m_FitDefinition
                m_FitDefinition.PerformFitInteractively_CanceledByUser()
            End SyncLock
        End If
    End Sub

    Public Property Canceled As Boolean Implements IFitCopulaProgressDialog.Canceled

End Class
