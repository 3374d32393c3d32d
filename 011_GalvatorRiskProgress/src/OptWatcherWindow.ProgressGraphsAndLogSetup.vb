Imports Galvator.DT

Partial Friend Class OptWatcherWindow
    Inherits Galvator.DT.CoreUI.GalvatorForm
    Implements IOptWatcherWindowStopped

    'constant for displaying formula column headers
    'these columns may or may not be shown depending on the logging settings
    'hard constraints are placed sequentially together in the last trial section of the progress tab
    'soft constraints are also placed consecutively but only visible on the efficient frontier tab when it is active so we don't let them share names
    'with hard constraints


    'this class is used to slightly minimize the processing done on each read interval

    'this dictionary maps the index of a hard constraint/target from the last trial group to its watcher config index

    'displays the graph of the last trials optimizing parameter, trials are plotted as the last X trials back from the current number of trials
    'X is set by the user through the drop down on the graph
    Private Sub ProgressTab_UpdateLastTrialsGraph()
        If m_ProgressStepsValues.Count = 0 Then
            Exit Sub
        End If

        ' adjustableYValues holds the x coordinates, which become row 0 of graphPoints.
        ' actualYValues holds the y values. Points are added from right to left.
        Dim adjustableYValues As List(Of Double) = New List(Of Double)
        Dim actualYValues As List(Of Double) = New List(Of Double)
        ' -1 is the current trial's coordinate, which is the right edge of the graph.
        adjustableYValues.Add(-1)
        'add the extra line segment to the left side to visually indicate we are filtering out some earlier trials
        actualYValues.Add(m_ProgressStepsValues(m_ProgressStepsValues.Count - 1))

        'also iterate to backfill until next-previous so we can render step patterns
        If ProgressTab_TrialNumberToGraphCoordinate(m_ProgressStepsTrialNumbers(m_ProgressStepsValues.Count - 1)) < 0 - m_GraphLastTrialsNumTrialsShown Then
            adjustableYValues.Add(0 - m_GraphLastTrialsNumTrialsShown)
            actualYValues.Add(m_ProgressStepsValues(m_ProgressStepsValues.Count - 1))
        Else
            'still add the last trial if the count is too large
            adjustableYValues.Add(ProgressTab_TrialNumberToGraphCoordinate(m_ProgressStepsTrialNumbers(m_ProgressStepsValues.Count - 1)))
            actualYValues.Add(m_ProgressStepsValues(m_ProgressStepsValues.Count - 1))

            ' Walks the steps from newest to oldest. Each step adds a vertical segment at the
            ' previous x, then a horizontal segment back to this step's trial. The walk stops
            ' at the first step left of the window, which is drawn clipped to the left edge.
            For n As Integer = m_ProgressStepsValues.Count - 1 To 0 Step -1
                'add two points for each index, to simulate the step change in the value
                adjustableYValues.Add(adjustableYValues(adjustableYValues.Count - 1))
                actualYValues.Add(m_ProgressStepsValues(n))
                If ProgressTab_TrialNumberToGraphCoordinate(m_ProgressStepsTrialNumbers(n)) < 0 - m_GraphLastTrialsNumTrialsShown Then
                    adjustableYValues.Add(0 - m_GraphLastTrialsNumTrialsShown)
                    actualYValues.Add(m_ProgressStepsValues(n))
                    Exit For
                Else
                    adjustableYValues.Add(ProgressTab_TrialNumberToGraphCoordinate(m_ProgressStepsTrialNumbers(n)))
                    actualYValues.Add(m_ProgressStepsValues(n))
                End If
            Next
        End If

        'copy the collections holding the X and Y values
        Dim graphPoints(,) As Double = New Double(1, actualYValues.Count - 1) {}
        For n As Integer = 0 To actualYValues.Count - 1
            'copy data to graph point array
            graphPoints(0, n) = adjustableYValues(n)
            graphPoints(1, n) = actualYValues(n)
        Next

        'point the structure containing the current graph data to point to this collection being graphed
        m_ProgressInfo.LastTrialsGraphData = graphPoints

        'pump the data into the graph - set optimizer value first
        Dim LineData As New Graphing.LineDataSource(graphPoints)

        ' Curve 0 is reused once it exists. Only its data source is swapped on later updates.
        If PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Count = 0 Then
            PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Add(Graphing.CurveType.LineCurve, LineData, "")
        Else
            PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves(0).ChangeDataSource(LineData)
        End If

    End Sub

    'given a trial number, returns the x coordinate that needs to be plotted for that trial number
    'this is offset by one from the actual trial number
    Private Function ProgressTab_TrialNumberToGraphCoordinate(p_TrialNumber As Double) As Double
        On Error GoTo Err
        Dim returnValue As Double

        ' The current trial maps to -1, so the graph's x axis runs from minus the window size
        ' to -1. For example, with NumTrials = 100, trial 100 plots at -1 and trial 91 plots
        ' at -10.
        returnValue = p_TrialNumber - m_ProgressInfo.NumTrials - 1
Finally_Exit:
        Return returnValue
Err:
        ' Any failure in the calculation yields Int32.MinValue, which is below every window
        ' edge, so callers treat that trial as older than the window and clip it to the left
        ' edge.
        returnValue = Int32.MinValue
        Resume Finally_Exit
    End Function

    Friend Sub ProgressTab_UpdateGraphEfficientFrontier()

        'update EF trials graph
        Dim bestXValues As New List(Of Double)
        Dim bestYValues As New List(Of Double)
        Dim configColumnIndex As Double
        Dim configValue As Double
        Dim zeroBasedEFConfigIndex, zeroBasedLogTrialIndex As Integer

        Dim watcherParmsForThisEFStep As Double
        Dim watcherParmsForThisEFStep_EF_Elapsedtime As Integer
        Dim strDebugString As String = String.Empty
        Dim watcherParmsForThisEFStep_EF_Iterations As Integer
        Dim watcherParmsForThisEFStep_EF_Genes(-1) As Double

        'this bool indicates if the efficient frontier progress steps were processed in increasing or decreasing order
        Dim isIncreasingOrderEF As Boolean

        ' Any error abandons the rest of the update. m_ProgressInfo.EFGraphData is only
        ' replaced after the curve has been changed.
        On Error GoTo Finally_Exit

        CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText($"ProgressTab_UpdateGraphEfficientFrontier, num trial (counting from beginning): {m_ProgressInfo.NumTrials}")

        'given the index of the constraint configuration, use the configuration values 
        'this could contain different ordering than what was generated
        isIncreasingOrderEF = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(1) >=
            m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(0) 'we only need to check the first two values, order is monotonic
        ' Assumes EFConstrainingValues does not exceed the number of entries in the
        ' optimization order collection.
        For zeroBasedEFConfigIndex = 0 To m_Configuration.EFConstrainingValues - 1
            'get the configuration column value (constraining value) for this EF trial
            configColumnIndex = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(zeroBasedEFConfigIndex)

            'now with the config column value, extract the result that matches, this will allow us to insert
            'the data in the correct order
            watcherParmsForThisEFStep = OptSharedXLWatcherUtils.Log_EFGetFrontierSolution(Me.Context, m_Configuration.LogPath,
                                                      zeroBasedEFConfigIndex, watcherParmsForThisEFStep_EF_Iterations,
                                                      watcherParmsForThisEFStep_EF_Elapsedtime, watcherParmsForThisEFStep_EF_Genes, configValue)


            ' A NaN result adds neither an x nor a y value, so bestXValues and bestYValues
            ' stay paired index for index.
            If Not Double.IsNaN(watcherParmsForThisEFStep) Then
                bestXValues.Add(configColumnIndex)

                'normalize the result for the type of optimization goal being performed
                If m_Configuration.RuntimeGoalType = Main.OptimizerGoalType.TargetValue Then
                    ' For a target goal the plotted value is the distance from the target. For
                    ' example, a result of 95 with a target of 100 plots as 5.
                    watcherParmsForThisEFStep = Math.Abs(watcherParmsForThisEFStep - m_Configuration.RuntimeTargetValue)
                End If

                bestYValues.Add(watcherParmsForThisEFStep) 'LogGetOptResult for this trial
            End If
        Next

        If bestYValues.Count > 0 Then
            'copy the collections holding the X and Y values
            Dim graphPoints(,) As Double = New Double(1, bestYValues.Count - 1) {}
            For zeroBasedLogTrialIndex = 0 To bestYValues.Count - 1
                ' Decreasing runs are copied in reverse so the x values always ascend. For
                ' example, constraining values 30, 20, 10 are plotted as 10, 20, 30.
                If isIncreasingOrderEF Then
                    'copy data to graph point array
                    graphPoints(0, zeroBasedLogTrialIndex) = bestXValues(zeroBasedLogTrialIndex)
                    graphPoints(1, zeroBasedLogTrialIndex) = bestYValues(zeroBasedLogTrialIndex)
                Else
                    'copy data to graph point array
                    graphPoints(0, zeroBasedLogTrialIndex) = bestXValues(bestYValues.Count - 1 - zeroBasedLogTrialIndex)
                    graphPoints(1, zeroBasedLogTrialIndex) = bestYValues(bestYValues.Count - 1 - zeroBasedLogTrialIndex)
                End If

                ' The debug text is only built when logging is enabled, so formatting is
                ' skipped otherwise.
                If CType(Me.Context, DT.Core.ProductContext).DebugLog.Enabled Then strDebugString = $"{strDebugString} ({graphPoints(0, zeroBasedLogTrialIndex)}, {graphPoints(1, zeroBasedLogTrialIndex)})"
            Next

            If CType(Me.Context, DT.Core.ProductContext).DebugLog.Enabled Then CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText($"ProgressTab_UpdateGraphEfficientFrontier, updating EF graph with this data: {strDebugString}")

            ' Line style and width are set only when the curve is first created. Later updates
            ' keep them.
            If PalGraphAllTrials_EfficientFrontier.Graph.Curves.Count > 0 Then
                CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("FormProgressEF, about to ChangeDataSource for EF graph")
                Dim LineData As New Graphing.LineDataSource(graphPoints)
                PalGraphAllTrials_EfficientFrontier.Graph.Curves(0).ChangeDataSource(LineData)

                CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("FormProgressEF, ChangeDataSource returned for EF graph")
            Else
                CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("FormProgressEF, about to add curve to EF graph")
                Dim LineData As New Graphing.LineDataSource(graphPoints)
                Dim GraphCurve As Graphing.GraphCurve
                GraphCurve = PalGraphAllTrials_EfficientFrontier.Graph.Curves.Add(Graphing.CurveType.LineCurve, LineData, "")
                CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("FormProgressEF, the call to add curve to EF graph returned")

                CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("FormProgressEF, about to set curve properties for EF graph")
                GraphCurve.LineStyle = Graphing.LineStyle.Solid
                GraphCurve.LineWidth = Graphing.LineWidth.Thick
                CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("FormProgressEF, done setting curve properties for EF graph")
            End If
            ' Keeps the plotted points so the current EF graph data can be read back later.
            m_ProgressInfo.EFGraphData = graphPoints
        Else
            CType(Me.Context, DT.Core.ProductContext).DebugLog.WriteText("ProgressTab_UpdateGraphEfficientFrontier, no EF points found to update graph.")
        End If
Finally_Exit:
    End Sub

    'initializes any UI controls on the logging tab with configuration values
    'as well as building the list of logged columns and their configuration defaults
    Friend Sub LoggingTab_Initialize()
        ' Any exception is swallowed. An error before the end also skips
        ' DXGridViewLog_Initialize, which leaves the log grid without columns.
        Try
            'start by configuring the dropdown for logging
            Dim CurrentCombo As Galvator.DT.CoreUI.PalEnumCombo = PalEnumComboLogTrials
            'clear all items first
            CurrentCombo.Properties.Items.Clear()

            'the number of attempts is a function of the complexity and the type of solve
            If m_Configuration.AnalysisType = Main.OptimizerAnalysisType.Standard Then
                'in optimization mode, can log the first trial and the best
                CurrentCombo.ConfigureEnumItems(
                    Function(p_value As Integer) Utilities.WatcherLogTrialsToDisplayString(p_value, Me.ProductContext),
                    New Integer() {WatcherLogTrials.AllTrials, WatcherLogTrials.ProgressSteps})
            Else
                'hard coding one item for the EF
                CurrentCombo.ConfigureEnumItems(
                    Function(p_value As Integer) Utilities.WatcherLogTrialsToDisplayString(p_value, Me.ProductContext),
                    New Integer() {0})
                Dim constraintText As String
                ' These entries follow the single enum item and are added in optimization
                ' order, one for each constraining value.
                For n As Integer = 0 To m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
                    constraintText = String.Format("{0} {1} {2}",
                                            m_Configuration.EFConstraintDisplayFormula_LHSide,
                                            Main.OptUtilsGeneral.ConstraintOperatorToString(m_Configuration.EFOperator_Cached),
                                            CStr(m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(n)).Trim)
                    CurrentCombo.Properties.Items.Add(Me.Localizer.MiscText("EFLogProgressStepsOption", constraintText))
                Next
            End If

            'set the default value
            CurrentCombo.SelectedEnum = WatcherLogTrials.AllTrials
            CurrentCombo = Nothing

            'next, with one column per trial, we need to begin enumerating columns to display in the work sheet
            Dim currentConfigurationIndex As Integer = 0 'could start with constraint 0 or after the minimize/maximize
            m_ConstraintsInfo = New List(Of OptProgressConstraintInfo)
            Dim thisConstraintInfo As OptProgressConstraintInfo
            For n As Integer = 0 To m_Configuration.NumConstraints - 1
                'initialize LogConstraint variables in preparation for reading constraint info
                Dim LogConstraintName As String = String.Empty
                Dim LogConstraintType As Integer
                Dim LogConstraintReportAsNumber As Boolean

                Dim errorCode As Integer
                errorCode = Galvator.DT.Core.EvLib.EvLogGetConstraintInfoWVB(Me.Context, m_Configuration.LogPath, n, LogConstraintName, LogConstraintType, LogConstraintReportAsNumber)
                ' A non-zero return is logged, but the constraint is still added with whatever
                ' values came back.
                If errorCode <> 0 Then Galvator.DT.Core.EvLib.LogEvLibError(Me.Context, System.Reflection.MethodBase.GetCurrentMethod().Name, "EvLogGetConstraintInforWVB", errorCode, True)

                'add constraint information and properties
                thisConstraintInfo = New OptProgressConstraintInfo(Me.Context, m_Configuration.AllConstraints_IsDate_Item(n), m_Configuration.AllConstraints_NumberFormat_Item(n),
                    m_Configuration.AllConstraints_IsDistributed_Item(n), m_Configuration.AllConstraints_DistributionStatistic_Item(n), m_Configuration.AllConstraints_DistributedRange_Item(n)) With {
                    .ConstraintName = Trim(LogConstraintName),
                    .ColumnName = If(LogConstraintType = 0,
                        $"{LOGColumnKeyHardConstraintPrefix}{n}",
                        $"{LOGColumnKeySoftConstraintPrefix}{n}"),
                    .IsHardConstraint = LogConstraintType = 0,
                    .ReportAsNumber = LogConstraintReportAsNumber,
                    .CollectionIndex = n
                }

                ' Only hard constraints advance currentConfigurationIndex, so the dictionary
                ' maps a position among hard constraints to the overall constraint index. For
                ' example, types soft, hard, hard give {0→1, 1→2}.
                If LogConstraintType = 0 Then
                    ' Dictionary.Add throws on an existing key, so m_HardConstraintIndexes
                    ' must exist and be empty before this loop runs.
                    m_HardConstraintIndexes.Add(currentConfigurationIndex, n)
                    currentConfigurationIndex += 1
                End If

                m_ConstraintsInfo.Add(thisConstraintInfo)
            Next

            'load the dx grid for logging now
            DXGridViewLog_Initialize()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DXGridViewLog_Initialize()
        'take care of the column sizing and initial population of the gridviewLog 
        DT.CoreUI.DXGridUtil.ApplyGridViewDefaults(DXGridViewLog, False, False, True, True)
        With DXGridViewLog
            'work around for empty empty row that exists with unbound source
            .OptionsCustomization.AllowFilter = False

            'we will use a single select mode
            .OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
            .FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus

            ' Forces the grid to finish initializing before its columns are rebuilt.
            .GridControl.ForceInitialize()

            ' Columns are cleared first so that calling this again rebuilds the columns rather
            ' than appending a second set.
            .Columns.Clear()

            ' Column additions are batched between BeginUpdate and EndUpdate.
            .GridControl.BeginUpdate()

            'The two columns below correspond to the minimize/maximize cell, fixed distribution or target information and the constraint results
            'There are also N number of columns corresponding to the input adjustable cells
            'first column is the minimize/maximize/target check and its easy to add. goes in the first column!
            'column - trial number
            Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                LOGColumnKeyTrial, Me.Localizer.GridColumnHeader(DXGridLog, "Trial"),
                DevExpress.Data.UnboundColumnType.Integer, 60)
            'column - trial elapsed time
            Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                LOGColumnKeyElapsedTime, Me.Localizer.GridColumnHeader(DXGridLog, "TimeElapsed"),
                DevExpress.Data.UnboundColumnType.DateTime, 100)
            'column - trial iteration number
            Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                LOGColumnKeyIterations, Me.Localizer.GridColumnHeader(DXGridLog, "Iterations"),
                DevExpress.Data.UnboundColumnType.Integer, 60)
            'column - output result value at end of trial
            Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                LOGColumnKeyResult, Me.Localizer.GridColumnHeader(DXGridLog, "Result"),
                DevExpress.Data.UnboundColumnType.Decimal, 100)

            ' The four distribution columns exist only when the target is distributed. Every
            ' later column shifts by four when they are present.
            If m_Configuration.TargetIsDistributed Then
                'column key - distribution mean
                Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                    LOGColumnKeyOutputMean, Me.Localizer.GridColumnHeader(DXGridLog, "OutputMean"),
                    DevExpress.Data.UnboundColumnType.Decimal, 100)
                'column key - distribution standard deviation
                Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                    LOGColumnKeyOutputStdDev, Me.Localizer.GridColumnHeader(DXGridLog, "OutputStdDev"),
                    DevExpress.Data.UnboundColumnType.Decimal, 100)
                'column key - distribution minimum
                Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                    LOGColumnKeyOutputMin, Me.Localizer.GridColumnHeader(DXGridLog, "OutputMin"),
                    DevExpress.Data.UnboundColumnType.Decimal, 100)
                'column key - distribution maximum
                Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                    LOGColumnKeyOutputMax, Me.Localizer.GridColumnHeader(DXGridLog, "OutputMax"),
                    DevExpress.Data.UnboundColumnType.Decimal, 100)
            End If

            'now with two base columns added, there is a column for {each input adjustable cell name}, use the list we recorded before running
            m_AdjustableCellsInfo = m_Configuration.AllAdjustableCellNames.ToArray()

            'add a column for each adjustable cell
            Dim currentCellIndex As Integer = 0
            ' Gene column keys use the zero-based position in AllAdjustableCellNames, so log
            ' values must be matched by that same order.
            For Each cellName As String In m_AdjustableCellsInfo
                Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                    $"{LOGColumnKeyGenesPrefix}{currentCellIndex}", cellName,
                    DevExpress.Data.UnboundColumnType.Decimal, 100)
                currentCellIndex += 1
            Next

            'if this is EF, then we need to add parts of the configuration into the result
            If m_Configuration.AnalysisType = Main.OptimizerAnalysisType.EfficientFrontier Then
                ' This column is added with a width of 0.
                Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                    LOGColumnKeyEFFormula, m_Configuration.EFConstraintDisplayFormula_LHSide,
                    DevExpress.Data.UnboundColumnType.Decimal, 0)
            End If

            'add columns for all constraints. the hard ones go first, so we can hide the others more easily
            If m_ConstraintsInfo.FirstOrDefault(Function(x) x.IsHardConstraint) IsNot Nothing Then
                ' Hard constraint columns are added before soft ones, so all soft columns sit
                ' together at the end of the grid.
                m_ConstraintsInfo.Where(Function(x) x.IsHardConstraint).ToList().ForEach(
                    Sub(x)
                        Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                        x.ColumnName, x.ConstraintName,
                        DevExpress.Data.UnboundColumnType.Decimal, 100)
                    End Sub)
            End If

            If m_ConstraintsInfo.FirstOrDefault(Function(x) Not x.IsHardConstraint) IsNot Nothing Then
                m_ConstraintsInfo.Where(Function(x) Not x.IsHardConstraint).ToList().ForEach(
                    Sub(x)
                        Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewLog,
                        x.ColumnName, x.ConstraintName,
                        DevExpress.Data.UnboundColumnType.Decimal, 100)
                    End Sub)
            End If

            .OptionsClipboard.CopyColumnHeaders = DevExpress.Utils.DefaultBoolean.True

            .GridControl.EndUpdate()
        End With
        ' The unbound source is attached only after every column is in place.
        Galvator.DT.CoreUI.DXGridUtil.AttachUnboundSource(DXGridViewLog, 0)
    End Sub

End Class
