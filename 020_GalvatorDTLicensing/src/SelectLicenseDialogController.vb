' Runs a modal dialog that lists the licenses reported by two license systems, PalFlex and
' Cryptlex, and lets the user switch the active license. Display builds a controller around the
' dialog, and the dialog's InitialUpdate, RefreshRequested and ShowNetworkConnectionsDialog events
' call UpdateDialog. UpdateDialog rebuilds both license lists and pushes their texts, usable
' counts and selected indexes to the dialog. When the dialog closes with OK, DisplayDialog maps
' the dialog's system and index back into those lists. A differing choice is activated through the
' matching system's SetLicenseToUseByLicense call, and Display turns the outcome into a
' SelectLicenseReturnCode.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class SelectLicenseDialogController

    ' ******************************************************************************************************************
    ' * Public
    ' ******************************************************************************************************************

    Public Shared Function Display(ByVal p_CurrentLicense As License) As SelectLicenseReturnCode
        g_DebugLog.WriteFramedText("SelectLicenseDialog", True, True, False)
        Using Dialog As New SelectLicenseDialog()
            Dim Controller As New SelectLicenseDialogController(Dialog, p_CurrentLicense)
            Dim RC As Boolean = Controller.DisplayDialog
            g_DebugLog.WriteText("SelectLicenseDialog RC = " + RC.ToString(), False)
            If RC Then
                Dim o As LicenseSystem = If(Controller.m_CurrentLicense?.LicenseSystem, 0)
                Dim n As LicenseSystem = If(Controller.m_NewLicense?.LicenseSystem, 0)
                If o <> 0 AndAlso o <> n Then
                    Return SelectLicenseReturnCode.LicenseSystemChanged
                Else
                    Return SelectLicenseReturnCode.LicenseChanged
                End If
            Else
                Return SelectLicenseReturnCode.Cancel
            End If
        End Using
    End Function

    ' ******************************************************************************************************************
    ' * Private
    ' ******************************************************************************************************************

    Private WithEvents m_Dialog As SelectLicenseDialog
    Private m_Localizer As FormLocalizer

    Private m_CurrentLicense As License
    Private m_FlexeraLicenses As Generic.List(Of License)
    ''' <summary>
    ''' Count of licenses that can be checked out. These always occupy indexes 0 to count-1 of
    ''' m_FlexeraLicenses, ahead of the unusable ones. The same rule holds for
    ''' m_NumUsableCryptlexLicenses.
    ''' </summary>
    Private m_NumUsableFlexeraLicenses As Integer
    Private m_CryptlexLicenses As Generic.List(Of License)
    Private m_NumUsableCryptlexLicenses As Integer
    Private m_NewLicense As License

    Private Sub New(ByVal p_Dialog As SelectLicenseDialog, ByVal p_CurrentLicense As License)
        m_Dialog = p_Dialog
        m_Localizer = m_Dialog.Localizer

        m_CurrentLicense = p_CurrentLicense
    End Sub

    Private Function DisplayDialog() As Boolean
        m_Dialog.ConfigureDialog_BeginLongProcess()

        ' The lists are filled while the dialog is shown, by the InitialUpdate handler. Any result
        ' other than OK, including the Cancel set by UpdateLicenseList on a query failure, ends
        ' here with False.
        If (g_Context.DisplayModalDialog(m_Dialog, Nothing, Nothing) <> Windows.Forms.DialogResult.OK) Then Return False

        ' Check for a new active license
        m_NewLicense = SelectedLicense
        ' Picking the license that is already active returns False, so Display reports Cancel
        ' rather than a change.
        If m_NewLicense Is Nothing Then Return False
        If (Not (m_NewLicense.Signature = m_CurrentLicense.Signature)) Then
            Select Case m_NewLicense.LicenseSystem
                Case LicenseSystem.PalFlex
                    Call PFX8_SetLicenseToUseByLicense(m_NewLicense.PalFlexInfo, 1)

                Case LicenseSystem.Cryptlex
                    Call PCT8_SetLicenseToUseByLicense(m_NewLicense.PalFlexInfo, 1)
            End Select
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub UpdateDialog()
        m_Dialog.ConfigureDialog_BeginLongProcess()

        ' Get the signature of the selected license
        Dim CurrentSignature As String
        ' Reads the selection before UpdateLicenseList replaces the lists, so a refresh keeps the
        ' same license selected by signature. On the first update the lists are still Nothing, so
        ' the current license's signature is used instead.
        Dim CurrentLicense = SelectedLicense()
        If (CurrentLicense IsNot Nothing) Then
            CurrentSignature = CurrentLicense.Signature
        Else
            CurrentSignature = m_CurrentLicense.Signature
        End If

        ' Get a list of licenses from each license system
        UpdateLicenseList()

        ' Check to see if there are borrowed licensed
        Dim IsBorrowed As Boolean
        Dim CryptlexSelectedIndex = -1
        If (m_CryptlexLicenses IsNot Nothing) Then
            ' IsBorrowed is true if any Cryptlex license is borrowed. PalFlex licenses are not
            ' checked.
            IsBorrowed = m_CryptlexLicenses.Any(Function(x) (x.ActivationStatus = ActivationStatus.Borrowed))
            For Index = 0 To m_CryptlexLicenses.Count - 1
                If m_CryptlexLicenses(Index).Signature = CurrentSignature Then
                    CryptlexSelectedIndex = Index
                    Exit For
                End If
            Next
        End If

        Dim FlexeraSelectedIndex = -1
        If (m_FlexeraLicenses IsNot Nothing) Then
            For Index = 0 To m_FlexeraLicenses.Count - 1
                If m_FlexeraLicenses(Index).Signature = CurrentSignature Then
                    FlexeraSelectedIndex = Index
                    Exit For
                End If
            Next
        End If

        Dim CryptlexTexts As New Generic.List(Of String)
        ' The texts keep the same order as the license lists. Because of that, the index the
        ' dialog reports can be used directly by SelectedLicense.
        For Each CryptlexLicense In m_CryptlexLicenses
            CryptlexTexts.Add(CryptlexLicense(True))
        Next

        Dim FlexeraTexts As New Generic.List(Of String)
        For Each FlexeraLicense In m_FlexeraLicenses
            FlexeraTexts.Add(FlexeraLicense(True))
        Next

        'Update the dialog
        m_Dialog.ConfigureDialog(CryptlexTexts, m_NumUsableCryptlexLicenses, CryptlexSelectedIndex,
                                 FlexeraTexts, m_NumUsableFlexeraLicenses, FlexeraSelectedIndex,
                                 IsBorrowed)
    End Sub

    Private Sub UpdateLicenseList()
        Try
            m_CryptlexLicenses = New Generic.List(Of License)
            m_NumUsableCryptlexLicenses = 0

            m_FlexeraLicenses = New Generic.List(Of License)
            m_NumUsableFlexeraLicenses = 0

            ' Cryptlex is queried first. If it throws, PalFlex is not queried, and both lists keep
            ' whatever had been added before the failure.
            UpdateLicenseList_PalCrypt()
            UpdateLicenseList_PalFlex()
        Catch ex As Exception
            g_DebugLog.WriteText("SelectLicenseDialogController::UpdateLicenseLists Exception = " & ex.Message, False)
            g_Context.DisplayFormError(m_Dialog, "Unable to query for license information." & vbCrLf & ex.Message, Nothing, Nothing, Nothing, -1)
            ' Setting DialogResult on the modal dialog closes it with Cancel, so DisplayDialog
            ' returns False.
            m_Dialog.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    ''' <summary>
    ''' Orders licenses so usable ones come first. The usable entry whose signature matches the
    ''' current license goes to index 0, other usable ones keep their arrival order, and unusable
    ''' ones are appended. For example, A(usable), B(unusable), C(usable, current), D(usable) gives
    ''' [A], then [A,B], then [C,A,B], then [C,A,D,B], with a usable count of 3.
    ''' </summary>
    Private Sub UpdateLicenseList_PalFlex()
        ' Loop through the servers
        g_DebugLog.WriteText("Calling PFX8_GetAllLicenseInfo", False)
        Dim ProductPermissions = PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(m_CurrentLicense.CallingProduct)
        Dim ServerLicenseList As PalFlexServerLicenseInfo() = PFX8_GetAllLicenseInfo2(m_CurrentLicense.CallingProduct, m_CurrentLicense.CallingVersion, True, True, False, ProductPermissions)
        ' A Nothing result leaves this system's list empty, with a usable count of 0.
        If ServerLicenseList Is Nothing Then Exit Sub

        g_DebugLog.WriteText(" - Found " & CStr(ServerLicenseList.Count) & " licenses", False)
        For Each ServerLicense As PalFlexServerLicenseInfo In ServerLicenseList
            Dim NewFlexeraLicense As New License(m_CurrentLicense.CallingProduct, m_CurrentLicense.LicenseVersion, ServerLicense)
            If NewFlexeraLicense.CanBeCheckedOut Then
                If (NewFlexeraLicense.Signature = m_CurrentLicense.Signature) Then
                    m_FlexeraLicenses.Insert(0, NewFlexeraLicense)
                Else
                    m_FlexeraLicenses.Insert(m_NumUsableFlexeraLicenses, NewFlexeraLicense)
                End If
                m_NumUsableFlexeraLicenses += 1
            Else
                m_FlexeraLicenses.Add(NewFlexeraLicense)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same ordering rules as UpdateLicenseList_PalFlex, applied to the Cryptlex list and
    ''' count.
    ''' </summary>
    Private Sub UpdateLicenseList_PalCrypt()
        ' Loop through the servers
        g_DebugLog.WriteText("Calling PCT8_GetAllLicenseInfo", False)
        Dim ProductPermissions = PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(m_CurrentLicense.CallingProduct)
        Dim ServerLicenseList As PalFlexServerLicenseInfo() = PCT8_GetAllLicenseInfo2(m_CurrentLicense.CallingProduct, m_CurrentLicense.CallingVersion, True, True, False, ProductPermissions)
        If ServerLicenseList Is Nothing Then Exit Sub

        g_DebugLog.WriteText(" - Found " & CStr(ServerLicenseList.Count) & " licenses", False)
        For Each ServerLicense As PalFlexServerLicenseInfo In ServerLicenseList
            Dim NewCryptlexLicense As New License(m_CurrentLicense.CallingProduct, m_CurrentLicense.LicenseVersion, ServerLicense)
            If NewCryptlexLicense.CanBeCheckedOut Then
                If (NewCryptlexLicense.Signature = m_CurrentLicense.Signature) Then
                    m_CryptlexLicenses.Insert(0, NewCryptlexLicense)
                Else
                    m_CryptlexLicenses.Insert(m_NumUsableCryptlexLicenses, NewCryptlexLicense)
                End If
                m_NumUsableCryptlexLicenses += 1
            Else
                m_CryptlexLicenses.Add(NewCryptlexLicense)
            End If
        Next
    End Sub

    Private Function SelectedLicense() As License
        ' Returns Nothing until UpdateLicenseList has run at least once.
        If (m_CryptlexLicenses Is Nothing) AndAlso (m_FlexeraLicenses Is Nothing) Then Return Nothing

        Select Case m_Dialog.SelectedLicenseSystem
            Case LicenseSystem.PalFlex
                ' Guards against an index of -1 (no selection) or an index outside the list, for
                ' example one left over from before a refresh shrank the list.
                If (m_Dialog.SelectedLicenseIndex < 0) OrElse (m_Dialog.SelectedLicenseIndex >= m_FlexeraLicenses.Count) Then Return Nothing
                Return m_FlexeraLicenses(m_Dialog.SelectedLicenseIndex)

            Case LicenseSystem.Cryptlex
                If (m_Dialog.SelectedLicenseIndex < 0) OrElse (m_Dialog.SelectedLicenseIndex >= m_CryptlexLicenses.Count) Then Return Nothing
                Return m_CryptlexLicenses(m_Dialog.SelectedLicenseIndex)

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Each handler reports exceptions in a message box instead of letting them escape the dialog's
    ''' event.
    ''' </summary>
    Private Sub Dialog_InitialUpdateRequest() Handles m_Dialog.InitialUpdate
        Try
            UpdateDialog()
        Catch ex As Exception
            g_Context.DisplayFormMessage(m_Dialog, ex.Message, Nothing)
        End Try
    End Sub

    Private Sub Dialog_ShowNetworkConnectionsDialog() Handles m_Dialog.ShowNetworkConnectionsDialog
        Try
            ' The lists are rebuilt only when the network connections dialog returns True.
            ' Otherwise the current lists stay as they are.
            If (NetworkConnectionManagerDialogController.Display(m_Dialog)) Then
                UpdateDialog()
            End If
        Catch ex As Exception
            g_Context.DisplayFormMessage(m_Dialog, ex.Message, Nothing)
        End Try
    End Sub

    Private Sub Dialog_RefreshRequested() Handles m_Dialog.RefreshRequested
        Try
            UpdateDialog()
        Catch ex As Exception
            g_Context.DisplayFormMessage(m_Dialog, ex.Message, Nothing)
        End Try
    End Sub


End Class
