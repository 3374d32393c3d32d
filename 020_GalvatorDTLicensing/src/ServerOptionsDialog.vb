' Edits the shared g_NetworkServer settings in a modal dialog that shows one of two layouts,
' chosen by the server's ViewMode. ServerViewMode.Flexera shows port and borrowing options;
' ServerViewMode.Cryptlex shows a port, an API key and borrowing options. DisplayDialog loads the
' server into the controls with SetDialogState and refreshes visibility and enabling with
' UpdateDialog. It writes the values back with GetDialogState only after OnOKClick has passed
' ValidateDialog and the dialog has returned OK. Each view mode has its own Set, Get and Validate
' method, picked by a Select Case on ViewMode, and the m_PreventEvents flag stops the
' CheckStateChanged handlers from calling UpdateDialog while code itself is changing checkboxes.
Option Strict On
Option Explicit On
Option Infer Off
Imports Galvator.DT.CoreUI


''' <summary>
''' The dialog keeps no copy of the server settings apart from the control values; every read and
''' write goes through the passed NetworkServer or the shared g_NetworkServer.
''' </summary>
Friend Class ServerOptionsDialog
    Inherits CoreUI.GalvatorDialog

#Region "Fields"

    ''' <summary>
    ''' True while SetDialogState_Flexera, SetDialogState_Cryptlex or UpdateDialog is changing
    ''' controls, so the CheckStateChanged handlers skip UpdateDialog; each of those methods resets
    ''' it to False at its end.
    ''' </summary>
    Private m_PreventEvents As Boolean

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New(CType(g_Context, WinFormsProductContext))

        InitializeComponent()

        With Localizer
            .SetWindowCaption(Nothing)

            .SetControlText(DXLabelServerName)
            .SetControlText(PalGroupLmgrdPort)
            .SetControlText(DXCheckDynamicLmgrdPort)
            .SetControlText(DXCheckSpecificLmgrdPort)
            .SetControlText(PalGroupVDPort)
            .SetControlText(DXCheckDynamicVDPort)
            .SetControlText(DXCheckSpecificVDPort)

            .SetControlText(PalGroupBorrowing)
            .SetControlText(DXCheckBorrowingNotAllowed)

            .SetControlText(PalGroupCryptlexCommunication)
            .SetControlText(DXLabelCryptlexPort)
            .SetControlText(DXLabelCryptlexAPIKey)
            
            .SetControlText(PalGroupBorrowingCryptlex)
            .SetControlText(DXCheckBorrowingNotAllowedCryptlex)
            .SetControlText(DXCheckBorrowingAllowedCryptlex)
            
            .SetControlText(PalTLPLabelConcurrentBorrowingLimitCryptlex)
            .SetControlText(PalTLPLabelMaxBorrowingPeriodCryptlex)
        End With

        ' Port fields are configured for 1 to 65535 and the day-count fields for 1 to 366; the
        ' ValidateInteractive calls in the ValidateDialog methods check these fields before their
        ' values are read.
        With PalTextSpecificLmgrdPort.Manager()
            .ConfigureIntegerField(CType(g_Context, WinFormsProductContext), DXCheckSpecificLmgrdPort,
                                   1,
                                   65535)
        End With

        With PalTextSpecificVDPort.Manager()
            .ConfigureIntegerField(CType(g_Context, WinFormsProductContext), DXCheckSpecificVDPort,
                                   1,
                                   65535)
        End With

        With PalTextMaxBorrowingPeriod.Manager()
            .ConfigureIntegerField(CType(g_Context, WinFormsProductContext), Localizer.ValidationName(PalTextMaxBorrowingPeriod),
                                   1,
                                   366)
        End With

        With PalTextCryptlexPort.Manager()
            .ConfigureIntegerField(CType(g_Context, WinFormsProductContext), PalTextCryptlexPort,
                                   1,
                                   65535)
        End With

        ' The concurrent borrowing limit gets 1 as its lower bound and Nothing as its upper bound,
        ' while the stored value uses 0 for borrowing not allowed and -1 for not specified.
        With PalComboConcurrentBorrowingLimitCryptlex.Manager()
            .ConfigureIntegerField(CType(g_Context, WinFormsProductContext), PalTLPLabelConcurrentBorrowingLimitCryptlex,
                                   1,
                                   Nothing)
        End With
        ' This item becomes index 0 of the combo; SetDialogState_Cryptlex, GetDialogState_Cryptlex
        ' and ValidateDialog_Cryptlex all treat index 0 as the not-specified choice, stored as -1.
        Localizer.AddComboBoxItem(PalComboConcurrentBorrowingLimitCryptlex, "NotSpecified")
        
        With PalTextMaxBorrowingPeriodCryptlex.Manager()
            .ConfigureIntegerField(CType(g_Context, WinFormsProductContext), Localizer.ValidationName(PalTextMaxBorrowingPeriodCryptlex),
                                   1,
                                   366)
        End With
        
    End Sub

    ''' <summary>
    ''' Any ViewMode other than the two handled loads nothing, which leaves the controls in their
    ''' designer state.
    ''' </summary>
    Private Sub SetDialogState(p_NetworkServer As NetworkServer)
        Select Case p_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                SetDialogState_Cryptlex(p_NetworkServer)
            Case ServerViewMode.Flexera
                SetDialogState_Flexera(p_NetworkServer)
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors SetDialogState for the write-back; with any other ViewMode nothing is written to the
    ''' server.
    ''' </summary>
    Private Sub GetDialogState(p_NetworkServer As NetworkServer)
        Select Case p_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                GetDialogState_Cryptlex(p_NetworkServer)
            Case ServerViewMode.Flexera
                GetDialogState_Flexera(p_NetworkServer)
        End Select
    End Sub

    ''' <summary>
    ''' A stored port or period of 0 means dynamic port or no borrowing; the text field still gets a
    ''' default then (27000 for ports, 14 days), so switching to the specific option shows a
    ''' filled-in value instead of an empty box.
    ''' </summary>
    Private Sub SetDialogState_Flexera(p_NetworkServer As NetworkServer)
        m_PreventEvents = True
        PalTextServerName.Text = p_NetworkServer.ServerName
        
        If p_NetworkServer.LmgrdPortNumber = 0 Then
            DXCheckDynamicLmgrdPort.Checked = True
            PalTextSpecificLmgrdPort.Manager().WriteIntegerToControl(27000)
        Else
            DXCheckSpecificLmgrdPort.Checked = True
            PalTextSpecificLmgrdPort.Manager().WriteIntegerToControl(p_NetworkServer.LmgrdPortNumber)
        End If

        If p_NetworkServer.VendorDaemonPortNumber = 0 Then
            DXCheckDynamicVDPort.Checked = True
            PalTextSpecificVDPort.Manager().WriteIntegerToControl(27000)
        Else
            DXCheckSpecificVDPort.Checked = True
            PalTextSpecificVDPort.Manager().WriteIntegerToControl(p_NetworkServer.VendorDaemonPortNumber)
        End If

        If p_NetworkServer.MaximumBorrowingPeriod = 0 Then
            DXCheckBorrowingNotAllowed.Checked = True
            PalTextMaxBorrowingPeriod.Manager().WriteIntegerToControl(14)
        Else
            DXCheckBorrowingAllowed.Checked = True
            PalTextMaxBorrowingPeriod.Manager().WriteIntegerToControl(p_NetworkServer.MaximumBorrowingPeriod)
        End If

        ' Shows the port groups and hides the other mode's groups; field visibility inside the
        ' groups is left to the UpdateDialog call that DisplayDialog makes next.
        PalGroupLmgrdPort.Visible = True
        PalGroupVDPort.Visible = True
        PalGroupCryptlexCommunication.Visible = False
        PalGroupBorrowingCryptlex.Visible = False
        
        m_PreventEvents = False
    End Sub

    ''' <summary>
    ''' The stored borrowing limit has three cases: 0 means borrowing not allowed, -1 means allowed
    ''' without a set limit (combo index 0), and any other value is written into the combo as a
    ''' number.
    ''' </summary>
    Private Sub SetDialogState_Cryptlex(p_NetworkServer As NetworkServer)
        m_PreventEvents = True

        PalTextServerName.Text = p_NetworkServer.ServerName

        PalTextCryptlexPort.Manager().WriteIntegerToControl(p_NetworkServer.CryptlexPortNumber)
        PalTextCryptlexAPIKey.Text = p_NetworkServer.CryptlexApiKey

        If p_NetworkServer.CryptlexAllowedOfflineFloatingClients = 0 Then
            DXCheckBorrowingNotAllowedCryptlex.Checked = True
            PalComboConcurrentBorrowingLimitCryptlex.SelectedIndex = 0
        Else
            DXCheckBorrowingAllowedCryptlex.Checked = True
            If p_NetworkServer.CryptlexAllowedOfflineFloatingClients = -1 then
                PalComboConcurrentBorrowingLimitCryptlex.SelectedIndex = 0 ' NotSpecified
            Else
                PalComboConcurrentBorrowingLimitCryptlex.Manager().WriteIntegerToControl(p_NetworkServer.CryptlexAllowedOfflineFloatingClients)
            End If
        End If
        ' Converts stored seconds to whole days with CInt, which rounds halves to even: 1209600
        ' seconds gives 14, 129600 seconds (1.5 days) gives 2, and 216000 seconds (2.5 days) also
        ' gives 2.
        PalTextMaxBorrowingPeriodCryptlex.Manager().WriteIntegerToControl(CInt(p_NetworkServer.CryptlexMaxOfflineLeaseDurationInSeconds / 86400.0))

        PalGroupLmgrdPort.Visible = False
        PalGroupVDPort.Visible = False
        PalGroupBorrowing.Visible = False

        PalGroupCryptlexCommunication.Visible = True

        m_PreventEvents = False
    End Sub
    
    ''' <summary>
    ''' Writes 0 for a dynamic port and for no borrowing, the same encoding SetDialogState_Flexera
    ''' reads; each number read here was checked by ValidateDialog_Flexera when its specific option
    ''' was checked.
    ''' </summary>
    Private Sub GetDialogState_Flexera(p_NetworkServer As NetworkServer)
        If DXCheckDynamicLmgrdPort.Checked Then
            p_NetworkServer.LmgrdPortNumber = 0
        Else
            p_NetworkServer.LmgrdPortNumber =
                PalTextSpecificLmgrdPort.Manager().ReadIntegerFromControl(Integer.MinValue)
        End If
        If DXCheckDynamicVDPort.Checked Then
            p_NetworkServer.VendorDaemonPortNumber = 0
        Else
            p_NetworkServer.VendorDaemonPortNumber =
                PalTextSpecificVDPort.Manager().ReadIntegerFromControl(Integer.MinValue)
        End If

        If DXCheckBorrowingNotAllowed.Checked Then
            p_NetworkServer.MaximumBorrowingPeriod = 0
        Else
            p_NetworkServer.MaximumBorrowingPeriod =
                PalTextMaxBorrowingPeriod.Manager().ReadIntegerFromControl(Integer.MinValue)
        End If
    End Sub

    ''' <summary>
    ''' Port and API key are always written; the borrowing limit becomes 0, -1 or the combo's
    ''' number, the reverse of SetDialogState_Cryptlex.
    ''' </summary>
    Private Sub GetDialogState_Cryptlex(p_NetworkServer As NetworkServer)
        p_NetworkServer.CryptlexPortNumber = PalTextCryptlexPort.Manager().ReadIntegerFromControl(Integer.MinValue)
        p_NetworkServer.CryptlexApiKey = PalTextCryptlexAPIKey.Text()

        If DXCheckBorrowingNotAllowedCryptlex.Checked Then
            p_NetworkServer.CryptlexAllowedOfflineFloatingClients = 0
        Else
            If PalComboConcurrentBorrowingLimitCryptlex.SelectedIndex=0 then
                p_NetworkServer.CryptlexAllowedOfflineFloatingClients = -1
            Else
                p_NetworkServer.CryptlexAllowedOfflineFloatingClients =
                    PalComboConcurrentBorrowingLimitCryptlex.Manager().ReadIntegerFromControl(0)
            End If
            ' Days turn back into seconds at 86400 per day, so 14 days gives 1209600; this runs
            ' only when borrowing is allowed, so with borrowing not allowed the stored lease
            ' duration keeps its previous value.
            p_NetworkServer.CryptlexMaxOfflineLeaseDurationInSeconds =
                PalTextMaxBorrowingPeriodCryptlex.Manager().ReadIntegerFromControl(Integer.MinValue) * 24*60*60
        End If
    End Sub

    ''' <summary>
    ''' Recomputes field visibility and enabling from the current check states, guarding with
    ''' m_PreventEvents in the same way as the Set methods.
    ''' </summary>
    Private Sub UpdateDialog()
        m_PreventEvents = True
        PalTextSpecificLmgrdPort.Visible = DXCheckSpecificLmgrdPort.Checked
        PalTextSpecificVDPort.Visible = DXCheckSpecificVDPort.Checked
        PalTextMaxBorrowingPeriod.Visible = DXCheckBorrowingAllowed.Checked
        ' The allowed checkbox gets the "WithMaxPeriod" text only while it is checked, and Nothing
        ' is passed once it is cleared.
        Localizer.SetControlText(DXCheckBorrowingAllowed, If(DXCheckBorrowingAllowed.Checked, "WithMaxPeriod", Nothing))
        ' Reads the mode from g_NetworkServer rather than from a parameter, which matches the
        ' dialog because DisplayDialog loads g_NetworkServer; in the other mode these controls are
        ' left as they are.
        If g_NetworkServer.ViewMode = ServerViewMode.Cryptlex Then
            Dim borrowingEnabled As Boolean = DXCheckBorrowingAllowedCryptlex.Checked
            PalTLPLabelConcurrentBorrowingLimitCryptlex.Enabled = borrowingEnabled
            PalTLPLabelMaxBorrowingPeriodCryptlex.Enabled = borrowingEnabled
            PalComboConcurrentBorrowingLimitCryptlex.Enabled = borrowingEnabled 
            PalTextMaxBorrowingPeriodCryptlex.Enabled = borrowingEnabled 
        End If

        m_PreventEvents = False
    End Sub

    ''' <summary>
    ''' Any ViewMode other than the two handled throws IndexOutOfRangeException, which then comes
    ''' out of OnOKClick.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Select Case g_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                Return ValidateDialog_Cryptlex()
            Case ServerViewMode.Flexera
                Return ValidateDialog_Flexera()
            Case Else
                Throw New IndexOutOfRangeException("viewMode")
        End Select
    End Function

    ''' <summary>
    ''' Each specific port is validated before it is read, and a dynamic port counts as 0 in the
    ''' checks below.
    ''' </summary>
    Private Function ValidateDialog_Flexera() AS Boolean        
        Dim portNumberLmgrd As Integer
        If DXCheckSpecificLmgrdPort.Checked Then
            If Not PalTextSpecificLmgrdPort.Manager().ValidateInteractive() Then
                Return False
            End If
            portNumberLmgrd = PalTextSpecificLmgrdPort.Manager().ReadIntegerFromControl(Integer.MinValue)
        Else
            portNumberLmgrd = 0
        End If

        Dim portNumberVD As Integer
        If DXCheckSpecificVDPort.Checked Then
            If Not PalTextSpecificVDPort.Manager().ValidateInteractive() Then
                Return False
            End If
            portNumberVD = PalTextSpecificVDPort.Manager().ReadIntegerFromControl(Integer.MinValue)
        Else
            portNumberVD = 0
        End If

        ' Rejects two equal specific ports: 27000 and 27000 fail, while two dynamic ports (0 and
        ' 0) pass because the second test is false; since the ports are equal, a non-zero Lmgrd
        ' port implies a non-zero VD port.
        If portNumberLmgrd = portNumberVD And portNumberLmgrd <> 0 Then
            g_Context.DisplayFormError(Me, Localizer.Message("DifferentPortNumbersRequired"))
            Return False
        End If

        If DXCheckBorrowingAllowed.Checked Then
            If Not PalTextMaxBorrowingPeriod.Manager().ValidateInteractive() Then
                Return False
            End If
        End If

        ' Compares the new ports with the values still stored in g_NetworkServer, which
        ' GetDialogState has not changed yet; an Lmgrd change always asks for confirmation, and a
        ' VD change asks only while the service is running.
        Dim changesWillClientsBeImpacted As Boolean = portNumberLmgrd <> g_NetworkServer.LmgrdPortNumber
        Dim changesWillVDClientsBeImpacted As Boolean = portNumberVD <> g_NetworkServer.VendorDaemonPortNumber
        If changesWillClientsBeImpacted Or (g_NetworkServer.ServiceIsRunning And changesWillVDClientsBeImpacted) Then
            Dim message As String = Localizer.Message("ConfirmationMainText")
            If changesWillClientsBeImpacted Then
                message += vbCrLf & vbCrLf & Localizer.Message("ConcurrentClientChanges")
            End If
            ' The service warning is added whenever the service is running, also when only the
            ' Lmgrd port changed.
            If g_NetworkServer.ServiceIsRunning Then
                message += vbCrLf & vbCrLf & Localizer.Message("ServiceRunningWarning")
            End If
            message += vbCrLf & vbCrLf & Localizer.Message("ConfirmationPrompt")
            ' Answering No returns False, which keeps the dialog open with nothing saved.
            If Not g_Context.DisplayFormYesNoQuery(Me, message) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The port is validated and confirmed before the borrowing fields, so a user can confirm the
    ''' port change and still be stopped by a borrowing field; the next OK then asks for
    ''' confirmation again.
    ''' </summary>
    Private Function ValidateDialog_Cryptlex() As Boolean
        If Not PalTextCryptlexPort.Manager().ValidateInteractive() Then
            Return False
        End If
        Dim portNumberCryptlex As Integer = PalTextCryptlexPort.Manager().ReadIntegerFromControl(Integer.MinValue)

        Dim changesWillClientsBeImpacted As Boolean = portNumberCryptlex <> g_NetworkServer.CryptlexPortNumber
        If changesWillClientsBeImpacted Then
            Dim message As String = Localizer.Message("ConfirmationMainText")
            If changesWillClientsBeImpacted Then
                message += vbCrLf & vbCrLf & Localizer.Message("ConcurrentClientChanges")
            End If
            If g_NetworkServer.ServiceIsRunning Then
                message += vbCrLf & vbCrLf & Localizer.Message("ServiceRunningWarning")
            End If
            message += vbCrLf & vbCrLf & Localizer.Message("ConfirmationPrompt")
            If Not g_Context.DisplayFormYesNoQuery(Me, message) Then
                Return False
            End If
        End If

        If DXCheckBorrowingAllowedCryptlex.Checked Then
            ' Index 0 is the not-specified item, so only a chosen or typed number is checked.
            If PalComboConcurrentBorrowingLimitCryptlex.SelectedIndex <> 0 Then 
                If Not PalComboConcurrentBorrowingLimitCryptlex.Manager().ValidateInteractive() Then
                    Return False
                End If
            End If
            If Not PalTextMaxBorrowingPeriodCryptlex.Manager().ValidateInteractive() Then
                Return False
            End If
        End If

        Return True
    End Function

#End Region

#Region "Overrides"

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        ' Setting DialogResult to None keeps the modal form open after a failed validation, while
        ' OK closes it and lets DisplayDialog run GetDialogState.
        Me.DialogResult = If(ValidateDialog(), Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.None)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The check handlers below all work the same way: they refresh the dialog after user changes
    ''' and ignore changes made while m_PreventEvents is set.
    ''' </summary>
    Private Sub DXCheckBorrowingAllowed_CheckStateChanged(sender As Object, e As EventArgs) _
            Handles DXCheckBorrowingAllowed.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub


    Private Sub DXCheckBorrowingNotAllowed_CheckStateChanged(sender As Object, e As EventArgs) _
            Handles DXCheckBorrowingNotAllowed.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub DXCheckDynamicLmgrdPort_CheckStateChanged(sender As Object, e As EventArgs) _
            Handles DXCheckDynamicLmgrdPort.CheckStateChanged
        
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub DXCheckSpecificLmgrdPort_CheckStateChanged(sender As Object, e As EventArgs) _
            Handles DXCheckSpecificLmgrdPort.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub DXCheckDynamicVDPort_CheckStateChanged(sender As Object, e As EventArgs) _
            Handles DXCheckDynamicVDPort.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub DXCheckSpecificVDPort_CheckStateChanged(sender As Object, e As EventArgs) _
            Handles DXCheckSpecificVDPort.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' The next two handlers drive the enabling of the borrowing limit combo, the period field and
    ''' their labels in UpdateDialog.
    ''' </summary>
    Private Sub DXCheckBorrowingAllowedCryptlex_CheckStateChanged(sender As Object, e As EventArgs) _
        Handles DXCheckBorrowingAllowedCryptlex.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub DXCheckBorrowingNotAllowedCryptlex_CheckStateChanged(sender As Object, e As EventArgs) _
        Handles DXCheckBorrowingNotAllowedCryptlex.CheckStateChanged

        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Runs only once because it disables its own timer first. It shrinks the form by the unused
    ''' height of DXPanelMain, so a panel 500 high holding a table 380 high makes the form 120
    ''' shorter.
    ''' </summary>
    Private Sub TimerFirstUpdate_Tick(sender As Object, e As EventArgs) Handles TimerFirstUpdate.Tick
        TimerFirstUpdate.Enabled = False
        Me.Size = New Size(Width, Height - (DXPanelMain.Height - TableLayoutPanelMain.Height))
    End Sub

#End Region

#Region "Interface functions"

    ''' <summary>
    ''' Returns True only when the user confirmed with OK and the values were written into
    ''' g_NetworkServer; on any other result g_NetworkServer stays unchanged.
    ''' </summary>
    Public Shared Function DisplayDialog(
            p_ParentForm As Form
        ) As Boolean

        g_DebugLog.WriteText("ServerOptionsDialog::DisplayDialog")
        ' Using disposes the dialog at the end of the block, so GetDialogState has to run inside
        ' it while the controls still exist.
        Using dialog As New ServerOptionsDialog()
            dialog.SetDialogState(p_NetworkServer:=g_NetworkServer)
            ' Needed after SetDialogState because the handlers were suppressed while the checks
            ' were loaded, so the fields would otherwise keep their designer visibility and
            ' enabling.
            dialog.UpdateDialog()
            ' The timer is started before the modal call, so its tick can only run once the
            ' dialog's message loop is running.
            dialog.TimerFirstUpdate.Enabled = True
            If g_Context.DisplayModalDialog(dialog, p_ParentForm) = Windows.Forms.DialogResult.OK Then
                dialog.GetDialogState(p_NetworkServer:=g_NetworkServer)
                Return True
            End If

            Return False
        End Using
    End Function

#End Region
End Class
