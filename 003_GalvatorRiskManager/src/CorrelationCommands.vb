' Handles the spreadsheet commands for correlations: opening the editor to add or edit a
' correlation matrix or copula from the Excel selection, building repeated matrix correlations,
' removing a correlation, fitting a copula, and switching all correlations on or off. The add,
' repeated and remove paths follow the same order. They make sure the shared model scan in
' g_Context is current and unprotect the model worksheets through g_SRAMain. They then resolve the
' selection to an existing CorrelationDefinition or a list of new attachment inputs and run a
' dialog. In Finally they restore sheet protection only when UnprotectAllSRAModelWS returned True.
' The parameterless remove command and DisplayCorrelationEditor are selection guards in front of
' the range-based handlers.
Imports System.Collections.Generic
Imports System.Threading

Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class CorrelationCommands

    ''' <summary>
    ''' Entry point for the add/edit correlation command. It rejects an empty selection or one with
    ''' more cells than the dialog for this method allows, then hands the range to
    ''' HandleAddOrEditCorrelationCommandForSelectedRange and returns its result.
    ''' </summary>
    Public Shared Function DisplayCorrelationEditor(p_CorrelationMethod As CorrelationMethod, _
                                                    p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions) As Boolean
        ' Note: This differs from some similar editing dialogs in this class, in that if
        ' the current selection doesn't reference an existing correlation attachment then
        ' this function will test whether the current selection is entirely linked, and
        ' if so, will display the correlation manager with this selection pre-chosen.

        Dim l_CurrentSelection As Excel.Range = XLApplication.SelectionRange(g_Context.ExcelApplication)
        If l_CurrentSelection Is Nothing Then Return (False)

        Dim sr As New StringServer(LocalizedStringCategory.DialogsM, _
                                   "Correlation_CorrelationCommands", _
                                   g_Context.Language)

        ' if more cells selected than allowed per copula/matrix, prompt section resize
        Dim l_MaxCorrelations As Integer = CorrelationDefinition.MaxNumAttachmentsInInterface(p_CorrelationMethod)

        ' The cap comes from CorrelationDefinition.MaxNumAttachmentsInInterface for the method. An
        ' oversized selection never reaches the dialog; the user is told to enter the correlation
        ' in Excel instead.
        If l_CurrentSelection.Cells.Count > l_MaxCorrelations Then

            Dim l_PreMessage As String = ""
            ' The copula message is chosen by method alone. For a matrix, the message depends on
            ' the function type. An Unspecified type gets a generic message here, but when the
            ' selection is within the cap it reaches the handler below, which throws a
            ' PalException for it.
            If p_CorrelationMethod = CorrelationMethod.Copula Then
                ' "N0" formats the count with group separators and no decimals, so a cap of 2000
                ' reads as "2,000" under an English culture.
                l_PreMessage = sr.ResourceString("AtMostXInputsCanBeCorrelatedUsingCopulaDialog", l_MaxCorrelations.ToString("N0"))
            Else
                Select Case p_TypeOfCorrelatedFunctions
                    Case TypeOfCorrelatedFunctions.RegularDistribution
                        l_PreMessage = sr.ResourceString("AtMostXInputsCanBeCorrelatedUsingMatrixDialog", l_MaxCorrelations.ToString("N0"))
                    Case TypeOfCorrelatedFunctions.TimeSeries
                        l_PreMessage = sr.ResourceString("AtMostXInputsCanBeCorrelatedUsingTimeSeriesCorrelationDialog", l_MaxCorrelations.ToString("N0"))
                    Case TypeOfCorrelatedFunctions.Unspecified
                        l_PreMessage = sr.ResourceString("AtMostXInputsCanBeCorrelatedUsingDialog", l_MaxCorrelations.ToString("N0"))
                End Select
            End If

            g_Context.DisplayAppMessage(l_PreMessage & " " + sr.ResourceString("YouMayEnterCorrelationInExcel"))
            Return (False)
        End If

        Return (HandleAddOrEditCorrelationCommandForSelectedRange(p_CorrelationMethod, l_CurrentSelection, p_TypeOfCorrelatedFunctions))
    End Function
    ''' <summary>
    ''' Resolves the selection either to an existing definition to edit or to new attachment inputs
    ''' for a fresh definition. It builds the definition if needed and shows
    ''' DefineCopulaDialogController, returning True only when that dialog ends with OK. It returns
    ''' False when validation fails, the user declines a method switch, or the options dialog is
    ''' cancelled.
    ''' </summary>
    Public Shared Function HandleAddOrEditCorrelationCommandForSelectedRange(p_CorrelationMethod As CorrelationMethod, currentSelection As Excel.Range, _
                                                                             p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions) As Boolean
        ' Note: This differs from some similar editing dialogs in this class, in that if
        ' the current selection doesn't reference an existing correlation attachment then
        ' this function will test whether the current selection is entirely linked, and
        ' if so, will display the correlation manager with this selection pre-chosen.
        Dim l_OldSheetProtectionState As Boolean
        Try
            Dim l_AttachmentIndex As Integer = 0    ' which attachment was selected
            ' The function type must be concrete, because it drives both the compatibility test
            ' and the type of matrix that is created.
            If p_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.Unspecified Then Throw New PalException("The type of correlated functions must be specified.")

            Dim sr As New StringServer(LocalizedStringCategory.DialogsM, _
                                       "Correlation_CorrelationCommands", _
                                       g_Context.Language)

            ' need scan to check if selection references one or more existing correlation attachments.
            If g_Context.ModelScan Is Nothing OrElse g_Context.ModelScan.IsReadOnly = True Then
                ' A missing or read-only scan is refreshed first, because the compatibility test
                ' below reads existing correlation attachments from it.
                g_Context.PerformModelScan(True, True, False, False)
            End If
            If Not (g_SRAMain Is Nothing) Then
                ' The returned flag records whether sheets were unprotected; the Finally block
                ' uses it to decide whether protection must be put back.
                l_OldSheetProtectionState = g_SRAMain.UnprotectAllSRAModelWS()
            End If

            Dim l_CorrDef As CorrelationDefinition = Nothing
            Dim l_NewAttachmentSpecificationList As List(Of CorrelationAttachmentInput) = Nothing
            ' This call shows its own messages on failure. On success it fills either l_CorrDef,
            ' with the definition the selection already belongs to, or
            ' l_NewAttachmentSpecificationList, with inputs for a new one.
            If Not CorrelationDefinition.TestCompatibilityOfSelectedRangeWithTypeOfRequestedCorrelationDialog_ShowMessages _
                        _
                        (g_Context, currentSelection, p_CorrelationMethod, p_TypeOfCorrelatedFunctions, True, _
                         l_NewAttachmentSpecificationList, l_CorrDef) Then Return (False)

            If Not (l_CorrDef Is Nothing) Then
                ' When the selection belongs to a definition of the other method, a Yes drops that
                ' definition. Execution then falls through to build a new one of the requested
                ' method from the inputs gathered by the compatibility test. A No stops with
                ' False.
                If p_CorrelationMethod = CorrelationMethod.Matrix AndAlso l_CorrDef.CorrelationMethod = CorrelationMethod.Copula Then
                    '' confirm with user, switch from Copula to 
                    If g_Context.DisplayAppYesNoQuery(sr.ResourceString("ConfirmSwitchToUseMatrix")) Then
                        l_CorrDef = Nothing
                    Else
                        Return (False)
                    End If
                ElseIf p_CorrelationMethod = CorrelationMethod.Copula AndAlso l_CorrDef.CorrelationMethod = CorrelationMethod.Matrix Then
                    'Confirm with user, switch from Matrix to Copula
                    If g_Context.DisplayAppYesNoQuery(sr.ResourceString("ConfirmSwitchToUseCopula")) Then
                        l_CorrDef = Nothing
                    Else
                        Return (False)
                    End If
                Else
                    'Return the attachment index
                    If Not l_CorrDef.Attachments Is Nothing AndAlso l_CorrDef.Attachments.Count > 1 Then
                        Dim l_AttachmentIndexResult As Integer = -1
                        If l_CorrDef.Attachments.HasAttachmentInRange(currentSelection, l_AttachmentIndexResult) Then
                            ' The index is used only when it falls within the attachment count, so
                            ' a not-found result (-1) or an out-of-range value leaves the editor
                            ' on attachment 0.
                            If l_AttachmentIndexResult >= 0 AndAlso l_AttachmentIndexResult < l_CorrDef.Attachments.Count Then l_AttachmentIndex = l_AttachmentIndexResult
                        End If
                    End If

                    ' Clearing the list marks this as an edit of the existing definition rather
                    ' than a new build.
                    l_NewAttachmentSpecificationList = Nothing
                End If
            End If

            ' The options dialog is shown only when there is neither a definition nor any inputs.
            ' It fills the list and the definition through its ByRef arguments.
            If l_CorrDef Is Nothing And (l_NewAttachmentSpecificationList Is Nothing OrElse l_NewAttachmentSpecificationList.Count = 0) Then
                '' populating info for creating a new correlation definition, but have
                '' nothing yet to populate (i.e. no list.)
                Select Case _
                    CopulaOptionsDialogController.Display(CopulaOptionsDialogMode.NewCopula, currentSelection, Nothing, _
                                CorrelationDefinition.MaxNumAttachmentsInInterface(p_CorrelationMethod), _
                                p_CorrelationMethod, _
                                p_TypeOfCorrelatedFunctions, _
                                l_NewAttachmentSpecificationList, l_CorrDef)

                    Case CopulaOptionsDialogResult.Cancelled
                        Return (False)

                    ' An empty list lets a definition be created with no inputs yet; the sizing
                    ' below still yields at least 2.
                    Case CopulaOptionsDialogResult.NewDefitionWithoutInputsRequested
                        ' if there is no specific attachment passed in, create an empty list to pass inputs to.
                        ' (Does not apply to reopening an existing copula def for editing.)
                        l_NewAttachmentSpecificationList = New List(Of CorrelationAttachmentInput)

                End Select
            End If

            Dim l_NewAttachmentInstanceCollection As CorrelationAttachmentInstanceCollection

            ' Still no definition means a new one is built. All the gathered inputs go into one
            ' attachment instance with an empty name, and the definition gets a default name that
            ' the active workbook doesn't use yet.
            If l_CorrDef Is Nothing Then
                ' creating a definition from scratch
                Dim l_DefaultAttachmentName As String = ""
                Dim l_DefaultCorrelationName As String

                Dim l_NewAttachmentInstance As New CorrelationAttachmentInstance(g_Context, l_NewAttachmentSpecificationList, l_DefaultAttachmentName)

                l_NewAttachmentInstanceCollection = New CorrelationAttachmentInstanceCollection
                l_NewAttachmentInstanceCollection.Add(l_NewAttachmentInstance)

                l_DefaultCorrelationName = CorrelationDefinition.UnusedDefaultCorrelationName(g_Context, p_CorrelationMethod, _
                                                                 g_Context.ExcelApplication.ActiveWorkbook)

                If p_CorrelationMethod = CorrelationMethod.Matrix Then
                    ' The matrix size is the input count but never below 2. For example, 0 or 1
                    ' inputs give a 2x2 matrix, and 5 inputs give 5x5.
                    l_CorrDef = CorrelationDefinition.CreateNewCorrelationMatrix(g_Context, p_TypeOfCorrelatedFunctions, l_DefaultCorrelationName, _
                                                    False, Math.Max(l_NewAttachmentSpecificationList.Count, 2), _
                                                    l_NewAttachmentInstanceCollection, Nothing, Nothing, _
                                                    Nothing, Nothing, _
                                                    True, "")
                Else
                    ' A new copula uses the Cook_Johnson type, the same minimum size of 2 and the
                    ' value 2.0.
                    l_CorrDef = CorrelationDefinition.CreateNewArchimedeanCopula(g_Context, l_DefaultCorrelationName, False, Nothing, _
                                                        CopulaType.Cook_Johnson, Math.Max(l_NewAttachmentSpecificationList.Count, 2), 2.0, _
                                                        l_NewAttachmentInstanceCollection)
                End If

            End If

            ' now edit the correlation definition accordingly

            Dim l_Result As DefineCopulaDialogController.DefineCopulaDialogResult = DefineCopulaDialogController.Display(l_CorrDef, p_TypeOfCorrelatedFunctions, _
                                                                                                                   l_AttachmentIndex)
            Return (l_Result = DefineCopulaDialogController.DefineCopulaDialogResult.OK)

        Catch ex As Exception
            ' Throw rethrows the original exception with its stack intact; the Finally block still
            ' runs first.
            Throw

        Finally
            ' Protection is restored only when this call unprotected the sheets, so sheets that
            ' were already unprotected are left that way.
            If l_OldSheetProtectionState Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds a matrix correlation over regular distributions that repeats across several
    ''' attachment instances. If the selection already belongs to a definition, that definition is
    ''' opened in the editor instead and no repeated correlation is created.
    ''' </summary>
    Public Shared Sub HandleAddRepeatedCorrelationCommand()
        ' Note: This differs from some similar editing dialogs in this class, in that if
        ' the current selection doesn't reference an existing correlation attachment then
        ' this function will test whether the current selection is entirely linked, and
        ' if so, will display the correlation manager with this selection pre-chosen.
        Dim l_OldSheetProtectionState As Boolean
        Try
            Dim l_CurrentSelection As Excel.Range = XLApplication.SelectionRange(g_Context.ExcelApplication)
            If l_CurrentSelection Is Nothing Then Return

            ' need scan to check whether selection references one or more existing correlation attachments.
            If g_Context.ModelScan Is Nothing OrElse g_Context.ModelScan.IsReadOnly = True Then
                g_Context.PerformModelScan(True, True, False, False)
            End If
            If Not (g_SRAMain Is Nothing) Then
                l_OldSheetProtectionState = g_SRAMain.UnprotectAllSRAModelWS()
            End If

            Dim l_CorrDef As CorrelationDefinition = Nothing
            Dim l_NewAttachmentSpecificationList As List(Of CorrelationAttachmentInput) = Nothing
            ' Unlike the add/edit path, this call always uses Matrix with RegularDistribution and
            ' passes False for the flag that the add/edit path sets to True.
            If Not CorrelationDefinition.TestCompatibilityOfSelectedRangeWithTypeOfRequestedCorrelationDialog_ShowMessages _
                        _
                        (g_Context, l_CurrentSelection, CorrelationMethod.Matrix, TypeOfCorrelatedFunctions.RegularDistribution, _
                         False, _
                         l_NewAttachmentSpecificationList, l_CorrDef) Then Return

            If Not (l_CorrDef Is Nothing) Then
                ' call the add copula dialog instead
                DefineCopulaDialogController.Display(l_CorrDef, TypeOfCorrelatedFunctions.RegularDistribution)
                Return
            End If

            ' Selection.Count counts cells, so any single-cell selection is replaced by Nothing
            ' before the dialog.
            If l_CurrentSelection.Count < 2 Then
                ' if selection contains just a single cell, use the first row instead.
                l_CurrentSelection = Nothing
            End If

            Dim l_RepeatedCorrelationLayout As RepeatedCorrelationLayout
            Dim l_IndexOffset As Integer
            Dim l_RepeatedCorrelationInstanceNames As RepeatedCorrelationInstanceNames
            Dim l_INamesAsStr As List(Of String) = Nothing
            Dim l_AttachmentRange As List(Of List(Of CorrelationAttachmentInput))

            ' Use the repeated correlation dialog to decide on a set of attachment ranges
            l_AttachmentRange = RepeatedCorrelationOptionsDialogController.Display(l_CurrentSelection, 2000, _
                                                                                  CorrelationMethod.Matrix, _
                                                                                  Nothing, _
                                                                                  l_RepeatedCorrelationLayout, _
                                                                                  l_RepeatedCorrelationInstanceNames, _
                                                                                  l_INamesAsStr)

            If l_AttachmentRange Is Nothing OrElse l_AttachmentRange.Count = 0 Then
                'dialog was cancelled or otherwise returned empty
                Return
            End If

            ' Create the correlation attachments using the specifications
            Dim l_NewAttachmentInstanceCollection As New CorrelationAttachmentInstanceCollection
            Dim l_NewAttachmentInstanceName As String
            ' With integer naming, l_IndexOffset starts at 0 and is incremented before use, so
            ' three ranges are named "1", "2" and "3". Otherwise the i-th string name is used, so
            ' l_INamesAsStr must have at least one entry per range.
            For i = 0 To l_AttachmentRange.Count - 1
                If l_RepeatedCorrelationInstanceNames = RepeatedCorrelationInstanceNames.Integers Then
                    l_IndexOffset = l_IndexOffset + 1
                    l_NewAttachmentInstanceName = (l_IndexOffset).ToString()
                Else
                    l_NewAttachmentInstanceName = l_INamesAsStr(i)
                End If

                ' Each name goes through StringToInstanceNameFormula before it is stored on the
                ' instance.
                l_NewAttachmentInstanceCollection.Add(New CorrelationAttachmentInstance(g_Context, _
                        l_AttachmentRange(i), _
                        CorrelationDefinition.StringToInstanceNameFormula(l_NewAttachmentInstanceName)))
            Next

            ' Create the correlation definition
            Dim l_DefaultCorrelationName As String
            l_DefaultCorrelationName = CorrelationDefinition.UnusedDefaultCorrelationName(g_Context, CorrelationMethod.Matrix, _
                                                                                          g_Context.ExcelApplication.ActiveWorkbook)
            ' The matrix dimension is taken from the first instance's input count. For example,
            ' instances of 4 inputs each give a 4x4 matrix shared by every instance.
            l_CorrDef = CorrelationDefinition.CreateNewCorrelationMatrix(g_Context, TypeOfCorrelatedFunctions.RegularDistribution, l_DefaultCorrelationName, _
                                                                         False, l_AttachmentRange(0).Count, _
                                                                         l_NewAttachmentInstanceCollection, Nothing, Nothing, _
                                                                         Nothing, Nothing, _
                                                                         True, "")
            ' Edit the correlation definition accordingly
            DefineCopulaDialogController.Display(l_CorrDef, TypeOfCorrelatedFunctions.RegularDistribution)
        Catch ex As Exception
            Throw

        Finally
            If l_OldSheetProtectionState Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Removes the correlation that the current selection belongs to. Telemetry is recorded only
    ''' when a removal was confirmed and carried out.
    ''' </summary>
    Public Shared Function HandleRemoveCorrelationCommand() As Boolean

        Dim l_CurrentSelection As Excel.Range = XLApplication.SelectionRange(g_Context.ExcelApplication)
        If l_CurrentSelection Is Nothing Then Return (False)

        Dim l_RetVal As Boolean = HandleRemoveCorrelationCommandForSelectedRange(l_CurrentSelection)
        If l_RetVal Then g_Context.Telemetry.RecordEvent_Correlation_Remove()
        Return (l_RetVal)
    End Function

    ''' <summary>
    ''' Asks the user to confirm deleting the given definition from the model, using wording for a
    ''' matrix or a copula by its method. It returns True only when the user accepts and
    ''' DeleteFromModel has run. A Nothing definition shows a not-found message and returns False.
    ''' </summary>
    Public Shared Function HandleRemoveCorrelationCommand(p_CorrDefinition As CorrelationDefinition) As Boolean
        Dim sr As New StringServer(LocalizedStringCategory.DialogsM, _
                               "Correlation_CorrelationCommands", _
                               g_Context.Language)
        Dim message As String = ""
        If p_CorrDefinition Is Nothing Then
            g_Context.DisplayAppMessage(sr.ResourceString("NoCorrelationInfoFound"))
        Else
            If p_CorrDefinition.CorrelationMethod = CorrelationMethod.Matrix Then
                message = sr.ResourceString("ConfirmRemoveMatrixX", p_CorrDefinition.Name)
            Else
                message = sr.ResourceString("ConfirmRemoveCopulaX", p_CorrDefinition.Name)
            End If
            If g_Context.DisplayAppOKCancelQuery(message) Then
                p_CorrDefinition.DeleteFromModel()
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finds the definition that the range belongs to and passes it, or Nothing, to the
    ''' confirm-and-delete overload. It needs the same scan refresh and sheet unprotection as the
    ''' add paths, because the lookup reads the scan.
    ''' </summary>
    Public Shared Function HandleRemoveCorrelationCommandForSelectedRange(p_Range As Excel.Range) As Boolean
        Dim l_OldSheetProtectionState As Boolean
        Try
            'Get information
            If g_Context.ModelScan Is Nothing OrElse g_Context.ModelScan.IsReadOnly = True Then
                g_Context.PerformModelScan(True, True, False, False)
            End If
            If Not (g_SRAMain Is Nothing) Then
                l_OldSheetProtectionState = g_SRAMain.UnprotectAllSRAModelWS()
            End If
            ' Use selection to set the default correlation method and function
            Dim l_CorrDef As CorrelationDefinition = g_Context.ModelScan.GetModelCorrelationDefinition(p_Range)
            ' With no stored definition, the range is tried as a matrix of regular distributions
            ' and then as a time-series matrix. Each try uses a minimum of 1 and the matrix cap,
            ' and the first try that yields a definition wins.
            If l_CorrDef Is Nothing Then
                Dim l_corrName As String = Nothing

                ' If that isn't found, try the other
                g_Context.ModelScan.ConstructNewCorrelationAttachments(CorrelationMethod.Matrix, _
                                                                       TypeOfCorrelatedFunctions.RegularDistribution, _
                                                                       p_Range, _
                                                                       1, _
                                                                       CorrelationDefinition.MaxNumAttachmentsInInterface(CorrelationMethod.Matrix), _
                                                                       False, _
                                                                       l_CorrDef, l_corrName)

                If l_CorrDef Is Nothing Then
                    g_Context.ModelScan.ConstructNewCorrelationAttachments(CorrelationMethod.Matrix, _
                                                                           TypeOfCorrelatedFunctions.TimeSeries, _
                                                                           p_Range, _
                                                                           1, _
                                                                           CorrelationDefinition.MaxNumAttachmentsInInterface(CorrelationMethod.Matrix), _
                                                                           False, _
                                                                           l_CorrDef, l_corrName)
                End If
            End If
            ' A range that matches nothing still reaches the overload with Nothing, so the user
            ' sees the not-found message and False is returned.
            Return HandleRemoveCorrelationCommand(l_CorrDef)

        Catch ex As Exception
            Throw

        Finally
            If l_OldSheetProtectionState Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Runs the fit-copula workflow. The input dialog comes first. If results already exist they
    ''' are shown; otherwise the fit runs on a worker thread while a progress dialog is shown, and
    ''' the results window follows.
    ''' </summary>
    Public Shared Sub DisplayFitCopulaDialog(p_CopulaFitDefinition As CopulaFitDefinition)
        ' Note: this function accepts a copula fit definition, in case the user wants to
        ' analyze JCD data and use that data to define the fit input.)
        If p_CopulaFitDefinition Is Nothing Then
            ' A Nothing argument is replaced by a fresh definition so the dialog always has one to
            ' edit.
            p_CopulaFitDefinition = New CopulaFitDefinition(g_Context)
        End If

        Dim l_FitInfoResult As FitCopulaDialogResults = FitCopulaDialogController.Display(p_CopulaFitDefinition)
        ' A Nothing result ends the command before the definition's FitInput is touched.
        If l_FitInfoResult Is Nothing Then Return

        ' set the possibly modified fit input on the definition
        p_CopulaFitDefinition.FitInput = l_FitInfoResult.FitInput

        ' Existing fit information means no new fit is run; the stored results are shown as they
        ' are.
        If Not (l_FitInfoResult.FitInformation Is Nothing) Then
            ' there was already fit results in this definition... just show that info
            Dim l_ResultWindowController As New FitCopulaResultWindowController(p_CopulaFitDefinition, l_FitInfoResult.FitInformation)
            l_ResultWindowController.Display(Nothing)
            Return
        End If

        If l_FitInfoResult.FitInput Is Nothing Then Return

        ' Init runs on this thread before the worker starts, so the worker and the progress dialog
        ' begin from prepared state on the definition.
        p_CopulaFitDefinition.PerformFitInteractively_Init()

        ' The worker runs PerformFitInteractively_Worker on the same definition instance that the
        ' progress dialog and the results window read afterwards.
        Dim l_FitCopulaThread As New Thread(New ThreadStart(AddressOf p_CopulaFitDefinition.PerformFitInteractively_Worker))

        ' record time that we started the clock
        Dim l_RunStartTime As DateTime = Now
        l_FitCopulaThread.Start()
        ' display the progress dialog
        FitCopulaProgressDialogController.Display(p_CopulaFitDefinition)
        ' The end time is taken after the progress dialog call returns, so the measured span
        ' covers the worker start through the dialog's return.
        Dim l_RunEndTime As DateTime = Now

        ' The results window is told to show the run time only when DateDiff reports at least one
        ' minute between the start and end times.
        Dim l_ShowRunTime As Boolean = (DateDiff(DateInterval.Minute, l_RunStartTime, l_RunEndTime) >= 1)

        ' display the results window
        If Not (p_CopulaFitDefinition.FitResults Is Nothing) Then   'In case done timed out before results were available
            Dim l_ResultWindowController As New FitCopulaResultWindowController(p_CopulaFitDefinition, _
                                                                                p_CopulaFitDefinition.FitInput, p_CopulaFitDefinition.FitResults, l_ShowRunTime)
            l_ResultWindowController.Display(Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Flips between the two global states. Any state other than AllCorrelationsEnabled becomes
    ''' AllCorrelationsEnabled, and AllCorrelationsEnabled becomes AllCorrelationsDisabled.
    ''' </summary>
    Public Shared Sub ToggleDisableAllCorrelations()
        Dim l_IsEnabled As Boolean = g_Context.SimulationSettings.CorrelationEnabledState = CorrelationEnabledState.AllCorrelationsEnabled
        g_Context.SimulationSettings.CorrelationEnabledState = If(l_IsEnabled, CorrelationEnabledState.AllCorrelationsDisabled, CorrelationEnabledState.AllCorrelationsEnabled)
    End Sub

End Class
