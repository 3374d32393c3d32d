' Runs a batch time-series fit over every column of the configured Excel input range and writes a
' report of the best model per column, with optional detail sheets, graphs and a correlation
' matrix. PerformBatchFitting drives it. GetDataForBatchFitting turns the columns into fit inputs,
' InitialDataValidations finds the row bounds shared by all series, and each input is fitted with
' one template definition. GetTSDefinition and PrepareDetails then build the report formulas. All
' helpers share m_ProgressWindow, and RefreshUI throws OperationCanceledException once the user
' cancels it. In AnyValue mode m_Settings.ForecastStartIndex is rewritten for each series and
' restored in the Finally block.
Imports Galvator
Imports Galvator.DT.XLUtil
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Microsoft.Office.Interop

Partial Public Class TSBatchFit
    ''' <summary>
    ''' Supplies the Excel application, message display, progress windows and formula localization
    ''' used by every step.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Read throughout; ForecastStartIndex is also written per series during the report phase and
    ''' put back before PerformBatchFitting returns.
    ''' </summary>
    Private m_Settings As TSFittingSetup
    ''' <summary>
    ''' Resource strings for the TimeSeries category, used for every progress text and message shown
    ''' here.
    ''' </summary>
    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Settings As TSFittingSetup)
        m_Context = p_Context
        m_Settings = p_Settings
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.TimeSeries, "TimeSeries")
    End Sub

    ''' <summary>
    ''' Shared by the progress, refresh and fit-event helpers. It is Nothing between the two windows
    ''' PerformBatchFitting opens, so the helpers check for Nothing. GetDataForBatchFitting uses it
    ''' directly and needs it open.
    ''' </summary>
    Private m_ProgressWindow As ISimpleProgressWindow

    ''' <summary>
    ''' Returns True once the report is finished. It returns False on a data or validation failure,
    ''' when StartReport declines, or on user cancel. Other exceptions outside the per-series Try
    ''' propagate after the Finally block has cleaned up.
    ''' </summary>
    Public Function PerformBatchFitting() As Boolean
        Dim oldForecastStartIndex As Integer
        Dim interfaceState As InterfaceState = Nothing

        ' Kept so that in AnyValue mode each series clamps the user's original index and not the
        ' value written for the previous series. The Finally block restores it.
        oldForecastStartIndex = m_Settings.ForecastStartIndex

        Try
            ' The Excel interface state is captured so it can be restored on success and again in
            ' Finally. The success path sets it to Nothing so Finally does not restore it twice.
            interfaceState = XLApplication.SetInterfaceState(m_Context.ExcelApplication, _
                             m_StringServer.ResourceString("ExcelStatus_BatchFitting", Nothing, Nothing, Nothing), False, False, True, True, True, True)

            m_ProgressWindow = m_Context.ShowSimpleProgressWindow(m_StringServer.ResourceString("BatchReport_ProgressBar_Initializing", Nothing, Nothing, Nothing),
                                                        m_StringServer.ResourceString("BatchReport_ProgressBar_Caption", Nothing, Nothing, Nothing), Nothing, Nothing, True)
            ' Lets code raising RefreshUIRequest pump messages and check for cancel while data is
            ' prepared and fitted; detached in Finally.
            AddHandler UIRefresher.RefreshUIRequest, AddressOf RefreshUI

            'STEP ONE - prepare data for correlation matrix etc
            Dim numSeries As Integer
            Dim inputs() As DT.TimeSeries.FitInput = Nothing
            Dim inputDataRanges() As Excel.Range = Nothing
            ' One definition built from the settings is reused for every series through SetInput,
            ' so all series are fitted with the same set of models.
            Dim template As DT.TimeSeries.FitDefinition = m_Settings.GetFitDefinition(Nothing)

            ' Runs while the initializing window is open, because it writes progress text to
            ' m_ProgressWindow without checking for Nothing.
            If Not GetDataForBatchFitting(numSeries, inputs, inputDataRanges) Then
                Return False
            End If

            Dim minIndexStart As Integer
            Dim maxIndexStart As Integer
            Dim minIndexEnd As Integer
            Dim maxIndexEnd As Integer
            Dim allResults() As DT.TimeSeries.FitResults = Nothing
            Dim bestResults() As DT.TimeSeries.FitResult = Nothing
            ' Allocates the two results arrays and may replace elements of inputs with
            ' untransformed inputs. The change is visible here because the array object is shared.
            If Not InitialDataValidations(numSeries, inputs, allResults, bestResults, minIndexStart, maxIndexStart, minIndexEnd, maxIndexEnd) Then
                Return False
            End If

            'STEP TWO - set up progress reporting for fitting
            m_ProgressWindow.Close()
            m_ProgressWindow = Nothing
            Dim batchReport As TSBatchReport = New TSBatchReport(m_Context, m_Settings, numSeries, 1, m_Settings.ForecastLength)
            If Not batchReport.StartReport() Then
                Return False
            End If
            m_ProgressWindow = m_Context.ShowSimpleProgressWindow("", m_StringServer.ResourceString("BatchReport_ProgressBar_Caption", Nothing, Nothing, Nothing), Nothing, Nothing, True)
            ' Progress counts one step per model per series; e.g. 4 series with 5 models gives
            ' MaxCount 20, and EndFitModel adds one per finished model.
            Dim numBestFits As Integer = numSeries
            Dim numFitModels = numBestFits * m_Settings.Models.Count
            m_ProgressWindow.MaxCount = numFitModels
            m_ProgressWindow.CurrentCount = 0
            ' These handlers are attached only for the fitting loop and removed right after it.
            ' Finally removes them again, which does nothing if they are already detached.
            AddHandler UIRefresher.FitModelBegin, AddressOf BeginFitModel
            AddHandler UIRefresher.FitModelEnd, AddressOf EndFitModel

            'STEP THREE - fit all models and select best
            For series As Integer = 0 To numSeries - 1
                Dim input As DT.TimeSeries.FitInput = inputs(series)

                template.SetInput(input)

                ' Fit returns the results of every model for this series. BestFit picks one of
                ' them by the chosen statistic, and only that one goes to the main report.
                allResults(series) = template.Fit()

                Dim bestFit As DT.TimeSeries.FitResult = allResults(series).BestFit(m_Settings.FitStatisticType)
                bestResults(series) = bestFit

            Next

            RemoveHandler UIRefresher.FitModelBegin, AddressOf BeginFitModel
            RemoveHandler UIRefresher.FitModelEnd, AddressOf EndFitModel

            'STEP FOUR - to write a row in report for each series
            m_ProgressWindow.MaxCount = numSeries + (If(m_Settings.ReportIncludesCorrelations, 1, 0))
            m_ProgressWindow.CurrentCount = 0

            ' Declared outside the loop so the Catch branch can still pass it to PrepareDetails;
            ' there it holds whatever value was last assigned.
            Dim numSkipped As Integer
            For series As Integer = 0 To numSeries - 1
                RefreshUI()
                Dim input As DT.TimeSeries.FitInput = inputs(series)
                Dim fitBest As DT.TimeSeries.FitResult = bestResults(series)
                m_ProgressWindow.ProgressText = m_StringServer.ResourceString("BatchReport_ProgressBar_UpdatingReport", input.Name, Nothing, Nothing)

                ' A best fit that is not valid only gets an invalid column. Valid ones go through
                ' the Try, so a synchronization or writing error becomes an error column instead
                ' of ending the batch.
                If fitBest.Valid Then
                    Dim dataRangeForSynchronization As Excel.Range = Nothing
                    Dim destinationWorksheet As Excel.Worksheet = batchReport.GetDestinationWorksheet()
                    ' Read before the Try so the Catch branch can still report the statistic of
                    ' the best fit.
                    Dim statValue As Double = fitBest.GetStatistic(m_Settings.FitStatisticType).Value

                    RefreshUI()

                    Try
                        'create a range selecting data for synchronization
                        'determine also negated number of skipped elements (fitting starts from this element)
                        'also determine the start parameters
                        Dim symStart As Integer

                        Dim startParameters As StartParameters

                        Select Case m_Settings.ForecastType

                            ' Aligns every series on the latest start row. E.g. maxIndexStart 5,
                            ' IndexStart 2 gives numSkipped 3: a 20-row range becomes 17 rows
                            ' shifted down 3, and symStart is -2, so the graph puts the 3 skipped
                            ' values before period 1.
                            Case TSFittingSetup.ForecastSyncEnum.FirstValue
                                numSkipped = maxIndexStart - input.IndexStart
                                dataRangeForSynchronization = XLRange.Resize(inputDataRanges(series), inputDataRanges(series).Rows.Count - numSkipped, Integer.MinValue)
                                dataRangeForSynchronization = XLRange.Offset(dataRangeForSynchronization, numSkipped, 0)
                                symStart = 1 - numSkipped
                                startParameters = fitBest.GetStartParametersBegin(numSkipped)

                            Case TSFittingSetup.ForecastSyncEnum.LastValue
                                ' Aligns every series on the earliest end row. E.g. IndexEnd 30,
                                ' minIndexEnd 27 gives numSkipped 3 and the range loses its last 3
                                ' rows. With 25 values symStart is -21, so the 3 values past the
                                ' common end fall on periods 1 to 3.
                                numSkipped = input.IndexEnd - minIndexEnd
                                dataRangeForSynchronization = XLRange.Resize(inputDataRanges(series), inputDataRanges(series).Rows.Count - numSkipped, Integer.MinValue)
                                symStart = 1 + numSkipped - input.DataOriginal.Length
                                startParameters = fitBest.GetStartParametersEnd(numSkipped)

                            Case TSFittingSetup.ForecastSyncEnum.AnyValue
                                ' Clamps the user's index, which uses the same column-row scale as
                                ' IndexStart, to [maxIndexStart, minIndexEnd], then turns it into
                                ' a 1-based position in this series. E.g. bounds 5..27, index 12,
                                ' IndexStart 3 gives 10; an index of 2 is clamped to 5 and gives
                                ' 3.
                                If oldForecastStartIndex < maxIndexStart Then
                                    m_Settings.ForecastStartIndex = maxIndexStart - input.IndexStart + 1
                                ElseIf oldForecastStartIndex > minIndexEnd Then
                                    m_Settings.ForecastStartIndex = minIndexEnd - input.IndexStart + 1
                                Else
                                    m_Settings.ForecastStartIndex = oldForecastStartIndex - input.IndexStart + 1
                                End If

                                Dim errorMsg As String = ""
                                ' The return value and errorMsg are not checked here. Only an
                                ' exception from this call sends the series to the Catch branch.
                                TSUtil.ValidateSynchronizationLimits(m_Settings.ForecastStartIndex, fitBest.LengthOfSynchronization, input.DataOriginal.Length, errorMsg, m_Context, True)

                                ' Counts the values after the start position, e.g. 25 values
                                ' starting at position 10 gives 15. symStart becomes -9, so
                                ' position 10 lands on period 0 and the 15 later values on periods
                                ' 1 to 15.
                                numSkipped = input.DataOriginal.Length - m_Settings.ForecastStartIndex
                                dataRangeForSynchronization = inputDataRanges(series)
                                symStart = 1 - m_Settings.ForecastStartIndex
                                startParameters = fitBest.GetStartParametersEnd(numSkipped)
                        End Select

                        RefreshUI()

                        Dim correlationMatrixRange As Excel.Range = Nothing
                        ' The correlation range is requested only when correlations are reported.
                        ' GetTSDefinition then adds a correlation reference indexed by this
                        ' series.
                        If m_Settings.ReportIncludesCorrelations Then
                            correlationMatrixRange = batchReport.GetCorrelationMatrixRange()
                        End If

                        'Write main report
                        Dim fitDefinition = GetTSDefinition(input, fitBest, startParameters, dataRangeForSynchronization, destinationWorksheet, correlationMatrixRange, series, False)

                        Dim r1C1Function = fitDefinition.ExcelFunction(False, True) 'version with (r1c1) style addresses
                        ' The definition produces a US-style R1C1 formula, which is translated to
                        ' the Excel locale before it is written.
                        Dim locFunction As String = m_Context.ExcelLocalization.TranslateFormula(r1C1Function, TranslateFormulaMode.USToLocal)

                        Dim fullFunction As String = Nothing
                        ' The fully addressed text is built only when the report shows it. It is
                        ' also the graph description, which stays Nothing otherwise.
                        If batchReport.MainReportIncludesFunctionToShow Then
                            fullFunction = fitDefinition.ExcelFunction(True, True) 'function with full address for sync area, for display only
                        End If

                        RefreshUI()

                        Dim manager As TimeSeriesDefinitionGraphManager = Nothing
                        ' One graph manager serves both the main report column and the detail
                        ' sheet, so it is built when either of them needs a graph.
                        If batchReport.MainReportIncludesGraph OrElse m_Settings.ReportIncludesDetailWorksheets Then
                            manager = New TimeSeriesDefinitionGraphManager(m_Context, True, Nothing, False)
                            With manager
                                .SourceDefinition = fitDefinition
                                .NumberOfTimePeriods = m_Settings.ForecastLength
                                .HistoricalData = input.DataOriginal
                                .HistoricalDataStartAt = symStart
                                .Update()

                                With .Graph
                                    .Title.AutomaticMainText = batchReport.GraphTitle
                                    .Title.AutomaticDescriptionText = fullFunction
                                End With
                            End With
                        End If

                        RefreshUI()

                        batchReport.WriteMainReportSingleColumn(series, input.Name, locFunction, fullFunction, inputDataRanges(series), statValue, manager)

                        RefreshUI()

                        If m_Settings.ReportIncludesDetailWorksheets Then
                            Dim fitDetails As TSBatchReport.FitDetails() = PrepareDetails(input, allResults(series), numSkipped, dataRangeForSynchronization, destinationWorksheet)
                            batchReport.CreateDetailedReport(input.Name, fitDetails, inputs(series).Transformation, manager)
                            RefreshUI()
                        End If

                    Catch ex As Exception
                        'WRITE MAIN REPORT ERROR
                        Dim statusMsg = m_StringServer.ResourceString("BatchReport_Message_SyncError", Nothing, Nothing, Nothing)
                        statusMsg &= " " & ex.Message

                        batchReport.WriteMainReportInvalidSingleColumn(series, input.Name, inputDataRanges(series), statusMsg, statValue)
                        RefreshUI()

                        'ADD TEXT ERR TO GRAPH IF REQUIRED 
                        Dim manager As TimeSeriesDefinitionGraphManager = Nothing
                        ' In this branch the graph gets only the error text and no definition or
                        ' historical data.
                        If batchReport.MainReportIncludesGraph OrElse m_Settings.ReportIncludesDetailWorksheets Then
                            manager = New TimeSeriesDefinitionGraphManager(m_Context, True, Nothing, False)
                            manager.Graph.CustomErrorText = statusMsg
                        End If

                        RefreshUI()

                        'WRITE EMPTY DET SHEETS IF REQUIRED
                        If m_Settings.ReportIncludesDetailWorksheets Then
                            Dim fitDetails As TSBatchReport.FitDetails() = PrepareDetails(input, allResults(series), numSkipped, dataRangeForSynchronization, destinationWorksheet)
                            batchReport.CreateDetailedReport(input.Name, fitDetails, inputs(series).Transformation, manager)
                            RefreshUI()
                        End If
                    End Try
                Else
                    ' Overload without message or statistic, used when the best fit itself is
                    ' invalid.
                    batchReport.WriteMainReportInvalidSingleColumn(series, input.Name, inputDataRanges(series))
                    RefreshUI()
                End If

                m_ProgressWindow.CurrentCount += 1
            Next

            'STEP FIVE - calculate and write correlation matrix
            If m_Settings.ReportIncludesCorrelations Then
                m_ProgressWindow.ProgressText = m_StringServer.ResourceString("BatchReport_ProgressBar_CorrelationMatrix", Nothing, Nothing, Nothing)
                ' Uses the transformed data aligned on the earliest common end row, minIndexEnd.
                Dim correlationMatrix As Double(,) = CalculateCorrelationMatrix(numSeries, inputs, minIndexEnd)

                'write correlations, skip inputs which are not acceptable for use
                Dim validInputs As Boolean() = inputs.Select(Function(input) Not input.Transformation.IsTrivial).ToArray
                batchReport.WriteCorrelations(correlationMatrix, validInputs)
                RefreshUI()

                m_ProgressWindow.CurrentCount += 1
            End If

            'wrap it up
            m_ProgressWindow.ProgressText = m_StringServer.ResourceString("BatchReport_ProgressBar_Finishing", Nothing, Nothing, Nothing)

            ' Restored before FinishReport and then cleared, so Finally does not restore it a
            ' second time.
            interfaceState.Restore(m_Context.ExcelApplication, False)
            interfaceState = Nothing

            batchReport.FinishReport()

            Return True

        Catch ex As OperationCanceledException
            Return False

        Finally
            ' Runs on every exit, whether success, early False, cancel or exception: detaches
            ' handlers, restores the user's forecast index, closes any open window and restores
            ' the interface state if the success path has not.
            RemoveHandler UIRefresher.FitModelBegin, AddressOf BeginFitModel
            RemoveHandler UIRefresher.FitModelEnd, AddressOf EndFitModel
            RemoveHandler UIRefresher.RefreshUIRequest, AddressOf RefreshUI
            m_Settings.ForecastStartIndex = oldForecastStartIndex
            If m_ProgressWindow IsNot Nothing Then
                m_ProgressWindow.Close()
                m_ProgressWindow = Nothing
            End If

            If interfaceState IsNot Nothing Then
                interfaceState.Restore(m_Context.ExcelApplication, False)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Finds the bounds shared by all series, allocates one results slot per series, stops the
    ''' batch if the common part is too short, and warns when the forecast sync point lies outside
    ''' it. It also drops transformations for series that would become too short.
    ''' </summary>
    Private Function InitialDataValidations(
        ByVal numSeries As Integer, _
        ByVal inputs() As DT.TimeSeries.FitInput, _
        ByRef allResults As DT.TimeSeries.FitResults(), _
        ByRef bestResults As DT.TimeSeries.FitResult(), _
        ByRef minIndexStart As Integer, _
        ByRef maxIndexStart As Integer, _
        ByRef minIndexEnd As Integer, _
        ByRef maxIndexEnd As Integer) As Boolean

        'minmax processing of data
        minIndexStart = Integer.MaxValue
        ' Seeds for the running min and max over the input rows in the loop below.
        maxIndexStart = 0
        minIndexEnd = Integer.MaxValue
        maxIndexEnd = 0

        allResults = New DT.TimeSeries.FitResults(numSeries - 1) {}
        bestResults = New DT.TimeSeries.FitResult(numSeries - 1) {}

        For Each input As DT.TimeSeries.FitInput In inputs
            minIndexStart = Math.Min(minIndexStart, input.IndexStart)
            maxIndexStart = Math.Max(maxIndexStart, input.IndexStart)
            minIndexEnd = Math.Min(minIndexEnd, input.IndexEnd)
            maxIndexEnd = Math.Max(maxIndexEnd, input.IndexEnd)
        Next

        'Check final (synchronized) data have enough elements.
        'If they don't, this would mean there are times when all data is missing. This is not allowed.
        If minIndexEnd - maxIndexStart + 1 < 6 Then
            m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_TooShortForSync", Nothing, Nothing, Nothing), False, Nothing)
            Return False
        End If

        'Check the sync index for forecast lies in the (synchronized) data, display a warning message and continue if not.
        ' AN EQUIVALENT CHECK DONE LATER FOR EACH SERIES SEPARATELY, WITH PRECEDENCE OVER THIS CHECK
        Select Case m_Settings.ForecastType
            Case TSFittingSetup.ForecastSyncEnum.FirstValue
                If maxIndexStart > minIndexStart Then
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_DataStartNotAligned", Nothing, Nothing, Nothing), False, Nothing)
                End If
            Case TSFittingSetup.ForecastSyncEnum.LastValue
                If maxIndexEnd > minIndexEnd Then
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_DataEndNotAligned", Nothing, Nothing, Nothing), False, Nothing)
                End If
            Case TSFittingSetup.ForecastSyncEnum.AnyValue
                If m_Settings.ForecastStartIndex < maxIndexStart Then
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_DataStartNotBeforeSyncIndex", Nothing, Nothing, Nothing), False, Nothing)
                ElseIf m_Settings.ForecastStartIndex > minIndexEnd Then
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_DataEndNotAfterSyncIndex", Nothing, Nothing, Nothing), False, Nothing)
                End If
        End Select

        'latest checks and inputData transformation update
        For series As Integer = 0 To numSeries - 1
            'prevent transformation for series too short
            Dim input As DT.TimeSeries.FitInput = inputs(series)
            ' E.g. minIndexEnd 20, IndexStart 12 and a transformation needing 4 start values gives
            ' 20-12-4+1=5 < 6, so the series is refitted without a transformation.
            If minIndexEnd - input.IndexStart - input.Transformation.NumberOfStartValues + 1 < 6 Then  'fit needs 5, so force at least 6
                m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_TransformationWillNotBeUsed", input.Name, Nothing, Nothing), False, Nothing)
                'replacement for original input without transformation (only dataOriginal and startIndex used)
                inputs(series) = New DT.TimeSeries.FitInput(input.DataOriginal, Nothing, input.Name, input.IndexStart)
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Resets its outputs first, so a failure leaves them empty. Each column is read, given a
    ''' transformation, wrapped in a fit input and checked for size. The first failing column shows
    ''' a message naming it and ends with False.
    ''' </summary>
    Private Function GetDataForBatchFitting(
        ByRef p_Num As Integer, _
        ByRef p_Inputs As DT.TimeSeries.FitInput(), _
        ByRef p_InputDataRanges As Excel.Range()) As Boolean

        Dim errMessage As String = Nothing

        p_Num = 0
        p_Inputs = Nothing
        p_InputDataRanges = Nothing

        'get data (comprising n columns each representing a time series
        Dim dataRange As Excel.Range = m_Settings.InputDataRange
        Dim firstIndex As Integer
        Dim lastIndex As Integer

        'extract names from display worksheet or create as "VAR#"
        Dim names() As String = Nothing
        ' Passed by reference: when the first row holds names, dataRange is moved down one row to
        ' exclude them.
        GetNamesBatch(dataRange, names)

        'obtain series data (one time series per column)
        If dataRange.Rows.Count < 6 Then
            m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_InvalidDataSize", Nothing, Nothing, Nothing), False, Nothing)
            Return False
        End If
        Dim columns As Excel.Range() = dataRange.Columns.Cast(Of Excel.Range).ToArray
        Dim numSeries As Integer = columns.Count()
        Dim inputs As DT.TimeSeries.FitInput() = New DT.TimeSeries.FitInput(numSeries - 1) {}
        Dim inputDataRanges As Excel.Range() = New Excel.Range(numSeries - 1) {}

        'check for integrity of each column
        For i As Integer = 0 To numSeries - 1
            m_ProgressWindow.ProgressText = m_StringServer.ResourceString("BatchReport_ProgressBar_PreparingData", names(i), Nothing, Nothing)
            ' Progress moves from i/n to (i+1)/n per column; e.g. with 4 columns, column index 1
            ' goes from 25% to 50%.
            SetProgres(i / numSeries)

            Dim data As Double() = Nothing
            Dim dataTransformation As Transformation = Nothing

            ' Also returns the first and last non-empty rows of the column, which become the
            ' input's start index and the bounds used for synchronization.
            If Not GetDataFromRangeBatch(columns(i), data, firstIndex, lastIndex, errMessage, inputDataRanges(i)) Then
                m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_ErrorInColumn", names(i), errMessage, Nothing), False, Nothing)
                Return False
            End If
            RefreshUI()

            'prepare transformation
            GetTransformationForDataBatch(data, m_Settings, dataTransformation, names(i))
            RefreshUI()

            Try
                ' A transformation that cannot be applied to this data surfaces as ErrorTransform
                ' here and is reported against the column.
                inputs(i) = New DT.TimeSeries.FitInput(data, dataTransformation, names(i), firstIndex)

            Catch ex As ErrorTransform
                errMessage = TSUtil.ErrorTransformMessage(ex, m_Context)
                m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_ErrorInColumn", names(i), errMessage, Nothing), False, Nothing)
                Return False
            End Try
            RefreshUI()

            ' The size limit is checked on the transformed data, which can be shorter than the raw
            ' column.
            If Not TSUtil.ValidateDataSizeLowerLimit(inputs(i).DataTransformed, errMessage, m_Context) Then
                m_Context.DisplayAppMessage(m_StringServer.ResourceString("BatchReport_Message_ErrorInColumn", names(i), errMessage, Nothing), False, Nothing)
                Return False
            End If

            SetProgres((i + 1) / numSeries)
        Next

        p_Inputs = inputs
        p_Num = numSeries
        p_InputDataRanges = inputDataRanges
        Return True
    End Function

    ''' <summary>
    ''' Chooses series names. The first row of the range counts as names if any cell reads as a
    ''' name: a string, or a date whose following cell is not a date. The range is then shrunk past
    ''' that row. Otherwise the row above the range is tried when the range does not start on row 1.
    ''' Blank names get numbered defaults.
    ''' </summary>
    Private Sub GetNamesBatch(ByRef p_Range As Excel.Range, ByRef p_Names As String())
        Dim rangeNamesPresent As Boolean = False
        'possible names in the first row
        Dim cbGetName As Func(Of Excel.Range, String) = Function(p_Cell)
                                                            Dim theName As String = ""
                                                            Dim value As Object = p_Cell.Value()
                                                            If TypeOf value Is String Then      'if the thing is really a string, probably writter as a string
                                                                theName = DirectCast(value, String)
                                                                rangeNamesPresent = True
                                                            ElseIf value IsNot Nothing Then      'if the thing is not a string, it was probably written as a number, so let's just write it as a number
                                                                Dim format As String = CType(p_Cell.NumberFormat, String)
                                                                theName = m_Context.ExcelApplication.WorksheetFunction.Text(value, format)
                                                            End If
                                                            theName = theName.Trim()

                                                            'check if this is a weird value, and if there is a number in the cell next to it,
                                                            'then the users really wanted to put in that as a value, and it got converted
                                                            'to date because he formated the cell as date
                                                            If TypeOf value Is Date Then
                                                                Try
                                                                    If Not TypeOf CType(p_Cell.Cells(2), Excel.Range).Value Is Date Then
                                                                        rangeNamesPresent = True
                                                                    End If
                                                                Catch ex As Exception
                                                                End Try
                                                            End If

                                                            Return theName
                                                        End Function
        Try
            ' Any failure while reading the first row leaves the range unchanged and falls through
            ' to the row-above check.
            Dim possibleNames() As String = CType(p_Range.Rows(1), Excel.Range).Cells.Cast(Of Excel.Range)().Select(cbGetName).ToArray

            'begin range below names and determine data names in first row under the series
            Dim dataRange As Excel.Range = XLRange.Resize(p_Range, p_Range.Rows.Count - 1, Integer.MinValue)
            dataRange = XLRange.Offset(dataRange, 1, 0)

            If rangeNamesPresent Then
                p_Names = possibleNames
                p_Range = dataRange
            End If
        Catch ex As Exception
            rangeNamesPresent = False
        End Try

        'check if names are present in the first row over the series (first column must be empty)
        If Not rangeNamesPresent And (p_Range.Row > 1) Then
            Try
                ' Rows(0) relative to the range is the row just above it.
                p_Names = CType(p_Range.Rows(0), Excel.Range).Cells.Cast(Of Excel.Range)().Select(cbGetName).ToArray
            Catch ex As Exception
                rangeNamesPresent = False
            End Try
        End If

        'create names if no from start if not
        If p_Names Is Nothing Then
            ReDim p_Names(p_Range.Columns.Count - 1)
        End If

        'from in-range or default name if necessary
        For i As Integer = 0 To p_Names.Count - 1
            ' Blank names become the default column name numbered from 1; e.g. the third column
            ' passes "3".
            If String.IsNullOrWhiteSpace(p_Names(i)) Then
                p_Names(i) = m_StringServer.ResourceString("BatchReport_DefaultColumnName", (i + 1).ToString(), Nothing, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Trims the column to its first and last non-empty rows. E.g. rows 3 to 14 give num 12: the
    ''' column is resized to 12 rows and offset by 2. Fewer than 6 rows fails, and the outputs are
    ''' set only on success.
    ''' </summary>
    Private Function GetDataFromRangeBatch(ByVal p_Column As Excel.Range, ByRef p_Data As Double(), ByRef p_FirstIndex As Integer, ByRef p_LastIndex As Integer, ByRef p_ErrorMessage As String, ByRef p_inputDataRange As Excel.Range) As Boolean

        Dim firstRow As Integer = XLRange.FirstNonEmptyRow(p_Column)
        Dim lastRow As Integer = XLRange.LastNonEmptyRow(p_Column)
        Dim num As Integer = lastRow - firstRow + 1

        If num < 6 Then
            p_ErrorMessage = m_StringServer.ResourceString("Message_InvalidDataSize", Nothing, Nothing, Nothing)
            Return False
        End If

        Dim rng As Excel.Range = XLRange.Resize(p_Column, num, Integer.MinValue)
        rng = XLRange.Offset(rng, firstRow - 1, 0)

        ' Reads the values and reports its own error text through p_ErrorMessage when the cells
        ' cannot be used.
        If Not TSUtil.GetInputDataFromRange(rng, p_Data, p_ErrorMessage, m_Context) Then
            Return False
        End If

        p_FirstIndex = firstRow
        p_LastIndex = lastRow
        p_inputDataRange = rng
        Return True
    End Function

    ''' <summary>
    ''' With automatic transformation each series gets its own detected transformation. Otherwise
    ''' every series shares the one from the settings. The progress text is swapped during detection
    ''' and put back afterwards.
    ''' </summary>
    Private Sub GetTransformationForDataBatch(ByVal p_Data As Double(), ByVal p_Settings As TSFittingSetup, ByRef p_Tranformation As Transformation, ByVal p_SeriesName As String)
        If p_Settings.BatchTransformAutomatic Then
            Dim old As String = m_ProgressWindow.ProgressText
            m_ProgressWindow.ProgressText = m_StringServer.ResourceString("BatchReport_ProgressBar_PreparingDataAutoDetect", p_SeriesName, Nothing, Nothing)

            Dim autoTransformer As New Transformations_autodetect.AutoTransformer(p_Data)

            p_Tranformation = autoTransformer.GetTransformationObject()
            m_ProgressWindow.ProgressText = old
        Else
            p_Tranformation = p_Settings.GetTransformation()
        End If
    End Sub

#Region "Correlation Matrix"

    ''' <summary>
    ''' Aligns the transformed series on their end and returns a symmetric matrix with 1 on the
    ''' diagonal. Each pair is computed once, from the lower triangle, and mirrored.
    ''' </summary>
    Private Function CalculateCorrelationMatrix(ByVal numSeries As Integer, ByVal inputs As DT.TimeSeries.FitInput(), ByVal minIndexEnd As Integer) As Double(,)
        Dim correlationMatrix(numSeries - 1, numSeries - 1) As Double
        'get data of series and lengths of series
        Dim transfData As Double()() = New Double(numSeries - 1)() {}
        Dim startIndices(numSeries - 1) As Integer
        For series As Integer = 0 To numSeries - 1
            ' Transformed data can be shorter than the raw data, so its start row is counted back
            ' from the end; e.g. IndexEnd 30 with 27 transformed values gives start 4.
            startIndices(series) = inputs(series).IndexEnd - inputs(series).DataTransformed.Length() + 1
        Next
        'get new start index so end is synchronized
        Dim maxIndexStart As Integer = startIndices.Max()
        'get new length for all series so end is synchronized
        Dim lengthSynchronized As Integer = minIndexEnd - maxIndexStart + 1

        For series As Integer = 0 To numSeries - 1
            'synchronize fitted series
            Dim input As DT.TimeSeries.FitInput = inputs(series)
            ' Skips each series to the latest start and takes the common length; e.g. start 4,
            ' latest start 6 and length 20 skips 2 and takes 20.
            transfData(series) = input.DataTransformed.Skip(maxIndexStart - startIndices(series)).Take(lengthSynchronized).ToArray()
            'prepare correlations (we determine whether to display any time)
            correlationMatrix(series, series) = 1
            For series2 As Integer = 0 To series - 1
                Dim correlation As Double = CalculateCorrelation(transfData(series2), transfData(series))
                correlationMatrix(series, series2) = correlation
                correlationMatrix(series2, series) = correlation
            Next
        Next
        Return correlationMatrix
    End Function

    ''' <summary>
    ''' Requires equal lengths, returns 0 for fewer than 2 points, and otherwise passes the two
    ''' samples as the rows of a 2 by length array.
    ''' </summary>
    Private Function CalculateCorrelation(sample1 As Double(), sample2 As Double()) As Double
        Dim length As Integer = sample1.Length
        If sample2.Length <> length Then
            Throw New ArgumentException("Cannot calculate correlations between samples of different length")
        End If

        If length < 2 Then
            Return 0
        Else
            Dim array2D As Double(,) = New Double(1, length - 1) {}
            For i As Integer = 0 To length - 1
                array2D(0, i) = sample1(i)
                array2D(1, i) = sample2(i)
            Next

            Dim correlation As Double = RskLib.RSK5_CalcArrayCorrelationCoeffsNet(length, array2D, 1)
            Return correlation
        End If
    End Function

#End Region

    ''' <summary>
    ''' Builds one details entry per fitted model. A model that is not valid gets Valid False, an
    ''' empty function and infinite AIC and BIC. A sync data error keeps the model valid but shows
    ''' error text instead of a function. Parameters are always listed, and models are then ranked
    ''' separately by AIC and BIC.
    ''' </summary>
    Private Function PrepareDetails(p_Input As DT.TimeSeries.FitInput, p_Results As DT.TimeSeries.FitResults,
                                    ByVal p_NumSkipped As Integer, p_DataRangeForSynchronization As Excel.Range,
                                    p_DestinationWorksheet As Excel.Worksheet) As TSBatchReport.FitDetails()

        Dim numFits = p_Results.Count()
        Dim fitDetails As TSBatchReport.FitDetails() = New TSBatchReport.FitDetails(numFits - 1) {}

        For i As Integer = 0 To numFits - 1
            fitDetails(i).ModelType = p_Results(i).Series.Model.ToString()
            Dim excelFunction As String
            Try
                If Not p_Results(i).Valid Then
                    ' Routes models that are not valid to the general Catch so they get the
                    ' failure values.
                    Throw New InvalidOperationException()
                End If

                'read start parameters withing try block so we properly recover from failed sync
                Dim startParameters As StartParameters
                ' Start parameters follow the sync mode: AnyValue uses the end side like
                ' LastValue, and numSkipped has the meaning PerformBatchFitting gave it for that
                ' mode.
                If m_Settings.ForecastType = TSFittingSetup.ForecastSyncEnum.LastValue OrElse
                        m_Settings.ForecastType = TSFittingSetup.ForecastSyncEnum.AnyValue Then
                    startParameters = p_Results(i).GetStartParametersEnd(p_NumSkipped) 'use for write function and graph
                Else
                    startParameters = p_Results(i).GetStartParametersBegin(p_NumSkipped) 'use for write function and graph
                End If

                'write function
                Dim tsDefinition = GetTSDefinition(p_Input, p_Results(i), startParameters,
                                                   p_DataRangeForSynchronization, p_DestinationWorksheet, Nothing, 0, True)
                excelFunction = tsDefinition.ExcelFunction(False, True) 'version with (r1c1) style addresses

                fitDetails(i).Valid = True
                fitDetails(i).AtRiskFunction = excelFunction
                fitDetails(i).AICValue = p_Results(i).GetStatistic(DT.TimeSeries.Statistic.StatisticType.AIC).Value
                fitDetails(i).BICValue = p_Results(i).GetStatistic(DT.TimeSeries.Statistic.StatisticType.BIC).Value

            Catch errSyncData As DT.TimeSeries.ErrorSyncDataTooShort
                fitDetails(i).Valid = True
                fitDetails(i).AtRiskFunction = m_StringServer.ResourceString("BatchReport_Message_SyncError", Nothing, Nothing, Nothing) & " " & _
                                               m_StringServer.ResourceString("BatchReport_Message_SyncDataTooShort", Nothing, Nothing, Nothing)
                fitDetails(i).AICValue = p_Results(i).GetStatistic(DT.TimeSeries.Statistic.StatisticType.AIC).Value
                fitDetails(i).BICValue = p_Results(i).GetStatistic(DT.TimeSeries.Statistic.StatisticType.BIC).Value

            Catch ex As Exception
                fitDetails(i).Valid = False
                fitDetails(i).AtRiskFunction = ""
                fitDetails(i).AICValue = Double.PositiveInfinity
                fitDetails(i).BICValue = Double.PositiveInfinity
            End Try

            fitDetails(i).Parameters = p_Results(i).Series.Parameters.Select(Function(p) New Tuple(Of String, Double)(p.Name, p.Value)).ToList()

        Next

        Dim indices As IEnumerable(Of Integer) = Enumerable.Range(0, numFits)

        ' The key sorts valid before invalid and non-NaN before NaN, then by ascending statistic.
        ' E.g. AIC of valid 10, valid NaN, invalid +Inf and valid 8 gives ranks 2, 3, 4 and 1.
        Dim lambda As Func(Of Boolean, Double, Tuple(Of Boolean, Boolean, Double)) = Function(p_Valid As Boolean, p_StatValue As Double)
                                                                                         Return New Tuple(Of Boolean, Boolean, Double)(Not p_Valid, Double.IsNaN(p_StatValue), p_StatValue)
                                                                                     End Function

        indices = indices.OrderBy(Function(i) lambda.Invoke(fitDetails(i).Valid, fitDetails(i).AICValue))
        For i As Integer = 0 To numFits - 1
            fitDetails(indices(i)).AICRank = i + 1
        Next
        ' Orders the AIC ordering again by BIC; OrderBy is stable, so BIC ties keep their AIC
        ' order.
        indices = indices.OrderBy(Function(i) lambda.Invoke(fitDetails(i).Valid, fitDetails(i).BICValue))
        For i As Integer = 0 To numFits - 1
            fitDetails(indices(i)).BICRank = i + 1
        Next

        Return fitDetails
    End Function

    ''' <summary>
    ''' Builds the report definition for one fit. It sets the model function name without its
    ''' leading "Risk", the sync mode, the parameters from the start values, the transformation, the
    ''' sync range and index and, if given, a correlation reference.
    ''' </summary>
    Private Function GetTSDefinition(p_Input As DT.TimeSeries.FitInput, p_FitResult As DT.TimeSeries.FitResult, p_Start As StartParameters,
                                     p_DataRangeForSynchronization As Excel.Range, p_DestinationWorksheet As Excel.Worksheet,
                                     p_CorrelationMatrixRange As Excel.Range, p_CorrelationIndex As Integer, Optional p_UseFullyQualifiedAddress As Boolean = False) As TSDefinition

        Dim name As String = DT.Core.StringUtil.RemoveLeadingString(p_FitResult.Series.Model.FunctionNameAtRisk, "Risk")

        Dim sync As TSDefinition.SynchronizationType
        Select Case m_Settings.ForecastType
            Case TSFittingSetup.ForecastSyncEnum.FirstValue
                sync = Global.Galvator.Risk.Main.TSDefinition.SynchronizationType.FirstValue
            Case TSFittingSetup.ForecastSyncEnum.LastValue
                sync = Global.Galvator.Risk.Main.TSDefinition.SynchronizationType.LastValue
            Case TSFittingSetup.ForecastSyncEnum.AnyValue
                sync = Global.Galvator.Risk.Main.TSDefinition.SynchronizationType.AnyValue
        End Select

        'used only to set where TS functions are located
        'the column inside sheet is used in synchronization
        Dim rng As Excel.Range = XLRange.Resize(p_DestinationWorksheet.Cells, 1, 1)

        Dim parameters As FlexibleValue() = p_FitResult.ParameterListAtRisk(p_Start) _
                                            .Select(Function(p) New FlexibleValue(m_Context, p, False, Nothing)).ToArray

        Dim nativeTransformation = p_Input.Transformation.GetTransformationNativeObject(p_Start)


        'Here we decide to show full address or de-qualified address.
        Dim addressForward As String

        ' Detail sheets and graphs need the full workbook and sheet address; main report columns
        ' use an address relative to the destination sheet.
        If p_UseFullyQualifiedAddress Then
            'REPORTS AND GRAPHS (DETAILS) - full address is needed
            addressForward = p_DataRangeForSynchronization.AddressLocal(True, True, Excel.XlReferenceStyle.xlA1, True)
        Else
            'MAIN REPORT (COLUMNS) - de-qualified address
            addressForward = XLRange.DequalifiedAddress(p_DataRangeForSynchronization, p_DestinationWorksheet, False, True, False)
        End If

        Dim tsDefinition = New TSDefinition(m_Context, name, Nothing, Nothing, Nothing, parameters)
        tsDefinition.Category = New FlexibleValue(m_Context, p_Input.Name)
        tsDefinition.SetTransformationNative(nativeTransformation)
        tsDefinition.Synchronization = sync
        tsDefinition.SyncRange = New FlexibleValue(m_Context, p_DataRangeForSynchronization, addressForward, rng, False)
        ' In AnyValue mode this holds the per-series position set in PerformBatchFitting at the
        ' time of the call.
        tsDefinition.SyncIndex = New FlexibleValue(m_Context, CDbl(m_Settings.ForecastStartIndex), False, Nothing)
        If p_CorrelationMatrixRange IsNot Nothing Then
            ' The correlation index is 1-based, so series 0 refers to entry 1.
            tsDefinition.SetCorrelationMatrix(rng, p_CorrelationMatrixRange, p_CorrelationIndex + 1, p_UseFullyQualifiedAddress)
        End If

        Return tsDefinition
    End Function

    ''' <summary>
    ''' Converts a fraction to a whole percentage; e.g. 0.25 gives CInt(24.5), which rounds half to
    ''' even and yields 24. Does nothing when no window is open.
    ''' </summary>
    Private Sub SetProgres(ByVal p_Progress As Double)
        If m_ProgressWindow IsNot Nothing Then
            m_ProgressWindow.PercentDone = CInt(100 * p_Progress - 0.5)
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the parameterless RefreshUI.
    ''' </summary>
    Private Sub RefreshUI(Optional p_Status As String = Nothing, Optional p_Progress As Double = Double.NaN)
        RefreshUI()
    End Sub

    ''' <summary>
    ''' Pumps the message loop at most every 50 milliseconds but checks for cancel on every call.
    ''' The Static time is kept per instance and starts at the earliest date, so the first call
    ''' always pumps. A cancel throws OperationCanceledException, which PerformBatchFitting turns
    ''' into False.
    ''' </summary>
    Private Sub RefreshUI()
        'Handle user canceling request in message loop.
        Static nextTime As Date = New Date(0)
        If Now > nextTime Then
            System.Windows.Forms.Application.DoEvents()
            nextTime = Now.AddMilliseconds(50)
        End If

        If m_ProgressWindow IsNot Nothing AndAlso m_ProgressWindow.Canceled Then
            Throw New OperationCanceledException()
        End If
    End Sub

    ''' <summary>
    ''' Fitting-phase handler showing which model is being fitted for which series.
    ''' </summary>
    Private Sub BeginFitModel(ByVal p_Model As String, ByVal p_SeriesName As String)
        System.Windows.Forms.Application.DoEvents()
        If m_ProgressWindow IsNot Nothing Then
            m_ProgressWindow.ProgressText = m_StringServer.ResourceString("BatchReport_ProgressBar_Fitting", p_Model, p_SeriesName, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Adds one step per finished model, matching the models-times-series MaxCount set before the
    ''' fitting loop.
    ''' </summary>
    Private Sub EndFitModel(ByVal p_Model As String, ByVal p_SeriesName As String)
        System.Windows.Forms.Application.DoEvents()
        If m_ProgressWindow IsNot Nothing Then
            m_ProgressWindow.CurrentCount += 1
        End If
    End Sub

End Class
