Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Lists retired features. The user can hide them for good by adding their keys to the "Blocked
''' Notifications" user preference.
''' </summary>
Friend Class DeprecatedFunctionalityNotification
  Inherits Notification

  Public Enum DeprecatedFuntionality
    OfflineHelp
  End Enum

  Private m_DeprecatedFunctionalities As IEnumerable(Of DeprecatedFuntionality)

  Public Sub New(p_DeprecatedFunctionalities As IEnumerable(Of DeprecatedFuntionality))
    m_DeprecatedFunctionalities = p_DeprecatedFunctionalities
  End Sub

  ''' <summary>
  ''' Always returns True, whatever the update source, so this notification counts as active on
  ''' every update.
  ''' </summary>
  Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
    g_DebugLog.WriteText(NameOf(DeprecatedFunctionalityNotification) & "." & NameOf(UpdateState), False)
    Return True
  End Function

  Public Overrides ReadOnly Property MenuDisplayText As String
    Get
      Return g_Context.ResourceString(LocalizedStringCategory.RiskNotification, "Notification_MenuItem_DeprecatedFunctionality", Nothing, Nothing, Nothing, Nothing)
    End Get
  End Property

  Public Overrides Sub Invoke()
    ' With no features listed, or the list being Nothing, Invoke shows nothing.
    If (m_DeprecatedFunctionalities IsNot Nothing AndAlso m_DeprecatedFunctionalities.Count <> 0) Then
      Dim p_StringServer = g_Context.CreateStringServer(LocalizedStringCategory.RiskNotification, "Notification_DeprecatedFunctionality")
      ' The header is chosen by count. Each feature's text is looked up by its enum name, so
      ' OfflineHelp uses the resource key "OfflineHelp".
      Dim p_Message As String = If(m_DeprecatedFunctionalities.Count = 1, p_StringServer.ResourceString("HeaderSingular", Nothing, Nothing, Nothing), p_StringServer.ResourceString("HeaderPlural", Nothing, Nothing, Nothing)) + vbCrLf + vbCrLf
      For Each curFunctionality As DeprecatedFuntionality In m_DeprecatedFunctionalities
        p_Message += vbCrLf + p_StringServer.ResourceString(curFunctionality.ToString(), Nothing, Nothing, Nothing) + vbCrLf + vbCrLf
      Next

      ' A Static local keeps its value across calls and instances for the life of the process.
      ' After one Yes, later calls show the message without the question.
      Static p_DisableAllMessages As Boolean = False

      If p_DisableAllMessages Then
        g_Context.DisplayAppMessage(p_Message, False, Nothing)
      Else

        p_Message += vbCrLf + p_StringServer.ResourceString("ConfirmHideNotification", Nothing, Nothing, Nothing)
        p_DisableAllMessages = g_Context.DisplayAppYesNoQuery(p_Message, DisplayAlertsOffQueryAction.ReturnCancel, Nothing)

        If p_DisableAllMessages Then
          Dim p_BlockList As String = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.UserPreferences),
                                                          "Blocked Notifications", "")
          ' "All" means every notification is already blocked, so the list is left as it is.
          Dim p_AllBlocked As Boolean = p_BlockList.Equals("All", StringComparison.InvariantCultureIgnoreCase)

          If (Not p_AllBlocked) Then
            Dim p_Revised As String = p_BlockList
            Dim p_IDlist() As String = p_BlockList.Split(","c)

            For Each p_Func As DeprecatedFuntionality In m_DeprecatedFunctionalities
              ' The stored key is "Deprecated" plus the enum name, for example
              ' "DeprecatedOfflineHelp". The match ignores case, so existing entries are not
              ' added twice.
              Dim p_FuncKey As String = "Deprecated" & p_Func.ToString()

              If Not p_IDlist.Any(Function(x) x.Equals(p_FuncKey, StringComparison.InvariantCultureIgnoreCase)) Then

                ' Not already on suppression list, so add it
                If String.IsNullOrWhiteSpace(p_Revised) Then
                  p_Revised = p_FuncKey ' List is empty so initialize it
                Else
                  p_Revised &= "," & p_FuncKey ' List is not empty, so just append to it
                End If
              End If

            Next 'Loop to the next one...

            ' Writes only when a key was appended, so there is no registry write when every key
            ' is already listed.
            If p_BlockList <> p_Revised Then
              ' Notifications have been disabled, so save it in preferences
              RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.UserPreferences), "Blocked Notifications", p_Revised)
            End If
          End If
        End If
      End If
    End If
  End Sub

End Class
