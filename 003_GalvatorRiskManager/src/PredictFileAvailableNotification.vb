' A notification that is active whenever PredictIntegrationCommands reports a Predict file is
' available. Invoke asks for confirmation and hands the negated answer to OpenPredictFile.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class PredictFileAvailableNotification
  Inherits Notification

#Region "Notification Implementation"

  Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
    Return PredictIntegrationCommands.CheckIfPredictFileIsAvailable()
  End Function

  Public Overrides ReadOnly Property MenuDisplayText As String
    Get
      Return g_Context.ResourceString(LocalizedStringCategory.RiskNotification, "Notification_MenuItem_PredictFileAvailable", Nothing, Nothing, Nothing, Nothing)
    End Get
  End Property


  Public Overrides Sub Invoke()
    ' Not inverts the reply: Yes passes False and No passes True. How that argument is used is up
    ' to OpenPredictFile.
    PredictIntegrationCommands.OpenPredictFile(Not g_Context.DisplayAppYesNoQuery(g_Context.ResourceString(LocalizedStringCategory.RiskNotification, "Notification_PredictFileAvailable_ConfirmOpenFile", Nothing, Nothing, Nothing, Nothing),
                                                            DisplayAlertsOffQueryAction.ReturnCancel, Nothing))
  End Sub

#End Region

End Class
