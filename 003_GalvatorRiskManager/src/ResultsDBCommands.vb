' Lets the user export simulation results to a SQLite database. When any saved input samples or
' outputs exist, a selector dialog fills one ExportResultsSettings object, an export dialog
' confirms it, and the export then runs behind a cancellable progress window. All user-facing text
' comes from GetMessageString, which adds a shared resource-key prefix.
Option Strict On
Imports System.Windows.Forms
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.ResultsDBModel
Imports Galvator.Risk.ResultsDB


Public Class ResultsDBCommands


    Public Shared Sub DisplayDataSelectorDialog()
        ' If g_Simulation or its Results is Nothing, both comparisons yield Nothing, which If
        ' treats as False, so the user sees the no-inputs message.
        If (g_Simulation?.Results?.NumInputsWithSavedSamples > 0 OrElse
            g_Simulation?.Results?.NumOutputs > 0) Then

            ' Dialog to specify the data filters for the data to export 
            Dim settings = New ExportResultsSettings
            ' Stays False on cancel, so the success message is skipped.
            Dim success As Boolean = False
            ' The same settings object passes through both dialogs. If either dialog returns
            ' False, the command ends without any message.
            If ResultsDBDataSelectorDialogController.Display(settings, Nothing) Then

                ' Actually export
                If ResultsDBExportDialogController.Display(settings) Then
                    Dim exportProgressWindow As ISimpleProgressWindow = g_Context.ShowSimpleProgressWindow(GetMessageString("Exporting"), Nothing, Nothing, Nothing, True)

                    Try
                        ' Send progress information to the status window:
                        Dim progressHandler As ProgressUpdateHandler = Sub(pStatus As String, pProgress As Integer)
                                                                           exportProgressWindow.PercentDone = pProgress
                                                                           exportProgressWindow.ProgressText = pStatus
                                                                           g_Context.DebugLog.WriteText("Export Progress: " & pProgress & "% - " & pStatus, False)
                                                                           ' Cancel is checked only when the export reports
                                                                           ' progress, so it takes effect at the next update.
                                                                           If exportProgressWindow.Canceled Then
                                                                               Throw New OperationCanceledException
                                                                           End If
                                                                       End Sub

                        ' Enumerable.Range(0, 1).ToArray yields the one-element array {0}.
                        Galvator.Risk.ResultsDB.Library.ExportToDB(settings, g_Context, progressHandler, Enumerable.Range(0, 1).ToArray, DestinationType.SQLite)
                        success = True
                        g_Context.Telemetry.RecordEventExportToBI()

                    Catch oce As OperationCanceledException
                        g_Context.DebugLog.WriteText("DB export cancelled by user.", False)
                    Catch ex As Exception
                        g_Context.DebugLog.WriteText("DB export error: " & ex.Message, False)
                        ' After logging, other errors are rethrown wrapped with a localized
                        ' message. The Finally block still closes the window first.
                        Throw New PalDisplayableException(GetMessageString("ExportError"), ex)
                    Finally
                        ' Runs on success, cancel and error alike, so the progress window never
                        ' stays open.
                        exportProgressWindow?.Close()
                        exportProgressWindow = Nothing
                    End Try

                    If success Then
                        g_Context.DisplayAppMessage(GetMessageString("ExportedSuccessfully"), False, Nothing)
                        Return
                    End If
                End If
            End If
        Else
            g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoFilters"), False, Nothing)
        End If
    End Sub

    Private Shared Function GetMessageString(p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        ' For example, "Exporting" becomes the key "ResultCommands_Message_Exporting".
        Return g_Context.ResourceString(LocalizedStringCategory.GalvatorCommon, "ResultCommands_Message_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function


End Class
