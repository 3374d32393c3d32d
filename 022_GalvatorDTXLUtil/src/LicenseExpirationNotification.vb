' Warns the user about an expiring subscription license, both as a one-time yes/no prompt at
' startup and as a notification menu item. The shared startup method applies a 30-day window and
' runs the supplied callback only if the user answers yes. The instance side reports its
' visibility through UpdateState using a wider 90-day window, builds its menu text from the days
' remaining, and runs the stored callback on Invoke. Both paths skip borrowed licenses.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public Class LicenseExpirationNotification
    Inherits Notification

    ''' <summary>
    ''' With these thresholds, a subscription with 45 days left shows the menu item but triggers no
    ''' startup prompt, while one with 20 days left gets both.
    ''' </summary>
    Private Const DISPLAY_NOTIFICATION_THRESHOLD As Integer = 90
    Private Const DISPLAY_BOOTUP_DIALOG_THRESHOLD As Integer = 30

    Private m_OnMenuItemClick As Action
    Private m_StrServer As StringServer

    Public Sub New(p_Context As AddinContext, p_OnMenuItemClick As Action)
        MyBase.New(p_Context)
        m_StrServer = p_Context.CreateStringServer(LocalizedStringCategory.Notifications, "Notification_LicenseExpiration")
        m_OnMenuItemClick = p_OnMenuItemClick
    End Sub

    Public Shared Sub DisplayMessageAtBootupIfAppropriate(p_Context As AddinContext, p_DisplayLicense As Action)
        Dim l_Lic = p_Context.License
        If ((l_Lic IsNot Nothing) AndAlso (l_Lic.LicenseType = ProductLicenseType.Subscription) AndAlso (l_Lic.DaysUntilLicenseExpiration <= DISPLAY_BOOTUP_DIALOG_THRESHOLD) AndAlso (Not l_Lic.IsBorrowedLicense)) Then

            Dim l_strServer = p_Context.CreateStringServer(LocalizedStringCategory.Notifications, "Notification_LicenseExpiration")

            Dim l_MessageText As String
            ' Zero and one days get their own wording; any other count is passed as text into the
            ' N-days string.
            Select Case p_Context.License.DaysUntilLicenseExpiration
                Case 0
                    l_MessageText = l_strServer.ResourceString("SubscriptionExpiresToday")
                Case 1
                    l_MessageText = l_strServer.ResourceString("SubscriptionLicenseWillExpireInOneDay")
                Case Else
                    l_MessageText = l_strServer.ResourceString("SubscriptionLicenseWillExpireInNDays",
                                                               p_Context.License.DaysUntilLicenseExpiration.ToString())
            End Select

            ' Concurrent network users are pointed to their administrator and offered a license
            ' review instead of a renewal.
            If (l_Lic.IsConcurrentNetworkLicense) Then
                l_MessageText &= " " & l_strServer.ResourceString("ContactAdministratorToRenewYourLicense") & vbCrLf & vbCrLf & l_strServer.ResourceString("WouldYouLikeToGoToLicenseManagerToReviewLicenseInformation")
            Else
                l_MessageText &= vbCrLf & vbCrLf & l_strServer.ResourceString("WouldYouLikeToGoToLicenseManagerToRenewLicense")
            End If

            If (p_Context.DisplayAppYesNoQuery(l_MessageText)) Then
                ' If no callback was supplied, a yes answer does nothing.
                p_DisplayLicense?.Invoke()
            End If
        End If
    End Sub

    Public Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        Context.DebugLog.WriteText("LicenseExpirationNotification.UpdateState")
        ' Returns True to make the item visible, using the same checks as the startup prompt but
        ' with the 90-day threshold.
        Return (Context.LicenseType = ProductLicenseType.Subscription) AndAlso
            (Context.License.DaysUntilLicenseExpiration <= DISPLAY_NOTIFICATION_THRESHOLD) AndAlso (Not Context.License.IsBorrowedLicense)
    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Select Case Context.License.DaysUntilLicenseExpiration
                Case 0
                    Return m_StrServer.ResourceString("MenuItem_SubscriptionExpiresToday")
                Case 1
                    Return m_StrServer.ResourceString("MenuItem_SubscriptionExpiresInOneDay")
                Case Else
                    Return m_StrServer.ResourceString("MenuItem_SubscriptionExpiresInNDays", Context.License.DaysUntilLicenseExpiration.ToString())
            End Select
        End Get
    End Property

    Public Overrides Sub Invoke()
        ' A click does nothing when the constructor received no callback.
        m_OnMenuItemClick?.Invoke()
    End Sub

End Class
