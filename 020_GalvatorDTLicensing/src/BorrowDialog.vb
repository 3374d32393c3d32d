Imports Galvator.DT.Core

''' <summary>
''' Modal dialog that borrows the licence and reports the outcome through BorrowStatus. Callers must
''' read BorrowStatus, not DialogResult: every outcome except Cancel closes with OK.
''' </summary>
Friend Class BorrowDialog
    Inherits CoreUI.GalvatorDialog

#Region "Public interface"
    ''' <summary>
    ''' Enumerates possible outcomes of calling <see cref="DisplayDialog"/>.
    ''' </summary>
    Public Enum BorrowResult
        ''' <summary>
        ''' The user canceled (pressed the <em>Cancel</em> button or equivalent)
        ''' before completing the dialog.  Nothing has changed about your product
        ''' license.
        ''' </summary>
        Cancel
        ''' <summary>
        ''' The license was successfully borrowed and can immediately be checked out.
        ''' You should check the license out and obey the licensing constraints that
        ''' were presented to the user as your licensing terms.
        ''' </summary>
        ''' <remarks>
        ''' This outcome implies that the license was successfully borrowed and the
        ''' license can still immediately be checked out at least once.
        ''' </remarks>
        Success
        ''' <summary>
        ''' The borrow operation failed.  However, the license expiration date was
        ''' not affected and so your product license is still good for at least one
        ''' immediate checkout.
        ''' </summary>
        FailedLicenseStillGood
        ''' <summary>
        ''' The borrow operation failed.  After the failure, your product license <em>CANNOT</em>
        ''' be checked out again.
        ''' </summary>
        ''' <remarks>
        ''' This situation arises when the license was correctly revoked.
        ''' In this case, you should not check out the license again.  Instead,
        ''' you should probably close the application immediately.
        ''' </remarks>
        FailedAndLicenseDied
        ''' <summary>
        ''' The borrow operation succeeded.  However, even though the license was
        ''' properly borrowed, the license expiration date has been affected so that
        ''' the product license <em>CANNOT</em> be checked out.
        ''' </summary>
        ''' <remarks>
        ''' This outcome does not optimally arise from a valid application workflow,
        ''' because obviously if the borrowing was successful then the license could
        ''' also be checked out.
        ''' The recommendation is to handle this situation the same way as
        ''' <see cref="FailedAndLicenseDied"/>.  Since the license cannot be checked
        ''' out, you won't be able to access the controlled materials.
        ''' </remarks>
        SuccessAndLicenseDied
    End Enum

    ''' <summary>
    ''' Displays the borrow licenses dialog.
    ''' </summary>
    ''' <param name="p_ParentForm">The form calling the dialog.</param>
    ''' <param name="p_License">The currently-valid license object.</param>
    ''' <returns>
    ''' The outcome of the borrow operation.
    ''' </returns>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>
    ''' The license reflects the <em>CURRENT</em> state (prior to borrowing).
    ''' this is important because it may be the only way to successfully checkout
    ''' the license again after borrowing (if the borrowing operation failed and
    ''' control of the license was lost).
    ''' </item>
    ''' <item>
    ''' On exit, the caller should re-activate the license to reflect its current state
    ''' after borrowing.
    ''' </item>
    ''' </list>
    ''' </remarks>
    Public Shared Function DisplayDialog(p_ParentForm As Form, p_License As License) As BorrowResult
        g_DebugLog.WriteFramedText("BorrowDialog", True, True)
        Using l_Dialog = New BorrowDialog(p_License)
            ' Must run after the constructor, because the fields are configured there before they
            ' are written here.
            l_Dialog.SetInitialDialogState()

            ' Display the dialog and wait for it to exit.
            g_Context.DisplayModalDialog(l_Dialog, p_ParentForm)
            ' BorrowStatus is read after the modal call returns but before Using disposes the
            ' dialog.
            g_DebugLog.WriteText("BorrowResult = " & l_Dialog.BorrowStatus.ToString())
            Return l_Dialog.BorrowStatus
        End Using
    End Function
#End Region

    ''' <summary>
    ''' The constructor is private, so the dialog is only created through DisplayDialog, which also
    ''' sets the initial field values.
    ''' </summary>
    Private Sub New(p_License As License)
        MyBase.New(g_Context)
        InitializeComponent()
        m_License = p_License
        ' Stays Cancel unless OnOKClick completes, so closing the window by any other route also
        ' reports Cancel.
        m_BorrowStatus = BorrowResult.Cancel

        '=============================
        ' Configure controls
        '==============================
        PalTextDuration.Manager().ConfigureIntegerField(g_Context, DXCheckDuration, 1, Nothing)
        PalTextDate.Manager().ConfigureDateField(g_Context, DXCheckDate, Date.Today, False, Nothing, False, Nothing, Nothing)

        '=============================
        ' Configure resources
        '==============================
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelDescription1, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelDescription2, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupBorrowingPeriod, Nothing, Nothing, Nothing, Nothing, Nothing)

        Localizer.SetControlText(DXCheckDuration, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXCheckDate, Nothing, Nothing, Nothing, Nothing, Nothing)

        Localizer.AlternateButtonOKText(Nothing, Nothing, Nothing, Nothing)
    End Sub

    Private m_License As License
    Private m_BorrowStatus As BorrowResult

    ''' <summary>
    ''' Both fields get the same period so that switching between Duration and Date shows matching
    ''' values. For example, MaxBorrowDays 3 gives 3 days and Today + 3, while MaxBorrowDays 30
    ''' gives 7 days and Today + 7. With MaxBorrowDays 0 the date is Today.
    ''' </summary>
    Public Sub SetInitialDialogState()
        ' Restrict duration to one week in initial state
        ' If license only allows a few days, restrict duration to that
        Dim l_MaxBorrowDays As Integer = If(m_License.MaxBorrowDays < 7, m_License.MaxBorrowDays, 7)

        ' Initialize fields
        DXCheckDuration.Checked = True
        PalTextDuration.Manager().WriteIntegerToControl(l_MaxBorrowDays)
        PalTextDate.Manager().WriteDateToControl(Date.Today + TimeSpan.FromDays(l_MaxBorrowDays))
    End Sub

    Public ReadOnly Property BorrowStatus As BorrowResult
        Get
            Return m_BorrowStatus
        End Get
    End Property

    ''' <summary>
    ''' Handles display updating when check states change.
    ''' </summary>
    Private Sub UpdateDialog()
        ' Only the field for the checked radio button is shown. The two check edits share
        ' RadioGroupIndex 1, so checking one unchecks the other.
        PalTextDuration.Visible = DXCheckDuration.Checked
        PalTextDate.Visible = DXCheckDate.Checked
    End Sub

    ''' <summary>
    ''' Tests that the user input is valid (and displays an errors dialog).
    ''' </summary>
    ''' <returns><c>True</c> if valid, or <c>False</c> if invalid.</returns>
    ''' <remarks>Errors are reported to the user.</remarks>
    Private Function ValidateDialog() As Boolean
        '=============================
        ' Verify Duration or Date is in range
        '==============================
        If DXCheckDuration.Checked Then
            ' User wants to borrow a certain number of days
            If Not PalTextDuration.Manager().ValidateInteractive("", Nothing, Nothing, Nothing, Nothing, False) Then Return False
            ' ValidateInteractive must pass first. Only the administrator's upper limit is tested
            ' here.
            If PalTextDuration.Manager().ReadIntegerFromControl(Integer.MinValue) > m_License.MaxBorrowDays Then
                ' The duration is too long
                Dim l_Msg As String = Nothing
                ' A limit of 1 gets its own wording; larger limits name the limit in the message.
                If m_License.MaxBorrowDays > 1 Then
                    l_Msg = Localizer.Message("EnterDurationBetween1AndX", CStr(m_License.MaxBorrowDays), Nothing, Nothing)
                Else
                    l_Msg = Localizer.Message("EnterDurationOfExactlyOneDay", Nothing, Nothing, Nothing)
                End If
                ' The administrator note always follows on a new line, for both duration and date
                ' errors.
                l_Msg += vbCrLf + Localizer.Message("BorrowingPeriodSetByAdministrator", Nothing, Nothing, Nothing)
                g_Context.DisplayFormError(Me, l_Msg, PalTextDuration, Nothing, Nothing, -1)
                Return False
            End If
        ElseIf DXCheckDate.Checked Then
            ' User wants to borrow until a certain date
            If Not PalTextDate.Manager().ValidateInteractive("", Nothing, Nothing, Nothing, Nothing, False) Then Return False
            ' Days are counted from midnight today. If the control holds a time of day, fractional
            ' days count: Today + 7 days 12:00 against a limit of 7 gives 7.5 and is rejected.
            ' Today itself gives 0 and passes.
            If (PalTextDate.Manager().ReadDateFromControl().Value - Date.Today).TotalDays > m_License.MaxBorrowDays Then
                ' Borrowing TOO LONG into the future.
                Dim l_Msg As String = Nothing
                If m_License.MaxBorrowDays = 1 Then
                    l_Msg = Localizer.Message("EnterDateNoMoreThanOneDayFromToday", Nothing, Nothing, Nothing)
                Else
                    l_Msg = Localizer.Message("EnterDateNoMoreThanXDaysFromToday", CStr(m_License.MaxBorrowDays), Nothing, Nothing)
                End If
                l_Msg += vbCrLf + Localizer.Message("BorrowingPeriodSetByAdministrator", Nothing, Nothing, Nothing)
                g_Context.DisplayFormError(Me, l_Msg, PalTextDate, Nothing, Nothing, -1)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Maps the back end's (status, can-still-check-out) pair onto four outcomes and shows the user
    ''' a message before returning. None with checkout gives Success. None without checkout gives
    ''' SuccessAndLicenseDied. An error status with checkout gives FailedLicenseStillGood. An error
    ''' status without checkout gives FailedAndLicenseDied.
    ''' </summary>
    Private Function PerformBorrow_Flexera() As BorrowResult

        '=============================
        ' Try to borrow the license
        '==============================
        Try
            ' Finally restores the cursor on every return and exception path.
            Cursor = Cursors.WaitCursor

            '=============================
            ' Acquire borrow expiration date from controls
            '==============================
            Dim l_BorrowUntilDate As Date
            ' A duration is counted from midnight today: 7 days gives Today + 7 at 00:00.
            If DXCheckDuration.Checked Then
                ' User wants to borrow a certain number of days
                l_BorrowUntilDate = Date.Today + TimeSpan.FromDays(PalTextDuration.Manager().ReadIntegerFromControl())
            Else
                ' User wants to borrow until a certain date
                l_BorrowUntilDate = PalTextDate.Manager().ReadDateFromControl().Value
            End If

            Dim l_BorrowDate = New DateInfo(l_BorrowUntilDate)
            ' Both output values are preset so they have defined values before the call fills them
            ' in.
            Dim l_BorrowResult As PalFlexEx.BorrowActionStatus = PalFlexEx.BorrowActionStatus.None
            Dim l_CanStillCheckOut = False

            ' Try to borrow the license
            PalFlexEx.PFX8_BorrowConcurrentUserNetworkLicense(m_License.PalFlexInfo, l_BorrowDate, l_BorrowResult, l_CanStillCheckOut)

            ' None means the borrow raised no error.
            If l_BorrowResult = PalFlexEx.BorrowActionStatus.None Then

                ' Complete success, we are finished
                If l_CanStillCheckOut Then

                    ' Return success to the caller
                    g_Context.DisplayFormMessage(Me, Localizer.Message("LicenseWasSuccessfullyBorrowed"))
                    Return BorrowResult.Success
                Else

                    ' Return success and license died to the caller
                    g_Context.DisplayFormError(Me, Localizer.Message("SuccessfulBorrowButCantCheckOut", ProductInfo.ProductName(m_License.CallingProduct)))
                    Return BorrowResult.SuccessAndLicenseDied
                End If
            Else

                ' Failure, but license is intact and we still hold it.
                ' (Error - Borrow failed but we still hold the license.  It was revoked early.)
                If l_CanStillCheckOut Then

                    ' Return failure with the license still good to the caller
                    g_Context.DisplayFormError(Me, Localizer.Message("LicenseCouldNotBeBorrowed") + vbCrLf + LicenseUtilities.BorrowActionStatusText_Flexera(l_BorrowResult))
                    Return BorrowResult.FailedLicenseStillGood
                Else
                    ' Failure - Borrow failed and license is out of our hands.
                    ' (Error - Borrow failed and we lost the license.  It's gone now.)

                    ' Return failure and license died to the caller
                    g_Context.DisplayFormError(Me, Localizer.Message("LicenseCouldNotBeBorrowed") + vbCrLf +
                                               LicenseUtilities.BorrowActionStatusText_Flexera(l_BorrowResult) + vbCrLf +
                                               Localizer.Message("SessionMustEnd", ProductInfo.ProductName(m_License.CallingProduct)))

                    Return BorrowResult.FailedAndLicenseDied
                End If
            End If

        Catch ex As Exception
            ' The error message box is shown inside Catch, before Finally runs, so the cursor is
            ' reset here so the user doesn't see the wait cursor while reading the error.
            Cursor = Cursors.Default

            ' Account for the status the license object may have been left in after the failed library call.
            g_Context.DisplayFormError(Me, Localizer.Message("LicenseCouldNotBeBorrowed") + vbCrLf + ex.Message + vbCrLf + Localizer.Message("SessionMustEnd", ProductInfo.ProductName(m_License.CallingProduct)))
            ' After an exception the licence state is unknown, so the caller is told the licence
            ' is gone and the session must end.
            Return BorrowResult.FailedAndLicenseDied
        Finally
            ' Reset cursor.
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Mirrors PerformBorrow_Flexera step for step with the Cryptlex types. Keep the outcome
    ''' mapping and messages in both methods identical.
    ''' </summary>
    Private Function PerformBorrow_Cryptlex() As BorrowResult

        '=============================
        ' Try to borrow the license
        '==============================
        Try
            Cursor = Cursors.WaitCursor

            '=============================
            ' Acquire borrow expiration date from controls
            '==============================
            Dim l_BorrowUntilDate As Date
            If DXCheckDuration.Checked Then
                ' User wants to borrow a certain number of days
                l_BorrowUntilDate = Date.Today + TimeSpan.FromDays(PalTextDuration.Manager().ReadIntegerFromControl())
            Else
                ' User wants to borrow until a certain date
                l_BorrowUntilDate = PalTextDate.Manager().ReadDateFromControl().Value
            End If

            Dim l_BorrowDate = New DateInfo(l_BorrowUntilDate)
            Dim l_BorrowResult As PalCryptEx.BorrowActionStatus = PalCryptEx.BorrowActionStatus.None
            Dim l_CanStillCheckOut = False

            ' Try to borrow the license
            PalCryptEx.PCT8_BorrowConcurrentUserNetworkLicense(m_License.PalFlexInfo, l_BorrowDate, l_BorrowResult, l_CanStillCheckOut)

            ' None means the borrow raised no error; the mapping matches the Flexera version.
            If l_BorrowResult = PalCryptEx.BorrowActionStatus.None Then

                ' Complete success, we are finished
                If l_CanStillCheckOut Then

                    ' Return success to the caller
                    g_Context.DisplayFormMessage(Me, Localizer.Message("LicenseWasSuccessfullyBorrowed"))
                    Return BorrowResult.Success
                Else

                    ' Return success and license died to the caller
                    g_Context.DisplayFormError(Me, Localizer.Message("SuccessfulBorrowButCantCheckOut", ProductInfo.ProductName(m_License.CallingProduct)))
                    Return BorrowResult.SuccessAndLicenseDied
                End If
            Else

                ' Failure, but license is intact and we still hold it.
                ' (Error - Borrow failed but we still hold the license.  It was revoked early.)
                If l_CanStillCheckOut Then

                    ' Return failure with the license still good to the caller
                    g_Context.DisplayFormError(Me, Localizer.Message("LicenseCouldNotBeBorrowed") + vbCrLf + LicenseUtilities.BorrowActionStatusText_Cryptlex(l_BorrowResult))
                    Return BorrowResult.FailedLicenseStillGood
                Else
                    ' Failure - Borrow failed and license is out of our hands.
                    ' (Error - Borrow failed and we lost the license.  It's gone now.)

                    ' Return failure and license died to the caller
                    g_Context.DisplayFormError(Me, Localizer.Message("LicenseCouldNotBeBorrowed") + vbCrLf +
                                               LicenseUtilities.BorrowActionStatusText_Cryptlex(l_BorrowResult) + vbCrLf +
                                               Localizer.Message("SessionMustEnd", ProductInfo.ProductName(m_License.CallingProduct)))

                    Return BorrowResult.FailedAndLicenseDied
                End If
            End If

        Catch ex As Exception
            Cursor = Cursors.Default

            ' Account for the status the license object may have been left in after the failed library call.
            g_Context.DisplayFormError(Me, Localizer.Message("LicenseCouldNotBeBorrowed") + vbCrLf + ex.Message + vbCrLf + Localizer.Message("SessionMustEnd", ProductInfo.ProductName(m_License.CallingProduct)))
            Return BorrowResult.FailedAndLicenseDied
        Finally
            ' Reset cursor.
            Cursor = Cursors.Default
        End Try
    End Function
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        '=============================
        ' Verify user input
        '==============================
        If Not ValidateDialog() Then
            ' Validation failed, errors have been displayed to the user.
            ' Do not allow dialog to close.
            DialogResult = DialogResult.None
            ' DialogResult None keeps the modal dialog open; no borrow has been attempted.
            Return
        End If

        Dim l_Result As BorrowResult

        ' Any licence system other than Flexera goes to the Cryptlex path.
        If m_License.LicenseSystem = LicenseSystem.PalFlex Then
            l_Result = PerformBorrow_Flexera()
        Else
            l_Result = PerformBorrow_Cryptlex()
        End If

        ' Only this outcome keeps the dialog open so the user can retry. m_BorrowStatus is left
        ' unchanged, so a later Cancel still reports Cancel.
        If l_Result = BorrowResult.FailedLicenseStillGood Then

            ' The borrow operation failed but the license is still good.
            ' Give the user the opportunity to check out the license and try again.
            DialogResult = DialogResult.None
            Return
        End If

        '=============================
        ' Borrow completed, success or failure, no way to recover.
        ' Inform the caller how it went, allow it to proceed.
        '==============================
        m_BorrowStatus = l_Result
        ' Success and both "died" outcomes close the dialog, because the borrow has already taken
        ' effect and cannot be retried.
        DialogResult = DialogResult.OK
    End Sub
    Protected Overrides Sub OnCancelClick(sender As Object, e As EventArgs)
        '=============================
        ' User cancel always permitted
        '==============================
        m_BorrowStatus = BorrowResult.Cancel
        ' Also overwrites any earlier state, so cancelling after a retryable failure reports
        ' Cancel.
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Switching the radio fires CheckStateChanged on both check edits, so UpdateDialog runs twice;
    ''' it only sets visibility, so running it twice is harmless.
    ''' </summary>
    Private Sub DXCheckDuration_CheckStateChanged(sender As Object, e As EventArgs) Handles DXCheckDuration.CheckStateChanged
        UpdateDialog()
    End Sub

    Private Sub DXCheckDate_CheckStateChanged(sender As Object, e As EventArgs) Handles DXCheckDate.CheckStateChanged
        UpdateDialog()
    End Sub

End Class
