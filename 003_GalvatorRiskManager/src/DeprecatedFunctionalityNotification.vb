' A notification that tells the user which functionalities are deprecated and offers to stop
' showing it. UpdateState always reports True and only writes a debug log entry. Invoke builds a
' message from a singular or plural header and one localized paragraph per enum value, then asks
' whether to hide these notices. On Yes, it adds a "Deprecated<name>" key to the comma-separated
' "Blocked Notifications" value under user preferences. A Static flag keeps that answer, so later
' calls on the same instance only display the message.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Friend Class DeprecatedFunctionalityNotification
  Inherits Notification

  Public Enum DeprecatedFuntionality
    OfflineHelp
  End Enum

  ''' <summary>
  ''' May be Nothing or empty; Invoke then does nothing at all.
  ''' </summary>
  Private m_DeprecatedFunctionalities As IEnumerable(Of DeprecatedFuntionality)

  Public Sub New(p_DeprecatedFunctionalities As IEnumerable(Of DeprecatedFuntionality))
    m_DeprecatedFunctionalities = p_DeprecatedFunctionalities
  End Sub

  ''' <summary>
  ''' True regardless of the update source.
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
    If (m_DeprecatedFunctionalities IsNot Nothing AndAlso m_DeprecatedFunctionalities.Count <> 0) Then
      Dim l_StringServer = g_Context.CreateStringServer(LocalizedStringCategory.RiskNotification, "Notification_DeprecatedFunctionality")
      ' Example: two entries pick "HeaderPlural"; each entry then adds a newline, its localized
      ' text and two more newlines.
      Dim l_Message As String = If(m_DeprecatedFunctionalities.Count = 1, l_StringServer.ResourceString("HeaderSingular", Nothing, Nothing, Nothing), l_StringServer.ResourceString("HeaderPlural", Nothing, Nothing, Nothing)) + vbCrLf + vbCrLf
      For Each curFunctionality As DeprecatedFuntionality In m_DeprecatedFunctionalities
        ' The enum member name is the resource key, so OfflineHelp looks up "OfflineHelp".
        l_Message += vbCrLf + l_StringServer.ResourceString(curFunctionality.ToString(), Nothing, Nothing, Nothing) + vbCrLf + vbCrLf
      Next

      ' A Static local in an instance method lives per instance and keeps its value across Invoke
      ' calls.
      Static p_DisableAllMessages As Boolean = False

      If p_DisableAllMessages Then
        g_Context.DisplayAppMessage(l_Message, False, Nothing)
      Else

        l_Message += vbCrLf + l_StringServer.ResourceString("ConfirmHideNotification", Nothing, Nothing, Nothing)
        p_DisableAllMessages = g_Context.DisplayAppYesNoQuery(l_Message, DisplayAlertsOffQueryAction.ReturnCancel, Nothing)

        If p_DisableAllMessages Then
          Dim l_BlockList As String = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.UserPreferences),
                                                          "Blocked Notifications", "")
          ' "All" already blocks everything, so no individual keys are added in that case.
          Dim l_AllBlocked As Boolean = l_BlockList.Equals("All", StringComparison.InvariantCultureIgnoreCase)

          If (Not l_AllBlocked) Then
            Dim l_Revised As String = l_BlockList
            Dim l_IDlist() As String = l_BlockList.Split(","c)

            For Each l_Func As DeprecatedFuntionality In m_DeprecatedFunctionalities
              Dim l_FuncKey As String = "Deprecated" & l_Func.ToString()

              ' Case-insensitive match against the split entries. Example: "DeprecatedOfflineHelp"
              ' is not added again if the list already holds "deprecatedofflinehelp".
              If Not l_IDlist.Any(Function(x) x.Equals(l_FuncKey, StringComparison.InvariantCultureIgnoreCase)) Then

                ' Not already on suppression list, so add it
                If String.IsNullOrWhiteSpace(l_Revised) Then
                  ' Example: an empty list becomes "DeprecatedOfflineHelp"; the list "Foo" becomes
                  ' "Foo,DeprecatedOfflineHelp".
                  l_Revised = l_FuncKey ' List is empty so initialize it
                Else
                  l_Revised &= "," & l_FuncKey ' List is not empty, so just append to it
                End If
              End If

            Next 'Loop to the next one...

            ' Writes only when at least one key was added, which avoids a redundant registry
            ' write.
            If l_BlockList <> l_Revised Then
              ' Notifications have been disabled, so save it in preferences
              RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.UserPreferences), "Blocked Notifications", l_Revised)
            End If
          End If
        End If
      End If
    End If
  End Sub

End Class
