' Moves the add-in's state between an Excel workbook and the running session. On load,
' LoadInformationInteractively reads simulation settings, what-if settings, fit definitions,
' serialization records, the SRA model and saved simulation results, in that order. The two
' settings loaders share the global suppress-query flags and a nullable answer, so a user who
' declines the simulation settings is not asked again about the what-if settings. On save,
' WriteWorkbookInformation writes the same kinds of data back. It collects every failed part into
' one message and throws only after restoring the Excel interface state.
' GetSimulationResultsStorageSettingsInteractive decides where results go, using a 200 MB size
' limit.
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Windows.Forms
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports ExcelDataTools = Galvator.DT.Simulation.Excel

'   The FileIO procedures are used to read in and write out files.
Friend Class FileIO

    '   The interactive ReadInformation is called after the file has been opened
    '   and we have determined that we need to read in information
    Public Shared Sub LoadInformationInteractively(p_RiskWB As Main.RiskWorkbook)
        ' WriteCloseIndent in the Finally block runs on every exit from the Try, including the
        ' early Exit Sub for a workbook with no path, so the log indentation stays balanced.
        g_DebugLog.WriteText("LoadInformationInteractively", True)
        ' Nothing means no question was asked, True means the user declined the workbook's
        ' simulation settings, and False means the user accepted them. The first loader sets it
        ' ByRef and the second reads it.
        Dim skipWBSettings As Boolean?

        '   If there is no path (such as when we are opening a file to look at the
        '   workbook, we do not read the RISK information
        Try
            If String.IsNullOrEmpty(p_RiskWB.Workbook.Path) Then Exit Sub

            ' This must run before the what-if loader, because it fills in skipWBSettings, which
            ' the what-if loader reads.
            LoadSimulationSettingsIfAppropriate(p_RiskWB, skipWBSettings)

            LoadWhatIfAnalysisSettingsIfAppropriate(p_RiskWB, skipWBSettings)

            ' Each of these steps has its own Try, so a failure is only logged and the later steps
            ' still run.
            Try
                p_RiskWB.ScanForFitDefinitions()
            Catch ex As Exception
                g_DebugLog.WriteText("Error: " & p_RiskWB.Workbook.Name & " - " & ex.Message, False)
            End Try

            Try
                p_RiskWB.ReadSerializationRecordsFromWorkbook()
            Catch ex As Exception
                g_DebugLog.WriteText("Error: " & p_RiskWB.Workbook.Name & " - " & ex.Message, False)
            End Try

            Try
                ' The null-conditional call skips loading when g_SRAMain is Nothing.
                g_SRAMain?.LoadSRAModel(p_RiskWB.Workbook)
            Catch ex As Exception
                g_DebugLog.WriteText("Error: " & p_RiskWB.Workbook.Name & " - " & ex.Message, False)
            End Try

            ' Unlike the steps above, an exception here is not caught and propagates once the
            ' Finally block has run.
            Dim simResults As SimulationResults = LoadSimulationDataIfAppropriate(p_RiskWB)

            ' Browsing is stopped and modeless windows are closed before the results are replaced,
            ' so that no open view keeps showing the previous results.
            If simResults IsNot Nothing Then
                g_ExcelInterface.StopBrowsingResults(False)
                g_Context.CloseAllModelessWindows()
                g_Simulation.SetResults(simResults)
            End If

        Finally
            g_DebugLog.WriteCloseIndent()
        End Try

    End Sub

    ''' <summary>
    ''' With no settings in the workbook, only a lone known workbook resets the session to defaults
    ''' and sets the suppress flag. Otherwise the current settings stay. Workbook settings load
    ''' without a question when one or no workbook is known, when the suppress flag is set, or when
    ''' they match the current ones. Only a definite TriBool no takes the first branch.
    ''' </summary>
    Private Shared Sub LoadSimulationSettingsIfAppropriate(p_RiskWB As RiskWorkbook, ByRef p_SkipWBSettings As Boolean?)
        g_DebugLog.WriteText("LoadSimulationSettingsIfAppropriate", False)

        Dim wbOrderringIrrelevant As Boolean = (g_Context.KnownWorkbooks.Count <= 1)

        If SimulationSettings.WorkbookContainsSettings(g_Context, p_RiskWB.Workbook) = Galvator.DT.Native.TriBool.no Then
            If wbOrderringIrrelevant Then
                g_SuppressLoadSimulationSettingsQuery = True
                g_Simulation.Settings = New SimulationSettings(g_Context, Nothing)
            End If
            Exit Sub
        End If

        Dim wbSimSettings As New SimulationSettings(g_Context, p_RiskWB.Workbook)

        If wbOrderringIrrelevant Or g_SuppressLoadSimulationSettingsQuery Then
            GoTo doneSimSettingsQuery
        End If

        If g_Simulation.Settings.EquivalentTo(wbSimSettings, True) Then
            GoTo doneSimSettingsQuery
        End If

        Dim message As String

        message = g_Context.ResourceString(LocalizedStringCategory.kLocalizedStringCategoryUserDialogMessage,
                                           "FileIO_Message_FileWithSimulationSettings", p_RiskWB.Workbook.Name)

        ' This is the only place p_SkipWBSettings is assigned; on every other path it stays
        ' Nothing. Declining keeps the current settings and leaves the suppress flag unchanged.
        p_SkipWBSettings = Not g_Context.DisplayAppYesNoQuery(message)
        If p_SkipWBSettings Then
            Exit Sub
        End If

doneSimSettingsQuery:
        ' This is reached on a silent load or a yes. Clearing the flag means a later workbook
        ' whose settings differ from these will prompt.
        g_SuppressLoadSimulationSettingsQuery = False
        g_Simulation.Settings = wbSimSettings
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the simulation loader, but calls SetVaryDefaults after every
    ''' assignment of what-if settings. It also reuses the simulation answer instead of asking a
    ''' second time.
    ''' </summary>
    Private Shared Sub LoadWhatIfAnalysisSettingsIfAppropriate(p_RiskWB As RiskWorkbook, p_SkipWBSettings As Boolean?)
        g_DebugLog.WriteText("LoadWhatIfAnalysisSettingsIfAppropriate", False)

        If Not WhatIfAnalysisSettings.WorkbookContainsSettings(p_RiskWB.Workbook) Then
            If g_Context.KnownWorkbooks.Count <= 1 Then
                Dim defaultWhatIfAnalysisSettings As New WhatIfAnalysisSettings(g_Context, False)
                g_SuppressLoadWhatIfAnalysisSettingsQuery = True
                g_Simulation.WhatIfAnalysisSettings = defaultWhatIfAnalysisSettings
                WhatIfAnalysisCommands.SetVaryDefaults()
            End If
            Exit Sub
        End If

        Dim wbWhatIfAnalysisSettings As New WhatIfAnalysisSettings(g_Context, p_RiskWB.Workbook)

        ' This is true when one or no workbook is known or the suppress flag is set. For example,
        ' with two known workbooks and the flag False, the code goes on to compare the settings.
        If Not ((g_Context.KnownWorkbooks.Count > 1) And Not g_SuppressLoadWhatIfAnalysisSettingsQuery) Then
            g_SuppressLoadWhatIfAnalysisSettingsQuery = False
            GoTo doneWhatIfSettings
        End If

        If g_Simulation.WhatIfAnalysisSettings.EquivalentTo(wbWhatIfAnalysisSettings) Then
            g_SuppressLoadWhatIfAnalysisSettingsQuery = False
            GoTo doneWhatIfSettings
        End If

        Dim message As String

        ' If the simulation question was answered, that answer decides here: a decline skips the
        ' load and an accept loads without asking. A separate prompt appears only when no question
        ' was asked.
        If p_SkipWBSettings IsNot Nothing Then
            If p_SkipWBSettings Then Exit Sub
        Else
            message = g_Context.ResourceString(LocalizedStringCategory.kLocalizedStringCategoryUserDialogMessage,
                                               "FileIO_Message_FileWithWhatIfAnalysisSettings", p_RiskWB.Workbook.Name)
            If Not g_Context.DisplayAppYesNoQuery(message) Then
                Exit Sub
            End If
        End If
        g_SuppressLoadWhatIfAnalysisSettingsQuery = False

doneWhatIfSettings:
        g_Simulation.WhatIfAnalysisSettings = wbWhatIfAnalysisSettings
        WhatIfAnalysisCommands.SetVaryDefaults()

    End Sub

    ''' <summary>
    ''' Embedded data takes priority. The external file at DefaultExternalSimFilePath is offered
    ''' only when the workbook holds no data, and only after a yes from the user. Nothing is
    ''' returned when there is no path, no data, or the user declines.
    ''' </summary>
    Public Shared Function LoadSimulationDataIfAppropriate(p_RiskWB As RiskWorkbook) As SimulationResults
        g_Context.DebugLog.WriteText("LoadSimulationDataIfAppropriate", False)

        If String.IsNullOrEmpty(p_RiskWB.Workbook.Path) Then Return Nothing
        If p_RiskWB.SimulationDataExistsInWorkbook() Then
            g_Context.DebugLog.WriteText("Simulation data exists in workbook.", False)

            '   Read the simulation information first since it is used to allocate the
            '   correct sized array when we read the simulation results
            Dtools.ReadRsklibDataFromWorkbook(p_RiskWB.Workbook)

            '   Now that the information is fully read in, we can view the simulation results
            '   anyplace we previously looked at it.
            g_Context.DebugLog.WriteText("Successfully read rsklib data from workbook.", False)

            ' RunResults is built from the native context, so it must be created only after the
            ' data has been loaded into that context by the call above.
            Dim runResults As New ExcelDataTools.RunResults(g_Context.NativeContext)

            g_Context.DebugLog.WriteText("RunResults object created.", False)

            ' SavedData marks these results as read from storage rather than produced by a new
            ' run.
            Dim results As New SimulationResults(g_Context, runResults, ResultsRunStatus.SavedData, Nothing, False)

            g_Context.DebugLog.WriteText("SimulationResults object created.", False)

            Return results
        ElseIf File.Exists(p_RiskWB.DefaultExternalSimFilePath) Then
            Dim msg As String = _
               g_Context.ResourceString(LocalizedStringCategory.kLocalizedStringCategoryUserDialogMessage,
                                        "FileIO_Message_OpenSavedSimulationSettings",
                                        p_RiskWB.DefaultExternalSimFilePath)
            If Not g_Context.DisplayAppYesNoQuery(msg) Then Return Nothing

            ' Loads the external review file into the native state that the RunResults below
            ' reads.
            RskLib.RSK7_LoadReviewFile(g_Context.HVars, p_RiskWB.DefaultExternalSimFilePath)

            Dim runResults As New ExcelDataTools.RunResults(g_Context.NativeContext)

            Dim results As New SimulationResults(g_Context, runResults, ResultsRunStatus.SavedData, Nothing, False)

            Return results
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Each part is written in its own Try and failures are added to errorMessage, so one failing
    ''' part does not stop the rest. A protected workbook structure throws before the interface
    ''' state is changed.
    ''' </summary>
    Public Shared Sub WriteWorkbookInformation(p_RiskWB As RiskWorkbook, Optional p_SimDataStorageSettings As SimulationDataStorageSettings = Nothing)

        Dim errorMessage As String
        Dim interfaceState As InterfaceState
        Dim stringServer As StringServer
        stringServer = g_Context.CreateStringServer(LocalizedStringCategory.kLocalizedStringCategoryUserDialogMessage, "FileIO_Message")

        If p_RiskWB.Workbook.ProtectStructure Then
            Throw New System.InvalidOperationException(
                stringServer.ResourceString("ProtectedWorkbookError"))
        End If

        '   Store the Excel interface state and set it the way we want
        interfaceState = XLApplication.SetInterfaceState _
                             (g_ExcelApplication,
                              stringServer.ResourceString("SavingWorkbookInformation"))
        ' An empty string at the end means every part succeeded.
        errorMessage = ""
        Try
            g_Simulation.Settings.SaveToWorkbook(p_RiskWB.Workbook, True)
        Catch ex As Exception
            errorMessage &= stringServer.ResourceString("UnableToWriteSimulationSettings")
        End Try

        Try
            g_Simulation.WhatIfAnalysisSettings.SaveToWorkbook(p_RiskWB.Workbook, True)
        Catch ex As Exception
            errorMessage &= stringServer.ResourceString("UnableToWriteWhatIfAnalysisSettings")
        End Try

        Try
            p_RiskWB.SaveFitDefinitions()
        Catch ex As Exception
            errorMessage &= stringServer.ResourceString("UnableToWriteFitResults")
        End Try

        Try
            p_RiskWB.PersistSerializationRecordsToWorkbook()

        Catch ex As Exception
            errorMessage &= stringServer.ResourceString("UnableToWriteSerializationInformation")
        End Try

        Try
            ' What-if results are never saved by this method.
            If g_Simulation.Results IsNot Nothing AndAlso Not g_Simulation.Results.IsWhatIfAnalysis Then
                ' The interactive path may return Nothing, which the check below treats as nothing
                ' to save.
                If p_SimDataStorageSettings Is Nothing Then
                    '   During a save in response to a Save command, do the full interactive
                    '   determination of where to save the data.
                    p_SimDataStorageSettings = GetSimulationResultsStorageSettingsInteractive(p_RiskWB, g_Simulation.Results)
                Else
                    ' The limit is 200 × 1024 × 1024 = 209,715,200 bytes. This exception is caught
                    ' by the outer Catch and reported as a results write failure.
                    If (p_SimDataStorageSettings.Location = ResultsStorage.SaveInWorkbook) AndAlso (g_Context.NativeContext.EstimateResultsFileSize() >= 200 * 1024 * 1024) Then
                        Throw New InvalidOperationException("Simulation results too large to save in workbook.")
                    End If
                    ' A caller-supplied external location without a file name falls back to the
                    ' workbook's default external path.
                    If (p_SimDataStorageSettings.Location = ResultsStorage.SaveToExternalFile) AndAlso (String.IsNullOrEmpty(p_SimDataStorageSettings.ExternalFileName)) Then
                        p_SimDataStorageSettings.ExternalFileName = p_RiskWB.DefaultExternalSimFilePath
                    End If
                End If
                If (p_SimDataStorageSettings IsNot Nothing) Then
                    Select Case p_SimDataStorageSettings.Location
                        Case ResultsStorage.NeverSave
                            ' nop
                        Case ResultsStorage.SaveToExternalFile
                            RskLib.RSK7_SaveReviewFile(g_Context.HVars, p_SimDataStorageSettings.ExternalFileName)
                            g_Context.SimulationResults.HasBeenSavedToExternalFile = True
                        Case ResultsStorage.SaveInWorkbook
                            p_RiskWB.SimulationDataWriteToWorkbook(g_Simulation.Results)
                        Case Else
                            ' An unrecognised Location is also caught below and reported as a
                            ' results write failure.
                            Throw New System.ArgumentOutOfRangeException("Location")
                    End Select

                End If

            End If

        Catch ex As Exception
            errorMessage &= stringServer.ResourceString("UnableToWriteSimulationResults")
        End Try

        '   Reset the Excel interface state
        interfaceState.Restore(g_ExcelApplication)

        If Not String.IsNullOrEmpty(errorMessage) Then
            ' Wraps the workbook name and the collected part messages into one displayable
            ' exception.
            errorMessage = stringServer.ResourceString("UnableToWriteRiskInformation", p_RiskWB.Workbook.Name,
                             errorMessage)

            Throw New PalDisplayableException(errorMessage)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing, meaning do not save, when there are no results, the workbook has none, they
    ''' were already saved externally, the preference is NeverSave, or the user declined for this
    ''' simulation GUID. Otherwise it picks the workbook or asks the user through a dialog.
    ''' </summary>
    Public Shared Function GetSimulationResultsStorageSettingsInteractive(p_RiskWB As Main.RiskWorkbook,
                                                                          p_SimResults As Main.SimulationResults) _
                            As SimulationDataStorageSettings
        If g_Simulation.Results Is Nothing Then Return Nothing

        If Not g_Simulation.Results.WorkbookHasResults(p_RiskWB.Workbook) Then Return Nothing
        If g_Simulation.Results.HasBeenSavedToExternalFile Then Return Nothing

        If g_Context.Preferences.ResultsStorage = ResultsStorage.NeverSave Then Return Nothing

        If p_RiskWB.UserDeclineSaveResultsForSimulationGUID = p_SimResults.SimulationGUID Then Return Nothing
        Dim ResultsSize As Long = g_Context.NativeContext.EstimateResultsFileSize()
        '   If the results are smaller than the maximum file size, save to the workbook
        If (g_Context.Preferences.ResultsStorage = ResultsStorage.SaveInWorkbook) And (ResultsSize < 200 * 1024 * 1024) Then
            Return New SimulationDataStorageSettings(p_RiskWB.Workbook, ResultsStorage.SaveInWorkbook, Nothing, ResultsSize)
        End If

        '   Case 1: Simulation potentially modifies the location
        '   SimUuid is in the workbook, Storage is there, location is where they are
        '                                               current, leave there.
        '   SimUuid is NOT in the workbook
        '       Storage is there, leave it there.
        '       Storage is NOT there
        '           If current size < 200MB, make location Workbook, save
        '           If current size >=200MB, make location External file, ask for file after save dialog and save
        If p_RiskWB.SimulationDataExistsInWorkbook(p_SimResults.NativeResults.SimulationGUID) Then
            ' Results already stored in the workbook for this simulation stay there, with no size
            ' check.
            Return New SimulationDataStorageSettings(p_RiskWB.Workbook, ResultsStorage.SaveInWorkbook, Nothing, ResultsSize)
        End If

        Dim simDataStorageSettings As SimulationDataStorageSettings = p_RiskWB.SimulationDataStorageSettings
        ' Example: 250 MB of results with a workbook location is switched to an external file
        ' before the dialog is shown.
        If (ResultsSize >= 200 * 1024 * 1024) And (simDataStorageSettings.Location = ResultsStorage.SaveInWorkbook) Then
            simDataStorageSettings.Location = ResultsStorage.SaveToExternalFile
        End If
        '   Perform the dialog that determines where to save the results.
        SaveSimulationDataDialogController.Display(simDataStorageSettings, ResultsSize)
        If simDataStorageSettings.Location = ResultsStorage.NeverSave Then
            ' Recording the GUID makes later saves of the same results return Nothing at the
            ' earlier check without asking again.
            p_RiskWB.UserDeclineSaveResultsForSimulationGUID = p_SimResults.SimulationGUID
        End If
        ' Keeps the chosen settings on the workbook so they are the starting point for the next
        ' dialog.
        p_RiskWB.SimulationDataStorageSettings = simDataStorageSettings
        Return simDataStorageSettings
    End Function


End Class
