Imports System.Collections.Generic
Imports Galvator.DT.Core

''' <summary>
''' Builds an ordered list of steps from the library mode and request type, then moves through it
''' one step at a time. Dialogs share state only through m_Request.
''' </summary>
Friend Class ActWizardController
    Private m_Request As ActivationRequest
    Private m_WizardSteps As List(Of WizardDialogStep)

    'displays the activation wizard for the request and returns the wizard result code
    Public Shared Function Display(ByVal p_Request As ActivationRequest) As ActivationWizardReturnCode
        'write to log file
        Globals.g_DebugLog.WriteFramedText("ActivationWizard: " & p_Request.RequestType.ToString, True, True, False)

        ' A new controller is built per call, so the steps follow the current library mode and
        ' restricted mode setting.
        Dim l_Controller As New ActWizardController(p_Request)
        Dim rc As ActivationWizardReturnCode = l_Controller.ShowWizard

        'write to log file
        Globals.g_DebugLog.WriteText("Wizard RC = " & rc.ToString, False)

        Return rc
    End Function

    'standard constructor
    Public Sub New(p_Request As ActivationRequest)
        m_Request = p_Request

        'set up the various steps depending on the apps being processed
        m_WizardSteps = New List(Of WizardDialogStep)
        ' A library mode not listed here adds no leading steps and does not throw, leaving only
        ' the final activation steps.
        Select Case Globals.g_LibraryMode
            Case LibraryMode.ClientSoftware
                Select Case p_Request.RequestType
                    ' Deactivation and trial activation add no steps, so the wizard opens straight
                    ' on automatic activation.
                    Case ActivationRequestType.LicenseDeactivation
                    'no dialog steps needed
                    Case ActivationRequestType.LicenseCryptlexTrialActivation
                    Case ActivationRequestType.LicenseActivation
                        'license request, ID dialog
                        m_WizardSteps.Add(WizardDialogStep.IDDialog)
                    Case ActivationRequestType.LicenseRenewal
                        'license renewal
                        m_WizardSteps.Add(WizardDialogStep.RenewLicenseDialog)
                    Case ActivationRequestType.LicenseCryptlexTrialExtension
                        'trial extension - just the same as for renewals as long as the dialog knows what it is doing
                        m_WizardSteps.Add(WizardDialogStep.RenewLicenseDialog)
                    ' Unsupported request types throw here, before any dialog is shown.
                    Case Else
                        Throw New ArgumentOutOfRangeException("RequestType")
                End Select
            Case LibraryMode.ClientUninstaller
                Select Case p_Request.RequestType
                    Case ActivationRequestType.LicenseDeactivation
                    Case Else
                        Throw New ArgumentOutOfRangeException("RequestType")
                End Select
            Case LibraryMode.NetworkServer
                Select Case p_Request.RequestType
                    Case ActivationRequestType.LicenseDeactivation
                    Case ActivationRequestType.LicenseActivation
                        'license activation
                        If Globals.g_NetworkServer.ViewMode = ActivationViewMode.ActivationStandard Then
                            m_WizardSteps.Add(WizardDialogStep.IDDialog)
                        Else
                            ' Other view modes also ask for the user count, placed after the ID so
                            ' Previous returns to the ID page.
                            m_WizardSteps.AddRange({WizardDialogStep.IDDialog, WizardDialogStep.NumberOfUsersDialog})
                        End If
                    Case ActivationRequestType.LicenseRenewal
                        m_WizardSteps.Add(WizardDialogStep.RenewLicenseDialog)
                    Case Else
                        Throw New ArgumentOutOfRangeException("RequestType")
                End Select
        End Select

        'always add in the final steps - automatic and manual activation
        m_WizardSteps.Add(WizardDialogStep.AutomaticActivationDialog)
        ' Exactly one fallback step is added, so the list always ends with manual or restricted
        ' activation. A pending manual request starts at that last index, for example index 2 of
        ' ID, Automatic, Manual.
        If CryptlexLicenseUtilities.RestrictedModeEnabled() = True Then
            m_WizardSteps.Add(WizardDialogStep.RestrictedActivationDialog)
        Else
            m_WizardSteps.Add(WizardDialogStep.ManualActivationDialog)
        End If
    End Sub

    'pops up the activation template wizard
    Public Function ShowWizard() As ActivationWizardReturnCode

        'start at the last step if a manual request is pending
        Dim l_CurrentDialogIndex As Integer = If(m_Request.PendingManualRequest, m_WizardSteps.Count - 1, 0)

        ' The loop only ends when a dialog returns a code other than PreviousDialog or NextDialog.
        While True
            'display and process dialog -depending on app mode there can be one or two dialogs
            Dim l_RC As ActivationWizardReturnCode = ShowWizardDialogStep(m_WizardSteps(l_CurrentDialogIndex))
            Select Case l_RC
                Case ActivationWizardReturnCode.PreviousDialog
                    'go back one page
                    l_CurrentDialogIndex -= 1
                    ' Previous on the first step shows the same step again.
                    If l_CurrentDialogIndex < 0 Then
                        l_CurrentDialogIndex = 0
                    End If
                Case ActivationWizardReturnCode.NextDialog
                    'go to next page
                    l_CurrentDialogIndex += 1
                    ' Next on the last step shows it again rather than finishing, so the last
                    ' dialog must return another code to end the wizard.
                    If l_CurrentDialogIndex >= m_WizardSteps.Count Then
                        l_CurrentDialogIndex = m_WizardSteps.Count - 1
                    End If
                Case Else
                    'exit
                    Return l_RC
            End Select

        End While
    End Function

    'displays a single step of the wizard and returns the result code
    Private Function ShowWizardDialogStep(ByVal p_WizardStep As WizardDialogStep) As ActivationWizardReturnCode

        'write to log file
        Globals.g_DebugLog.WriteText("Displaying Activation Wizard Dialog: " & p_WizardStep.ToString, False)

        'create dialog
        Dim l_Dialog As IActWizardDialog = Nothing
        ' A new dialog is created each time a step is shown, so going back to a step rebuilds it
        ' from m_Request.
        Select Case p_WizardStep
            Case WizardDialogStep.RenewLicenseDialog
                l_Dialog = New ActWizardRenewDialog(m_Request)
            Case WizardDialogStep.IDDialog
                l_Dialog = New ActWizardIDDialog(m_Request)
            Case WizardDialogStep.NumberOfUsersDialog
                l_Dialog = New ActWizardNumUsersDialog(m_Request)
            Case WizardDialogStep.AutomaticActivationDialog
                l_Dialog = New ActWizardAutomaticDialog(m_Request)
            Case WizardDialogStep.ManualActivationDialog
                l_Dialog = New ActWizardManualDialog(m_Request)
            Case WizardDialogStep.RestrictedActivationDialog
                l_Dialog = New ActWizardRestrictedDialog(m_Request)
            Case Else
                Throw New ArgumentOutOfRangeException("WizardStep")
        End Select

        'display dialog
        Dim l_RC As ActivationWizardReturnCode = l_Dialog.Display

        Globals.g_DebugLog.WriteText(p_WizardStep.ToString & " --> RC = " & l_RC.ToString, False)

        ' Request state is logged after every step, including cancels.
        m_Request.WriteObjectStateToLog(p_WizardStep.ToString & " object state")

        Return l_RC
    End Function
End Class
