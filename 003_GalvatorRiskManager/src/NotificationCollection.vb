' Builds the add-in's notification list from a per-user registry block list, refreshes every
' notification's state on request, and shows the active ones as menu commands. The position of
' each item in the list is its command identifier, and Invoke later uses that position to find the
' item again.
Imports Galvator.DT.Core

Friend Class NotificationCollection
  Implements IEnumerable(Of Notification)

  ''' <summary>
  ''' Passed through to each notification's UpdateState so that a subclass can react differently
  ''' depending on what triggered the refresh.
  ''' </summary>
  Public Enum UpdateSource
    AsynchronousTimer
    ProductUIUpdate
    MenuDisplayEvent
  End Enum

  Private m_Items As New List(Of Notification)
  Private m_Context As RiskContext = Nothing

  ''' <summary>
  ''' The collection of the add-in's context (RiskNotificationCollection logs through it).
  ''' </summary>
  Public Sub New(p_Context As RiskContext)
    ' Me.New runs the parameterless constructor first, so the registry-filtered list is built
    ' before the context is stored.
    Me.New()
    m_Context = p_Context
  End Sub

  Protected ReadOnly Property Context As RiskContext
    Get
      Return m_Context
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator(Of Notification) Implements IEnumerable(Of Notification).GetEnumerator
    Return m_Items.GetEnumerator()
  End Function

  Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return m_Items.GetEnumerator()
  End Function

  Public Sub New()
    ' A missing value yields "None", which matches no notification name, so every notification is
    ' added.
    Dim l_BlockedNotifications As String = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Blocked Notifications", "None")

    ' "All", in any letter case, blocks everything and leaves the list empty.
    If (StrComp(l_BlockedNotifications, "All", CompareMethod.Text) <> 0) Then
      Dim l_NotificationList() As String
      ' Names are matched exactly and case-sensitively after splitting on commas, so "A, B" yields
      ' " B" with a leading space, which blocks nothing.
      l_NotificationList = l_BlockedNotifications.Split(",")

      ' The logging notification is added only while debug logging is enabled.
      If Not l_NotificationList.Contains("LoggingNotification") AndAlso g_DebugLog.Enabled Then
        m_Items.Add(New LoggingNotification())
      End If

      If Not l_NotificationList.Contains("LicenseExpirationNotification") Then
        m_Items.Add(New LicenseExpirationNotification())
      End If

      If Not l_NotificationList.Contains("SoftwareUpdateAvailableNotification") Then
        m_Items.Add(New SoftwareUpdateAvailableNotification())
      End If

      If Not l_NotificationList.Contains("ExcelAutoSaveNotification") Then
        m_Items.Add(New ExcelAutoSaveNotification())
      End If

      If Not l_NotificationList.Contains("VBAMacroNotification") Then
        m_Items.Add(New VBAMacroNotification())
      End If

      If Not l_NotificationList.Contains("WelcomeScreenContentNotification") Then
        m_Items.Add(New WelcomeScreenContentNotification())
      End If

      Dim l_DeprecatedFunctionality As New List(Of DeprecatedFunctionalityNotification.DeprecatedFuntionality)
      ' The block key is "Deprecated" plus the enum name, for example "DeprecatedOfflineHelp".
      ' That entry is added only when online help is not in use.
      If Not l_NotificationList.Contains("Deprecated" & DeprecatedFunctionalityNotification.DeprecatedFuntionality.OfflineHelp.ToString) AndAlso Not g_Context.Preferences.UseOnlineHelp Then
        l_DeprecatedFunctionality.Add(DeprecatedFunctionalityNotification.DeprecatedFuntionality.OfflineHelp)
      End If

      ' All deprecated features are bundled into one notification, which is added only if there is
      ' at least one.
      If l_DeprecatedFunctionality.Count > 0 Then
        m_Items.Add(New DeprecatedFunctionalityNotification(l_DeprecatedFunctionality))
      End If

    End If

  End Sub

  Public Function Update(p_UpdateSource As UpdateSource) As Boolean
    Try
      g_DebugLog.WriteText("Updating Notifications: " & p_UpdateSource.ToString, True)

      Dim l_StateChange As Boolean = False
      ' There is no early exit, so every item refreshes even after a change has been found.
      For Each l_Item As Notification In m_Items
        If l_Item.Update(p_UpdateSource) Then
          l_StateChange = True
        End If
      Next
      Return l_StateChange

    Catch e As Exception
      g_DebugLog.WriteText("Exception: " & e.Message, False)
      Return False
    Finally
      g_DebugLog.WriteCloseIndent()
    End Try
  End Function

  Public ReadOnly Property HasActiveNotifications As Boolean
    Get
      For Each l_Item As Notification In m_Items
        If l_Item.Active Then Return True
      Next
      Return False
    End Get
  End Property

  Public Sub ConstructMenuItems(p_Menu As GeneralizedMenu)

    ' An index loop is used because the index becomes the command's identifier, which Invoke
    ' receives later.
    For l_index As Integer = 0 To m_Items.Count - 1
      Dim l_Item As Notification = m_Items(l_index)

      If l_Item.Active Then
        p_Menu.AddCommand(Nothing,
                        "RiskCommand_Notification",
                        l_Item.MenuDisplayText, 'menu label
                        g_Context.ResourceString(LocalizedStringCategory.Tooltip, "Notification_Tooltip_ClickForMoreInformation", Nothing, Nothing, Nothing, Nothing),
                        False, True, True, False,
                        l_index, l_Item.ImagePath)
      End If
    Next
  End Sub

  Public Sub Invoke(p_ItemIndex As Integer)
    ' An invalid index throws here, before any telemetry is recorded.
    m_Items(p_ItemIndex).Invoke()

    'record the telemetry
    Try
      g_Context.Telemetry.RecordEvent_Application_DisplayNotification(m_Items(p_ItemIndex).MenuDisplayText)

    Catch ex As Exception
      g_Context.DebugLog.WriteText("Error writing telemetry: " & ex.Message, False)

    End Try
  End Sub
End Class
