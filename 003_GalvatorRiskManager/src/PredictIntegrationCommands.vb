Imports System.IO
Imports Galvator.DT.Core
Imports Galvator.DT.Core.WebUtil
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Xls = Microsoft.Office.Interop.Excel
Imports Ext = Galvator.Risk.Main

''' <summary>
''' These commands share login, API client, download path and notification state through Shared
''' fields. The state lasts for the session and is common to every workbook.
''' </summary>
Public Class PredictIntegrationCommands
    Private Shared s_SkipPredictFileNotification As Boolean  'Skips the notification dialog for 1hr before re-showing the message
    Private Shared s_FilePath As String  'file path to the downloaded file to be imported
    Private Shared s_LoginData As PredictLoginData 'preserve the login info entered (or fetched from Storage) during this session
    Private Shared s_ApiClient As PredictApiClient  'share the apiClient wherever possible during this session

    Public Shared Sub UploadCRAModelResults()
        g_Context.DebugLog.WriteText("UploadCRAModelResults - Entered", True)

        Try
            'first, get the current wb and model results
            Dim xlWb = g_Context.ExcelApplication.ActiveWorkbook
            Dim simResults = g_Context.SimulationResults
            'before anything - do validation 
            ValidateWorkbook(xlWb)
            ' Both checks run before any dialog is shown, so an invalid workbook or missing
            ' results stop the command before the user is asked to sign in.
            ValidateSimulation(xlWb, simResults)

            'get login info first - to avoid including it in the config pages
            Dim helper As New PredictExcelHelper
            Dim xlConfigSheet = PredictExcelHelper.GetXLSheet(xlWb, PredictIntegrationSheet.CraConfig)
            Dim login = helper.ReadLoginData(xlConfigSheet, Nothing)

            'compare host and user - if both are equal,
            'then we do not need to to reenter the login info when return to this dialog 
            If login.Host = s_LoginData.Host And
                login.User = s_LoginData.User Then

                'the password - overwrite with repopulated password (otherwise the password asterisks muck up the login field) 
                login.Password = s_LoginData.Password
            End If
            Dim dialogLoginOK As Boolean = PredictLoginDialogController.Display(login)
            If dialogLoginOK = False Then Return
            ' The login is kept for the session only after the dialog is confirmed. A cancelled
            ' dialog leaves the previous login in place.
            s_LoginData = login

            'translate all the config data (sheets) and the model results into a single data object
            Dim uploadData = helper.FillCostAnalysisData(g_Context, xlConfigSheet)
            'show config form with below fields and pass it uploadData
            Dim displayUploadDialog As Boolean = PredictUploadDataDialogController.Display(uploadData)
            If displayUploadDialog = False Then Return

            'call the api if we are good
            CreateOrUpdateApiClient(s_ApiClient, login)
            'display a loading window
            Dim loadingWindowTitle = g_Context.ResourceString(LocalizedStringCategory.General,
                                                              "PredictIntegrationCommands_LoadingWindow_Title")
            Dim loadingWindowDescription = g_Context.ResourceString(LocalizedStringCategory.General,
                                                                    "PredictIntegrationCommands_LoadingWindow_Description")
            Dim loadingWindow = g_Context.ShowSimpleLoadingWindow(loadingWindowTitle, loadingWindowDescription)

            Dim putReturn As Ext.PredictJSON.CostAnalysisData = Nothing
            Dim putTask = Task.Run(Async Function()
                                       putReturn = Await s_ApiClient.UpdateAnalysisDataByCost(uploadData)
                                   End Function)
            ' Waiting with a blocking call here would freeze Excel and the loading window. Pumping
            ' messages every 50 ms keeps the UI responsive while the request runs on a thread-pool
            ' thread.
            Do While putTask.IsCompleted = False
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            loadingWindow.Close()
            ' GetAwaiter().GetResult() rethrows the task's own exception rather than an
            ' AggregateException, so a PalHttpClientException from the upload still reaches the
            ' matching Catch below. The window is closed first so that it does not stay open when
            ' the upload fails.
            putTask.GetAwaiter().GetResult()
            ' Metadata, the success message and telemetry are written only when the service
            ' returns an etag. Any other response ends the command silently.
            If putReturn?.etag IsNot Nothing Then
                'write out metadata
                helper.WriteUploadMetadata(xlConfigSheet, putReturn)
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.General, "PredictIntegrationCommands_Update_Successful"))
                g_Context.Telemetry.RecordEvent_PredictUpload()
            End If

        Catch ex As PalHttpClientException
            'PredictApiClient.CustomizeException(g_Context, ex.GetBaseException) would give the direct message of the exception
            g_Context.DebugLog.WriteText($"UploadCRAModelResults - PalHttpClientException: {ex.Message}", False)
            ' HTTP failures are replaced by the customized exception. Every other exception is
            ' rethrown unchanged with Throw, which keeps its stack trace.
            Throw PredictApiClient.CustomizeException(g_Context, ex)
        Catch ex As Exception
            g_Context.DebugLog.WriteText($"UploadCRAModelResults - Exception: {ex.Message}", False)
            Throw
        Finally
            ' This runs on every exit, including the early Returns after a cancelled dialog.
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub


    Public Shared Sub DisplayImportCRAModelDialog()
        g_Context.DebugLog.WriteText("DisplayImportCRAModelDialog - Entered", True)

        Try
            'get login info
            Dim dialogLoginOK As Boolean = PredictLoginDialogController.Display(s_LoginData)
            If dialogLoginOK = False Then Return
            CreateOrUpdateApiClient(s_ApiClient, s_LoginData)

            'Get Folders data and Units by cost
            'these are the only extracts that WPA needs from Cloud to populate the Import drop downs
            Dim foldersData As Ext.PredictJSON.Folders = Nothing
            Dim unitsData As Ext.PredictJSON.Units = Nothing

            Dim loadingWindowTitle = g_Context.ResourceString(LocalizedStringCategory.General,
                                                                "PredictIntegrationCommands_LoadingWindow_Title")
            Dim loadingWindowDescription = g_Context.ResourceString(LocalizedStringCategory.General,
                                                                    "PredictIntegrationCommands_LoadingWindow_Description")
            Dim loadingWindow = g_Context.ShowSimpleLoadingWindow(loadingWindowTitle, loadingWindowDescription) 'sets Loading title and description

            ' Folders and units are requested one after the other inside a single task, so a
            ' failure in GetFolders skips the units request.
            Dim foldersTask = Task.Run(Async Function()
                                           foldersData = Await s_ApiClient.GetFolders
                                           unitsData = Await s_ApiClient.GetUnitsByCost() 'setup to pull by cost because Service Actual Cost now used as default field (as of Oct 2023)
                                       End Function)
            Do While foldersTask.IsCompleted = False
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            loadingWindow.Close()
            foldersTask.GetAwaiter().GetResult()

            'show config form with below fields and allow user to specify where to extract the file
            Dim displayIngestDialog As Boolean = PredictImportCRAModelDialogController.Display(foldersData, unitsData,
                                                                                   s_FilePath)
            If displayIngestDialog = False Then
                Return
            End If

            'the asynchronous version is enqueued - user is to check message to see when it comes down
            g_Context.DisplayAppMessage($"{g_Context.ResourceString(LocalizedStringCategory.General, "PredictIntegrationCommands_Message_ImportWillBeQueued")}")
            ' This task is not awaited, so the command returns before the download finishes. Its
            ' errors are reported only by the continuation below and never reach the Catch blocks
            ' of this method.
            Dim importTask = Task.Run(Async Function()
                                          'going to manually build the structure - importing into the one analysis that we exported - the singleton
                                          'Trust the user -> use the specified name as is and if a folder exists, then so much the better 
                                          Dim generateExportData As New Ext.PredictJSON.GenerateExportData() With {.folder = foldersData.selectedFolderId,
                                                                                                                   .unit = unitsData.selectedUnitId}
                                          Await s_ApiClient.DownloadFile(generateExportData, s_FilePath)
                                      End Function)
            ' The continuation runs on the synchronization context captured here, so the message
            ' and telemetry calls do not run on a thread-pool thread. A failed download sets the
            ' skip flag, so CheckIfPredictFileIsAvailable offers nothing. A successful one clears
            ' it, so the new file can be offered.
            importTask.ContinueWith(Sub(x As Task)
                                        If x.IsFaulted Then
                                            s_SkipPredictFileNotification = True
                                            Dim ex = PredictApiClient.CustomizeException(g_Context, x.Exception.GetBaseException)
                                            g_Context.DisplayAppMessage(ex.Message)
                                        Else
                                            s_SkipPredictFileNotification = False
                                            g_Context.Telemetry.RecordEvent_PredictImport()
                                        End If
                                    End Sub, TaskScheduler.FromCurrentSynchronizationContext())

        Catch ex As PalHttpClientException
            'PredictApiClient.CustomizeException(g_Context, ex.GetBaseException) would give the direct message of the exception
            g_Context.DebugLog.WriteText($"DisplayImportCRAModelDialog - PalHttpClientException: {ex.Message}", False)
            Throw PredictApiClient.CustomizeException(g_Context, ex)
        Catch ex As Exception
            g_Context.DebugLog.WriteText($"DisplayImportCRAModelDialog - Exception: {ex.Message}", False)
            Throw
        Finally
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Public Shared Function CheckIfPredictFileIsAvailable() As Boolean
        'We wish to avoid unnecessary repeated messaging - so there is a longish wait after user turns down 
        'downloaded file notificaiton by clicking NO
        'Predict Filenames have GUIDs in them to give them uniqueness so collisions at the filelevel - can't happen
        'But there may be collisions in Workbook names - so we need to verify that there is no workbook before deciding 
        'that there is "unopened file"
        Dim returnn = False
        ' This returns True only when the flag is clear, the file exists and no known workbook
        ' matches its file name. A match means the file is already open, so the flag is set and
        ' later checks return False at once.
        If s_SkipPredictFileNotification = False AndAlso FileUtil.FileExists(s_FilePath) Then
            Dim PredictWb As Xls.Workbook = XLWorkbook.FromName(g_ExcelApplication, Path.GetFileName(s_FilePath))
            If g_Context.KnownWorkbooks.Contains(PredictWb) Then
                s_SkipPredictFileNotification = True
            Else
                returnn = True
            End If
        End If
        Return returnn
    End Function

    Public Shared Sub OpenPredictFile(p_SkipNotificationOnly As Boolean)
        ' The flag is set even when the file is opened, so the notification is not raised again
        ' for the same download.
        s_SkipPredictFileNotification = True
        If p_SkipNotificationOnly = False Then
            g_ExcelApplication.Workbooks.Open(s_FilePath)
        End If

    End Sub

    ''' <summary>
    ''' p_ApiClient is ByRef so the caller's shared field receives the replacement. The old client
    ''' is disposed before it is replaced, and an existing client is reused while it still holds the
    ''' same login.
    ''' </summary>
    Private Shared Sub CreateOrUpdateApiClient(ByRef p_ApiClient As PredictApiClient, p_Login As PredictLoginData)
        Dim createNewApiClient As Boolean
        If p_ApiClient Is Nothing Then
            createNewApiClient = True
        Else
            If s_ApiClient.HasLoginData(p_Login) = False Then
                createNewApiClient = True
            End If
        End If
        If createNewApiClient Then
            p_ApiClient?.Dispose()
            p_ApiClient = New PredictApiClient(g_Context, p_Login)
        End If
    End Sub

    ''' <summary>
    ''' Every sheet in the enum must exist, and each of its required names must exist on that sheet
    ''' and resolve to a range. The first failure throws a displayable exception.
    ''' </summary>
    Private Shared Sub ValidateWorkbook(p_WB As Xls.Workbook)
        For Each sheetRef As PredictIntegrationSheet In [Enum].GetValues(GetType(PredictIntegrationSheet))
            Dim xlSheet As Xls.Worksheet = PredictExcelHelper.GetXLSheet(p_WB, sheetRef)
            If xlSheet Is Nothing Then
                Dim exMsg = GetMessageString("InvalidWorkbook")
                Throw New PalDisplayableException(exMsg)
            End If
            Dim xlNames = PredictExcelHelper.GetXLNames(sheetRef)
            For Each xlName As String In xlNames
                If XLWorksheet.DefinedNameExists(xlSheet, xlName, False) = False Then
                    Dim exMsg = GetMessageString("MissingXLNameX", xlName)
                    Throw New PalDisplayableException(exMsg)
                End If
                Dim actualName = XLWorksheet.DefinedNameGetRange(xlSheet, xlName)
                If actualName Is Nothing Then
                    Dim exMsg = GetMessageString("InvalidXLNameX", xlName)
                    Throw New PalDisplayableException(exMsg)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Any exception from validation, not only the displayable ones, yields False.
    ''' </summary>
    Public Shared Function IsValidWorkbook(p_WB As Xls.Workbook) As Boolean
        Try
            ValidateWorkbook(p_WB)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub RewriteFormulas(p_WB As Xls.Workbook)
        'Predict formulas can have non-US formula markup if take certain paths - 
        'either through Predict Integration Commands calls (including through Solver) 
        'or by via VBA. Using a WPA'SetFormulaXObject methodology ensures that the desired standardization of the markup 
        'to US locale (compatible with Predict API)
        If XLWorkbook.DefinedNameGetNumericBoolean(p_WB, "__Predict_Formulas_Rewritten", False) = False Then
            'I think that the script/solver path - may generate the discouraged non-US syntax
            'rewrite the formulas because they may have been contaminated
            Dim formulaRewritePerformed As Boolean = False
            For Each sheetRef As PredictIntegrationSheet In [Enum].GetValues(GetType(PredictIntegrationSheet))
                Dim xlSheet = PredictExcelHelper.GetXLSheet(p_WB, sheetRef)
                If xlSheet IsNot Nothing Then
                    Dim xlSheetRange As Xls.Range = XLWorksheet.UsedRange(xlSheet, False)
                    If xlSheetRange IsNot Nothing Then
                        ' Reading the used range's formulas and writing them straight back
                        ' rewrites every formula on the sheet in one pass.
                        Dim formulaXObject = XLRange.GetFormulaXObjectLocal(g_Context, xlSheetRange)
                        XLRange.SetFormulaXObjectLocal(g_Context, xlSheetRange, formulaXObject)
                        formulaRewritePerformed = True
                    End If
                End If
            Next
            If formulaRewritePerformed Then
                XLWorkbook.DefinedNameSetNumericBoolean(p_WB, "__Predict_Formulas_Rewritten", True)
            End If

        End If
    End Sub

    Private Shared Sub ValidateSimulation(p_WB As Xls.Workbook, p_SimResults As SimulationResults)
        'validate that there are any results in App
        If p_SimResults Is Nothing OrElse p_SimResults.IsWhatIfAnalysis Then
            Throw New PalDisplayableException(GetMessageString("NoSimulationResults"))
        End If
        'validate that results are from simulations of this workbook
        If p_SimResults.Workbooks.Any(Function(x) x.Name.Equals(p_WB.Name, StringComparison.InvariantCultureIgnoreCase)) = False Then
            Throw New PalDisplayableException(GetMessageString("InvalidSimulationResults"))
        End If

        Dim xlSheet As Xls.Worksheet = PredictExcelHelper.GetXLSheet(p_WB, PredictIntegrationSheet.CraConfig)
        Dim xlOutputRange = XLWorksheet.DefinedNameGetRange(xlSheet, "__Predict_Col_Output")

        'verify Output range - needed for import
        If xlOutputRange Is Nothing Then
            Dim exMsg = GetMessageString("NoOutputResults")
            Throw New PalDisplayableException(exMsg)
        End If
        'ensure that each Output Cell has a simulated Result 
        For Each xlCell As Xls.Range In xlOutputRange.Cells
            If p_SimResults.SimulatedResultReferenceFromCell(xlCell,
                                                             SimulatedResultReferenceType.SimulatedOutput,
                                                             -1, 0, False) Is Nothing Then
                Dim exMsg = GetMessageString("NoOutputResults")
                Throw New PalDisplayableException(exMsg)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The partial key gets a fixed prefix, e.g. "InvalidWorkbook" becomes
    ''' "PredictIntegrationCommands_Message_InvalidWorkbook".
    ''' </summary>
    Private Shared Function GetMessageString(p_PartialResourceKey As String,
                                             Optional p_SubstitutionArg0 As String = Nothing,
                                             Optional p_SubstitutionArg1 As String = Nothing,
                                             Optional p_SubstitutionArg2 As String = Nothing,
                                             Optional p_SubstitutionArg3 As String = Nothing) _
                                            As String
        Return g_Context.ResourceString(LocalizedStringCategory.General,
                                        $"PredictIntegrationCommands_Message_{p_PartialResourceKey}",
                                        p_SubstitutionArg0,
                                        p_SubstitutionArg1,
                                        p_SubstitutionArg2,
                                        p_SubstitutionArg3)
    End Function

End Class
