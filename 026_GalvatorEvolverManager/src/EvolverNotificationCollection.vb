' Refreshes the add-in's notifications in one pass from a named update source, logging the pass
' and reporting whether any notification changed its text, icon, visibility or similar state. The
' caller in ExcelInterface uses that result to decide how to refresh the ribbon. Two private
' handlers send menu clicks to the welcome screen and license manager commands.
Imports Galvator.DT
Imports Galvator.DT.XLUtil

Public Class EvolverNotificationCollection
    Inherits NotificationCollection

    Public Sub New(ByVal p_Context As Galvator.DT.XLUtil.AddinContext)
        MyBase.New(p_Context)
    End Sub
#Region "Public Methods"
    ''' <summary>
    ''' Updates this collection.
    ''' </summary>        
    ''' <param name="p_UpdateSource">Source of this update.</param>
    ''' <returns>TRUE if something (text, icon, visibility, etc.) changed.</returns>
    ''' <remarks>Call this method frequently.</remarks>
    Public Function Update(ByVal p_UpdateSource As UpdateSource) As Boolean
        Dim somethingChanged As Boolean = False

        Try
            Context.DebugLog.WriteText("Updating Notifications: " & p_UpdateSource.ToString, True)

            For Each notification As Notification In Me
                ' Every notification is updated even after one reports a change, so each one sees
                ' the update source.
                If notification.Update(p_UpdateSource) Then
                    somethingChanged = True
                End If
            Next

            Return somethingChanged
        Catch ex As Exception
            Context.DebugLog.WriteText("Exception: " & ex.Message, False)
            ' An exception in any notification makes the whole pass report no change.
            Return False
        Finally
            ' Closes the log indent opened by the WriteText call with True, whether the loop
            ' finished or threw.
            Context.DebugLog.WriteCloseIndent()
        End Try
    End Function
#End Region
#Region "Private Methods"
    Private Sub OnWelcomeScreen_MenuItemClick()
        EvolverMenuCommands.DisplayWelcomeScreen()
    End Sub

    Private Sub OnLicenseExpiration_MenuItemClick()
        EvolverMenuCommands.DisplayLicenseManager()
    End Sub
#End Region
End Class
