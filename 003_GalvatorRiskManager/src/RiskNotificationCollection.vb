' Notification collection for the risk product. Update logs the source, calls Update on every
' contained notification, and returns True if at least one reported a change.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Friend Class RiskNotificationCollection
  Inherits NotificationCollection

#Region "Public methods and properties"

  Public Sub New(p_Context As RiskContext)
    MyBase.New(p_Context)
  End Sub

  ''' <summary>
  ''' Shadows, not Overrides: a call made through a NotificationCollection reference runs the base
  ''' Update instead of this one.
  ''' </summary>
  Public Shadows Function Update(p_UpdateSource As UpdateSource) As Boolean

    Dim Changed As Boolean = False
    Try

      CType(Context, ProductContext).DebugLog.WriteText("Updating Notifications: " & p_UpdateSource.ToString(), True)
      ' There is no early exit, so every notification is updated even after one reports a change.
      For Each Notification As Notification In Me
        If (Notification.Update(p_UpdateSource)) Then
          Changed = True
        End If
      Next

      Return Changed

    Catch e As Exception
      CType(Context, ProductContext).DebugLog.WriteText("Exception: " & e.Message, False)
      ' Any exception yields False, even if some notifications changed before the failure.
      Return False
    Finally
      ' Runs on every exit path, so the log indent is closed whether Update returns normally or
      ' from Catch.
      CType(Context, ProductContext).DebugLog.WriteCloseIndent()
    End Try

  End Function

#End Region

#Region "Private Event Handlers"

  Private Sub OnWelcomeScreen_MenuItemClick()
    Call RiskMenuCommands.DisplayWelcomeScreen()
  End Sub

  Private Sub OnLicenseExpiration_MenuItemClick()
    Call RiskMenuCommands.DisplayLicenseManager()
  End Sub

#End Region 'Private Event Handlers

End Class 'RiskNotificationCollection
