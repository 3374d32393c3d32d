' Builds and runs the dialog that creates or edits a worksheet time-series function, then writes
' the result into Excel as an array formula. Display creates the form and controller. The
' constructor picks a default series range, suspends in-cell function error checking, builds the
' graph manager and, if the source cell already holds a time-series function, loads it for
' editing. Each view event (a distribution choice, a parameter edit or a range change) ends in
' UpdateDialog, which refreshes synchronized start values, the graph, the formula text and the
' cell callout, in that order. On OK, the finished formula is checked, translated to English and
' written over the series range, while m_Definitions keeps one definition per distribution seen
' during the session.
Imports ExcelApp = Microsoft.Office.Interop.Excel
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI


' Controller for *DefineTimeSeriesDialog*.
'
' Model and UI functionality.
Friend Class DefineTSDialogController
    Inherits DialogController

    ' The view
    Private WithEvents m_View As Risk.MainUI.IDefineTSDialog

    ' The original formula in the cell. Null for "Create TS" mode.
    Private m_OriginalFormula As ParsedExcelFormula

    ' The specific function token in m_OriginalFormula that is being edited. Null for "Create TS" mode.
    Private m_EditedToken As ParsedExcelFormula.Token

    ' The current definition
    Private m_CurrentDefinition As TSDefinition

    ' TSDefinition for each distribution that we've seen in this invocation of the dialog (distribution name -> TSDefinition)
    Private ReadOnly m_Definitions As Dictionary(Of String, TSDefinition)

    ' The range on which the new TS is calculated
    Private m_SeriesRange As ExcelApp.Range

    ' The sync data fetched from m_CurrentDefinition
    Private m_SyncData As Double()

    ' Flag indicating that there is an error
    Private m_Error As Boolean

    ' The error message if there is one
    Private m_ErrorMessage As String

    ' Model used to generate and graph a time series
    Private m_GraphManager As TimeSeriesDefinitionGraphManager

    ' Whether to show a sample path in the graph
    Private m_ShowSamplePath As Boolean = True

    ' Is animation on?
    Private m_GraphAnimationIsOn As Boolean

    ' Callout that shows when the series range is scrolled off-screen
    Private m_Callout As CellCallout

    ' Previous state of checking function errors in cell
    ' Only valid between opening and closing dialog
    Private ReadOnly m_AllowCheckingFuntionErrorsInCell As Boolean

    ' The top-left cell of the series range.
    ' null if we don't have a valid, well-defined series range.
    Private ReadOnly Property ContextCell As ExcelApp.Range
        Get
            ' Takes the first cell of the series range, or Nothing when there is no range; the
            ' null-conditional operators stop a missing range or cell collection from throwing.
            Return TryCast(m_SeriesRange?.Cells?.Item(1), ExcelApp.Range)
        End Get
    End Property

    Public Shared Function Display(ByVal p_SourceCell As ExcelApp.Range, ByRef p_SeriesRange As ExcelApp.Range) As Boolean
        Dim validForPdfReport As Boolean = If(g_SRAMain IsNot Nothing, g_SRAMain.ValidateInputRange(p_SourceCell, True), False)
        ' The form opens in function-selector mode; InitializeModelFromCell switches it to
        ' panel-edit mode if an existing function is found. The Using block disposes the form once
        ' the modal dialog has returned.
        Using l_Form As New ModelUI.DefineTimeSeriesDialog(g_Context, MainUI.IDefineTSDialog.InterfaceMode.FunctionSelector, p_SeriesRange)
            ' The controller lives only for this call, and p_SeriesRange is overwritten only when
            ' the user confirms with OK.
            Return (New DefineTSDialogController(l_Form, p_SourceCell, p_SeriesRange)).DisplayDialog(p_SeriesRange)
        End Using ' l_Form
    End Function

    Private Sub New(ByVal p_Form As ModelUI.DefineTimeSeriesDialog, p_SourceCell As ExcelApp.Range, ByRef p_SeriesRange As ExcelApp.Range)
        MyBase.New(p_Form)
        m_View = p_Form
        ' Works out the range before the view is told about it, so DisplayDialog can select and
        ' show it straight away.
        m_SeriesRange = GetDefaultRange(p_SeriesRange)
        m_Definitions = New Dictionary(Of String, TSDefinition)()
        ' Saves Excel's in-cell function error-checking setting and turns it off while the dialog
        ' is open. DisplayDialog's Finally turns it back on only if it was on before.
        m_AllowCheckingFuntionErrorsInCell = g_ExcelInterface.AllowCheckingFuntionErrorsInCell
        If m_AllowCheckingFuntionErrorsInCell Then
            g_ExcelInterface.StopCheckingFunctionErrorsInCell()
        End If
        InitializeGraph()
        InitializeModelFromCell(p_SourceCell)
    End Sub

    Private Function DisplayDialog(ByRef p_SeriesRange As ExcelApp.Range) As Boolean
        Try
            ' Stops results browsing and takes over Excel's selection before showing the modal
            ' dialog, so the view, the selection and m_SeriesRange all start on the same range.
            g_ExcelInterface.StopBrowsingResults(False)
            XLRange.SetAsSelection(m_SeriesRange, False) ' Taking over the selection, so pick it up from Excel and update the view
            m_View.UpdateSeriesRange(m_SeriesRange)
            ' The form is placed relative to the top-left series cell; ContextCell is Nothing only
            ' if m_SeriesRange has no cells.
            Dim l_Pos As FormPosition = XLRange.AutoFormPosition(ContextCell, Form, True, 100, 25, Nothing)
            UpdateDialog()
            WarnIfProtectedRange()
            ' Blocks until the dialog closes. Only an OK result passes the possibly changed
            ' m_SeriesRange back to the caller.
            Dim l_Result As Boolean = (g_Context.DisplayModalDialog(Me, Nothing, l_Pos) = DialogResult.OK)
            If l_Result Then
                p_SeriesRange = m_SeriesRange
            End If
            Return l_Result
        Finally
            If m_AllowCheckingFuntionErrorsInCell Then
                g_ExcelInterface.StartCheckingFunctionErrorsInCell()
            End If
        End Try
    End Function

    Private Sub InitializeGraph()
        ' Also called again by View_ResetGraphToDefaults, which replaces the whole manager and so
        ' loses any formatting the user set on the graph.
        m_GraphManager = New TimeSeriesDefinitionGraphManager(g_Context, True, Nothing, False)
        m_GraphManager.Title = TimeSeriesDefinitionGraphManager.TitleFormat.Default
        m_View.Graph = m_GraphManager.Graph
    End Sub

    Private Sub InitializeModelFromCell(p_SourceCell As ExcelApp.Range)
        ' Any parse failure leaves the controller in "Create TS" mode, with m_OriginalFormula and
        ' m_EditedToken still Nothing.
        Dim l_Formula = XLRange.GetFormulaXLocal(g_Context, p_SourceCell, False)
        Dim l_OriginalFormula As ParsedExcelFormula
        Try
            l_OriginalFormula = New ParsedExcelFormula(g_Context.NativeContext, True, l_Formula)
        Catch l_Ex As Exception
            Return
        End Try
        ' Only the first risk function flagged as a time-series function is edited; any other
        ' functions in the cell stay in the surrounding formula text.
        Dim l_RS = l_OriginalFormula.RiskFunctions.FirstOrDefault(Function(func As ParsedExcelFormula.RiskFunction) func.Token.Types.HasFlag(ParsedExcelFormula.Token.TokenTypes.RiskTimeSeriesFunction))
        ' The parsed formula is disposed here because nothing keeps a reference to it.
        If l_RS Is Nothing Then
            l_OriginalFormula.Dispose()
            Return
        End If
        m_CurrentDefinition = TSDefinition.DefinitionFromFormula(g_Context, p_SourceCell, l_RS)
        If m_CurrentDefinition IsNot Nothing Then
            ' The parsed formula and token are kept only when a definition could be built, because
            ' GetEntireFormula uses both to splice the new function text back in.
            m_OriginalFormula = l_OriginalFormula
            m_EditedToken = l_RS.Token
            Dim l_Redraw As Boolean = m_View.Redraw
            Try
                ' Redraw is turned off while the mode and definition change, and the earlier value
                ' is restored even if setting them throws.
                m_View.Redraw = False
                m_View.UIMode = MainUI.IDefineTSDialog.InterfaceMode.PanelEdit
                ' Seeds the cache with the loaded definition, keyed by its ModelId, so returning
                ' to this distribution later brings back its values.
                m_Definitions.Add(m_CurrentDefinition.ModelId, m_CurrentDefinition)
                m_View.Definition = m_CurrentDefinition
            Finally
                m_View.Redraw = l_Redraw
            End Try
        End If
    End Sub

    Private Function GetDefaultRange(p_InitialRange As ExcelApp.Range) As ExcelApp.Range
        ' Only the first area of a multi-area selection is used.
        If p_InitialRange.Areas.Count > 1 Then
            p_InitialRange = p_InitialRange.Areas(1)
        End If
        Dim l_Sheet As ExcelApp.Worksheet = p_InitialRange.Worksheet
        ' ProtectionMode is true when protection applies only to the user interface, so such
        ' sheets are treated as unprotected. A protected sheet skips the array lookup below.
        Dim l_ProtectedSheet As Boolean = l_Sheet.ProtectContents AndAlso Not l_Sheet.ProtectionMode
        Dim l_Cell = XLRange.Cell(p_InitialRange, 1, 1)
        ' If the first cell belongs to an array formula, the whole existing array becomes the
        ' series range, so editing replaces that array as one unit.
        If (Not l_ProtectedSheet) AndAlso l_Cell.HasArray Then
            Return l_Cell.CurrentArray
        ElseIf XLRange.FormulaIsProtected(p_InitialRange) Then
            Return p_InitialRange ' The existing cell array (if there is one)
        Else
            ' A lone cell is grown with XLRange.Resize, and the larger range is kept only if it
            ' holds no protected formula. Any failure leaves the single cell in use.
            If p_InitialRange.Cells.Count = 1 Then
                Try
                    Dim l_BiggerRange = XLRange.Resize(p_InitialRange, 24, Integer.MinValue)
                    If Not XLRange.FormulaIsProtected(l_BiggerRange) Then
                        p_InitialRange = l_BiggerRange ' The range we expand out to without breaking any existing cell array
                    End If
                Catch l_Ex As Exception
                    ' Just give up
                End Try
            End If
            Return p_InitialRange
        End If
    End Function

    Private Sub UpdateDialog()
        Dim l_Redraw = m_View.Redraw
        ' Clears the error state first; the sync step and UpdateGraph can each set it again during
        ' this pass.
        m_Error = False
        m_ErrorMessage = Nothing
        Try
            m_View.Redraw = False
            ' Sync values are worked out before the graph is drawn, because UpdateGraph reads both
            ' m_Error and the definition's synchronized data.
            If m_CurrentDefinition?.Synchronization Then ' Refresh sync data in m_Definition
                If UpdateSynchronizedFields(m_ErrorMessage) Then
                    ' The definition is sent to the view again so the view shows the newly
                    ' computed synchronized fields.
                    m_View.Definition = m_CurrentDefinition
                Else
                    m_Error = True
                End If
            End If
            UpdateGraph()
            UpdateFormulaBar()
            UpdateCallout()
        Finally
            m_View.Redraw = l_Redraw
        End Try
    End Sub

    Private Sub UpdateFormulaBar()
        Try
            ' Any failure to build the formula leaves the formula bar empty instead of raising an
            ' error in the dialog.
            m_View.FormulaText = GetEntireFormula()
        Catch l_Ex As Exception
            m_View.FormulaText = ""
        End Try
    End Sub

    Private Function GetEntireFormula() As String
        ' Produces only the function text. It is Nothing when no distribution has been chosen yet.
        Dim l_Formula = m_CurrentDefinition?.ExcelFunction(False, False)
        If m_OriginalFormula Is Nothing Then
            ' Create mode: adds "=" to the function text, or returns "" when there is no
            ' definition, which View_HandleDialogOK treats as nothing to write.
            Return If(String.IsNullOrEmpty(l_Formula), "", "=" & l_Formula)
        End If
        ' Edit mode swaps only the edited token's text. For example, "=A1+F(2)" with the token at
        ' Start 4, End 8 gives "=A1+" & new text & "", so the rest of the formula is kept.
        Return m_OriginalFormula.Formula.Substring(0, m_EditedToken.Position.Start) &
            l_Formula &
            m_OriginalFormula.Formula.Substring(m_EditedToken.Position.End)
    End Function

    ' Update the sync data fields in m_Definition, in response to change in distribution, distribution parameters or sync type
    ' Sets p_ErrorMessage if there is an error.
    ' Returns false if there is an error, true if success
    Private Function UpdateSynchronizedFields(ByRef p_ErrorMessage As String) As Boolean
        If m_CurrentDefinition Is Nothing Or m_CurrentDefinition.Synchronization = TSDefinition.SynchronizationType.None Then
            Return True
        End If
        Try
            ' Calculate synchronized values for m_Definition
            Dim l_Model As Model = m_CurrentDefinition.Model
            ' One slot for each parameter. Slots for non-model parameters stay 0, and only model
            ' parameters are resolved and filled in.
            Dim l_Parameters((m_CurrentDefinition.ParametersInfo.Length) - 1) As Double
            For l_Count As Integer = 0 To m_CurrentDefinition.ParametersInfo.Length - 1
                If m_CurrentDefinition.ParametersInfo(l_Count).ModelParameter Then
                    l_Parameters(l_Count) = m_CurrentDefinition.GetResolvedParameter(l_Count)
                End If
            Next
            Dim l_Transformation As DT.Native.TimesSeries.DataTransformations = m_CurrentDefinition.GetTransformationNative(True)
            ' A Static local in an instance method keeps one value per controller. Nothing means
            ' the user has not been asked yet, and the answer holds for later updates in this
            ' dialog.
            Static l_DoNotPromptAboutLargeSyncRanges As Boolean? = Nothing
            Dim l_IsOutOfSync As Boolean = False
            ' Only sequential synchronization needs a sync index, which is resolved from the
            ' number of cells in the sync range; other types pass -1.
            Dim l_SyncIndex As Integer = If(m_CurrentDefinition.Synchronization = TSDefinition.SynchronizationType.Sequential,
                                            m_CurrentDefinition.GetResolvedSyncIndex(m_CurrentDefinition.SyncRange.ValueAsRange.Cells.Count),
                                            -1)
            Try
                ' The first attempt passes the stored "allow large ranges" answer, which is False
                ' until the user has agreed.
                m_SyncData = m_CurrentDefinition.GetResolvedSyncData(False, l_SyncIndex, l_DoNotPromptAboutLargeSyncRanges.GetValueOrDefault(), l_IsOutOfSync) ' We don't want to actually recalc
            Catch ex As Exception
                ' The prompt appears only once and only when the failure came from an out-of-sync
                ' large range. If the user declines, later failures rethrow without asking again.
                If l_DoNotPromptAboutLargeSyncRanges Is Nothing AndAlso l_IsOutOfSync Then ' tell user sync range is large, asking for confirmation, and giving option of not asking again
                    Dim l_ConfirmSelection = Context.DisplayAppYesNoQuery(Localizer.Message("AllowLargeSyncRanges", 250000, Integer.MaxValue), DisplayAlertsOffQueryAction.ReturnTrue)
                    Select Case l_ConfirmSelection
                        Case True
                            l_DoNotPromptAboutLargeSyncRanges = True
                            ' Retries with large ranges allowed, and the user's choice is
                            ' remembered through the Static variable.
                            m_SyncData = m_CurrentDefinition.GetResolvedSyncData(False, l_SyncIndex, True, l_IsOutOfSync) ' We don't want to actually recalc
                        Case False
                            l_DoNotPromptAboutLargeSyncRanges = False
                            Throw
                    End Select
                Else
                    Throw
                End If
            End Try
            ' Sync data goes into the start values for Range synchronization, or for Sequential
            ' synchronization with an index above 0. In every other case CalculateStartValues gets
            ' the data with the include flag set to False.
            Dim l_IncludeSyncData As Boolean = (m_CurrentDefinition.Synchronization = TSDefinition.SynchronizationType.Range) OrElse
                    (m_CurrentDefinition.Synchronization = TSDefinition.SynchronizationType.Sequential AndAlso l_SyncIndex > 0)
            ' Get the synced data calculations
            Dim l_Results = TimeSeries.CalculateStartValues(l_Model, l_Parameters, l_Transformation, m_SyncData, l_IncludeSyncData)
            ' Stores the computed start values on the definition, so the graph and the function
            ' text reflect the synchronization.
            m_CurrentDefinition.SetSynchronizedData(l_Results.Item1, l_Results.Item2)
            Return True
        Catch ex As ErrorSyncDataTooShort
            p_ErrorMessage = Localizer.Message("SyncError") & " " & Localizer.Message("SyncDataTooShort")
            Return False
        Catch ex As ErrorTransform
            p_ErrorMessage = Localizer.Message("SyncError") & " " & TSUtil.ErrorTransformMessage(ex, g_Context)
            Return False
        Catch ex As Exception
            p_ErrorMessage = Localizer.Message("SyncError") & " " & ex.Message
            Return False
        End Try
    End Function

    Private Sub UpdateGraph()
        Dim l_Redraw As Boolean = m_View.GraphRedraw
        Try
            m_View.GraphRedraw = False
            ' When an error is already set, the graph only shows the error text and keeps its
            ' previous source settings.
            If m_Error Then
                m_GraphManager.Graph.CustomErrorText = m_ErrorMessage
            Else
                m_GraphManager.SourceDefinition = m_CurrentDefinition
                ' One time period is used for each cell in the series range, so a 24-cell range
                ' graphs 24 periods.
                m_GraphManager.NumberOfTimePeriods = m_SeriesRange.Cells.Count
                m_GraphManager.ShowSamplePath = m_ShowSamplePath
                m_GraphManager.AnimationIsOn = m_GraphAnimationIsOn
                m_GraphManager.Update()
                ' Errors found by the graph itself are copied into m_Error, which stops animation
                ' ticks from changing the sample path.
                If (Not String.IsNullOrWhiteSpace(m_GraphManager.Graph.CustomErrorText)) Then
                    m_Error = True
                    m_ErrorMessage = m_GraphManager.Graph.CustomErrorText
                End If
            End If
        Finally
            m_View.GraphRedraw = l_Redraw
        End Try
    End Sub

    Private Sub UpdateCallout()
        Dim l_ContextCell As ExcelApp.Range = Nothing
        If m_SeriesRange IsNot Nothing Then
            l_ContextCell = XLRange.Resize(m_SeriesRange, 1, 1)
        End If
        ' The callout stays tied to the series range's top-left cell; it is closed and rebuilt
        ' only when that anchor cell changes.
        If (m_Callout IsNot Nothing) AndAlso (Not XLRange.Equivalent(m_Callout.AnchorCell, l_ContextCell)) Then
            m_Callout.Close()
            m_Callout = Nothing
        End If
        If (m_Callout Is Nothing) AndAlso (m_SeriesRange IsNot Nothing) Then
            m_Callout = New CellCallout(g_Context, l_ContextCell, Form)
        End If
    End Sub

    Private Sub View_DisplayGraphFormattingOptions(p_GraphControl As DT.Graphing.GraphControl) Handles m_View.DisplayGraphFormattingOptions
        Try
            p_GraphControl.Graph.ShowOptionsDialog()
        Catch l_Ex As Exception
            g_Context.DisplayAppException(l_Ex, Localizer.Message("ChangeGraphFormattingFailed"), False)
        End Try
    End Sub

    Private Sub View_ResetGraphToDefaults() Handles m_View.ResetGraphToDefaults
        Dim l_Redraw As Boolean = m_View.GraphRedraw
        Try
            m_View.GraphRedraw = False
            ' InitializeGraph creates a new manager, so the current sample path is saved and put
            ' back after the redraw to keep the plotted path the same.
            Dim l_OldSampleData = m_GraphManager.SamplePathData
            InitializeGraph()
            UpdateGraph()
            m_GraphManager.SamplePathData = l_OldSampleData
        Catch l_Ex As Exception
            g_Context.DisplayAppException(l_Ex, Localizer.Message("ResetGraphToDefaultsFailed"), False)
        Finally
            m_View.GraphRedraw = l_Redraw
        End Try
    End Sub

    Private Sub View_DistributionSelected(p_DistFunctionName As String) Handles m_View.DistributionSelected
        Dim l_Redraw As Boolean = m_View.Redraw
        Try
            m_View.Redraw = False
            ' Any pick switches the view to panel-edit mode, even when the distribution has not
            ' changed.
            m_View.UIMode = MainUI.IDefineTSDialog.InterfaceMode.PanelEdit

            ' Picking the current distribution again does nothing more. The Return still runs the
            ' Finally, which restores Redraw.
            If p_DistFunctionName = m_CurrentDefinition?.ModelId Then
                Return
            End If

            Dim l_Prev As TSDefinition = m_CurrentDefinition
            ' A cached definition is reused, keeping its own parameters, and CopyAdditionalFields
            ' carries over the remaining fields from the previous choice. A distribution seen for
            ' the first time is built from the previous definition and then cached.
            If m_Definitions.TryGetValue(p_DistFunctionName, m_CurrentDefinition) Then
                m_CurrentDefinition.CopyAdditionalFields(l_Prev)
            Else
                m_CurrentDefinition = New TSDefinition(g_Context, p_DistFunctionName, Nothing, l_Prev, Nothing, Nothing)
                m_Definitions.Add(p_DistFunctionName, m_CurrentDefinition)
            End If

            m_View.Definition = m_CurrentDefinition
            UpdateDialog()
        Finally
            m_View.Redraw = l_Redraw
        End Try
    End Sub

    Private Sub View_DistributionParametersUpdated() Handles m_View.DistributionParametersUpdated
        UpdateDialog()
    End Sub

    Private Sub View_SeriesRangeUpdateRequested(p_SeriesRange As Microsoft.Office.Interop.Excel.Range) Handles m_View.SeriesRangeUpdateRequested
        ' The range may move only within the same workbook; a range in another workbook is
        ' rejected with a message and nothing changes.
        If Not XLWorkbook.Equivalent(XLWorksheet.ParentWorkbook(p_SeriesRange.Worksheet), XLWorksheet.ParentWorkbook(m_SeriesRange?.Worksheet)) Then
            g_Context.DisplayAppMessage(Localizer.Message("ChangeWorkbookForbidden"), False)
            Return
        End If
        Dim errorMsg As String = Nothing
        If Not ValidateSeriesRange(p_SeriesRange, errorMsg) Then
            g_Context.DisplayAppMessage(errorMsg, False)
            Return
        End If

        m_SeriesRange = p_SeriesRange
        ' Every cached definition is moved to the new top-left cell, not just the current one, so
        ' switching distributions later stays consistent with the new range.
        For Each definition In m_Definitions.Values
            definition.ChangeContextCell(ContextCell)
        Next
        XLRange.SetAsSelection(p_SeriesRange, False)
        m_View.UpdateSeriesRange(p_SeriesRange)
        UpdateDialog()
        WarnIfProtectedRange()
    End Sub

    Private Function ValidateSeriesRange(p_SeriesRange As ExcelApp.Range, ByRef errorMsg As String) As Boolean
        ' The selection is valid when ValidateSelection returns no message, or only whitespace.
        errorMsg = XLRange.ValidateSelection(g_Context, XLRange.ToDialogDisplayString(p_SeriesRange), 1, 0, 1, 0, 0, 0)
        Return String.IsNullOrWhiteSpace(errorMsg)
    End Function

    Private Sub WarnIfProtectedRange()
        If XLRange.FormulaIsProtected(m_SeriesRange) Then
            Dim l_RangeString As String = XLRange.ToDialogDisplayString(m_SeriesRange)
            g_Context.DisplayAppMessage(Localizer.Message("ProtectedRangeWarning", l_RangeString), False)
        End If
    End Sub

    Private Function ValidateFormulaBasicCorrectness(ByVal p_Formula As String) As Boolean
        Try
            ' The formula is parsed only to see whether parsing throws, so a formula that cannot
            ' be parsed returns False.
            Dim l_ParsedExcelFormula = New ParsedExcelFormula(g_Context.NativeContext, True, p_Formula)
            ' We can dispose of this now that we no longer have an internal pointer to it.
            ' We just want it to test the formula for errors.
            l_ParsedExcelFormula.Dispose()
        Catch ex As Exception
            'if we hit this exception, then the formula is wrong. Return false.
            Return False
        End Try
        Return True
    End Function

    Private Sub View_HandleDialogOK(ByRef p_ActuallyCloseWindow As Boolean) Handles m_View.HandleDialogOK
        ' The dialog stays open unless a path below sets this to True. Only an empty formula and a
        ' successful write close it.
        p_ActuallyCloseWindow = False
        ' Ranges of up to 50000 cells go straight ahead; a 60000-cell range first asks the user,
        ' and a No answer leaves the dialog open.
        If m_SeriesRange.Cells.Count <= 50000 OrElse g_Context.DisplayFormYesNoQuery(Form, Localizer.Message("BigTimeSeriesRange", 50000)) Then
            Try
                XLRange.CheckFormulaIsProtected(g_Context, m_SeriesRange)
            Catch l_Ex As Exception
                g_Context.DisplayAppException(l_Ex, Nothing, False)
                Return
            End Try
            Dim l_Formula As String = GetEntireFormula()
            If String.IsNullOrEmpty(l_Formula) Then ' Nothing to do
                p_ActuallyCloseWindow = True
                Return
            End If
            If Not ValidateFormulaBasicCorrectness(l_Formula) Then
                g_Context.DisplayFormMessage(Form, Localizer.Message("CreatingFormulaFailed"))
                Return
            End If
            Dim l_EnglishFormula As String
            Try
                ' Written to Excel in US English form, so the 8192-character limit below applies
                ' to the translated text.
                l_EnglishFormula = g_Context.ExcelLocalization.TranslateFormula(l_Formula, TranslateFormulaMode.LocalToUS)
            Catch l_Ex As Exception
                g_Context.DisplayFormMessage(Form, Localizer.Message("TranslateFormulaFailed"))
                Return
            End Try
            If l_EnglishFormula.Length > 8192 Then
                g_Context.DisplayFormMessage(Form, Localizer.Message("FormulaTooLong", l_EnglishFormula.Length, 8192))
                Return
            End If
            Dim l_RangeToAlter = m_SeriesRange
            Dim l_Sheet As ExcelApp.Worksheet = l_RangeToAlter.Worksheet
            Dim l_ProtectedSheet As Boolean = l_Sheet.ProtectContents AndAlso Not l_Sheet.ProtectionMode
            If Not l_ProtectedSheet Then
                ' If the range lies entirely within an existing array formula, that whole array is
                ' cleared, because Excel will not clear part of an array. For example, series
                ' B2:B10 in array B1:B20 gives 2>=2, 3<=3, 2>=1 and 11<=21, so the array is
                ' cleared.
                Dim l_CellCheckingForArray = XLRange.Resize(m_SeriesRange, 1, 1)
                If l_CellCheckingForArray.HasArray Then
                    Dim l_Array = l_CellCheckingForArray.CurrentArray
                    If m_SeriesRange.Column >= l_Array.Column AndAlso
                           m_SeriesRange.Column + m_SeriesRange.Columns.Count <= l_Array.Column + l_Array.Columns.Count AndAlso
                           m_SeriesRange.Row >= l_Array.Row AndAlso
                           m_SeriesRange.Row + m_SeriesRange.Rows.Count <= l_Array.Row + l_Array.Rows.Count Then
                        l_RangeToAlter = l_Array
                    End If
                End If
            End If
            ' Switches calculation to manual while writing. The Finally restores the earlier mode
            ' only if this code changed it.
            Dim l_Calculation = g_Context.ExcelApplication.Calculation
            If l_Calculation <> ExcelApp.XlCalculation.xlCalculationManual Then
                g_Context.ExcelApplication.Calculation = ExcelApp.XlCalculation.xlCalculationManual
            End If
            Try
                Try
                    l_RangeToAlter.ClearContents()
                Catch ex As Exception
                    g_Context.DisplayFormMessage(Form, Localizer.Message("CantWriteToRangeArraysConflict"))
                    Return
                End Try
                Try
                    ' Writes the new array formula over m_SeriesRange, not over any larger array
                    ' that was cleared above.
                    DT.XLUtil.Dtools.SetArrayFormulaEnglish(m_SeriesRange, l_EnglishFormula)
                Catch ex As Exception
                    g_Context.DisplayFormMessage(Form, Localizer.Message("WriteFormulaFailed"))
                    Return
                End Try
                XLRange.SetAsSelection(m_SeriesRange, False)
            Finally
                If l_Calculation <> ExcelApp.XlCalculation.xlCalculationManual Then
                    g_Context.ExcelApplication.Calculation = l_Calculation
                End If
            End Try
            Try
                ' Telemetry gets the function name without its leading "Risk". A telemetry failure
                ' is only logged and does not stop the dialog from closing.
                g_Context.Telemetry.RecordEvent_DefineTimeSeries_AddEdit(DT.Core.StringUtil.RemoveLeadingString(m_CurrentDefinition.Model.FunctionNameAtRisk, "Risk"))
            Catch l_Ex As Exception
                g_Context.DebugLog.WriteText("Error writing telemetry: " & l_Ex.Message, False)
            End Try
            p_ActuallyCloseWindow = True
        End If
    End Sub

    Private Sub View_DisplayExcelSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub View_GraphAnimationTick() Handles m_View.GraphAnimationTick
        ' Ticks are ignored while an error is shown. Otherwise a new sample path is drawn, and
        ' GraphRedraw is set to True instead of restoring its earlier value.
        If Not m_Error Then
            Try
                m_View.GraphRedraw = False
                m_GraphManager.ChangeSamplePath()
            Finally
                m_View.GraphRedraw = True
            End Try
        End If
    End Sub

    Private Sub View_ShowSamplePath(p_Show As Boolean) Handles m_View.ShowSamplePath
        m_ShowSamplePath = p_Show
        UpdateGraph()
    End Sub

    Private Sub View_SwitchedAnimation(p_TurnedOn As Boolean) Handles m_View.SwitchedAnimation
        ' Repeated notifications for the same state are ignored.
        If p_TurnedOn = m_GraphAnimationIsOn Then
            Return
        End If
        Dim l_Redraw As Boolean = m_View.GraphRedraw
        Try
            m_View.GraphRedraw = False
            m_GraphAnimationIsOn = p_TurnedOn
            ' Data sources are frozen only for this one UpdateGraph call and are unfrozen right
            ' after it.
            m_GraphManager.FreezeDataSources = True
            UpdateGraph()
            m_GraphManager.FreezeDataSources = False
        Finally
            m_View.GraphRedraw = l_Redraw
        End Try
    End Sub

    Private Sub ChartInExcel(p_Graph As DT.Graphing.Graph) Handles m_View.ChartInExcel
        ' The dialog is hidden while this runs. The Excel selection is saved first and restored in
        ' the Finally, and the callout is hidden for the same span.
        CloseTemporarily(
            Sub()
                Dim l_Range = XLApplication.SelectionRange(g_ExcelApplication)
                Try
                    If m_Callout IsNot Nothing Then
                        m_Callout.ManuallyHidden = True
                    End If
                    p_Graph.ChartInExcelInteractive(Form)
                Catch l_Ex As Exception
                    g_Context.DisplayAppException(l_Ex, Localizer.Message("ChartInExcelFailed"), False)
                Finally
                    If l_Range IsNot Nothing Then
                        XLRange.SetAsSelection(l_Range, True)
                    End If
                    If m_Callout IsNot Nothing Then
                        m_Callout.ManuallyHidden = False
                    End If
                End Try
            End Sub)
    End Sub

    Private Sub View_DisplayHelp(ByVal p_HelpContext As Main.HelpContext) Handles m_View.DisplayHelp
        ' A help context of zero or below falls back to the general time-series topic.
        If (p_HelpContext <= 0) Then
            p_HelpContext = HelpContext.TimeSeriesDefine
        End If
        g_Context.DisplayHelp(p_HelpContext)
    End Sub

    Private Sub View_DistributionHelpRequest() Handles m_View.CurrentDistributionHelpRequest
        ' Looks up help for the current distribution's ModelId.
        Dim l_HelpContext = RiskFunctions.FunctionHelp(g_Context, m_CurrentDefinition.ModelId, False)
        g_Context.DisplayHelp(l_HelpContext)
    End Sub

End Class
