' A notification that is active when any open Excel workbook has AutoSave turned on. Invoke asks
' whether the user wants more information and, on Yes, opens the ExcelAutoSave help topic.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Friend Class ExcelAutoSaveNotification
  Inherits Notification

  Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
    Try
      g_DebugLog.WriteText(ClassString & "." & NameOf(UpdateState), False)
      ' Returns on the first workbook with AutoSave on; no open workbooks means False.
      For Each l_Workbook As Object In g_ExcelApplication.Workbooks
        ' Late-bound read through CallByName. If the property cannot be read, the exception lands
        ' in Catch and the notification counts as inactive.
        If CBool(CallByName(l_Workbook, "AutoSaveOn", CallType.Get)) Then
          Return True
        End If
      Next
    Catch
      Return False
    End Try
    Return False
  End Function

  Public Overrides ReadOnly Property MenuDisplayText As String
    Get
      Return g_Context.ResourceString(LocalizedStringCategory.RiskNotification, "Notification_MenuItem_ExcelAutoSaveWarning", Nothing, Nothing, Nothing, Nothing)
    End Get
  End Property

  Public Overrides Sub Invoke()
    If g_Context.DisplayAppYesNoQuery(g_Context.ResourceString(LocalizedStringCategory.RiskNotification, "Notification_AutoSaveOn_QueryForMoreInfo", Nothing, Nothing, Nothing, Nothing),
                                       DisplayAlertsOffQueryAction.ReturnCancel, Nothing) Then
      g_Context.DisplayHelp(HelpContext.ExcelAutoSave)
    End If
  End Sub

  Private Const ClassString As String = NameOf(ExcelAutoSaveNotification)

End Class
