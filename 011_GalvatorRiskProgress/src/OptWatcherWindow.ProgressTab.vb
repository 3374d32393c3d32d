' Drives the progress tab of the optimization watcher window. It shows two graphs whose roles
' depend on the analysis type: for a standard run, an all-trials graph of the best value so far
' and a last-trials graph; for an efficient frontier run, a progress graph with one curve per
' selected constraining value and the frontier graph itself. ProgressTabInitialize_EF and
' ProgressTab_InitializeAfterFirstTrial set up axes and state, ProgressTab_UpdateProgressStepInfo
' records each new best value as step points, and ProgressTab_Update pushes those points to the
' curves. Step points live in shared fields: m_AllTrialsGraphData and the step lists for standard
' runs, and per-constraining-value arrays, counts and last-seen values for frontier runs. Errors
' are caught with On Error and are logged or ignored rather than raised.
#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports System.Resources
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.Risk.Main

#End Region

Partial Friend Class OptWatcherWindow
    Inherits GalvatorForm
    Implements IOptWatcherWindowStopped

#Region "Private Members"

#Region "Optimization Progress Graphs tab"

#Region "Standard optimization"

#End Region

#Region "Efficient frontier optimization"

#End Region

#End Region

#End Region

#Region "Progress Tab"

#Region "Efficient Frontier"

    ''' <summary>
    ''' Prepares the progress tab for an efficient frontier run: graphs, axis ranges, formats and
    ''' the per-constraining-value state used by the update methods. Any error jumps to
    ''' Errors_Handler, which logs it and skips the rest of the setup.
    ''' </summary>
    Private Sub ProgressTabInitialize_EF()

        Dim l_MinEFConstrainingValue, l_MaxEFConstrainingValue As Double

        ' This count sizes every per-constraining-value structure built below.
        Dim l_EFNumberOfConstrainingValues = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count

        On Error GoTo Errors_Handler

        m_AllTrialsGraphDataArrays = New List(Of Double(,))(l_EFNumberOfConstrainingValues)
        ' Entries 0 to count-1 start at NaN. NaN compares unequal to every value, so the first
        ' frontier value read for a constraining value always counts as new.
        ReDim m_LastSeenBestValue_EF(0 To l_EFNumberOfConstrainingValues)
        For l_ConstrainingValueIndex As Integer = 0 To l_EFNumberOfConstrainingValues - 1
            ' Each constraining value starts with an empty placeholder array; once points exist,
            ' row 0 holds trial numbers and row 1 best values.
            m_AllTrialsGraphDataArrays.Add(New Double(-1, -1) {})
            m_LastSeenBestValue_EF(l_ConstrainingValueIndex) = Double.NaN
        Next l_ConstrainingValueIndex
        ' A point count of zero tells ProgressTab_UpdateProgressStepInfoPerConstrainingValue_EF to
        ' start that value's array afresh.
        ReDim m_AllTrialsGraphNumPoints_EF(0 To l_EFNumberOfConstrainingValues)

        Context.DebugLog.WriteText("About to create graph to create progress PGrGraph object", False)
        m_GraphAllTrials = New LineGraph(GraphUsage.Normal, String.Empty, Context)

        Context.DebugLog.WriteText("About to create graph to create efficient frontier PGrGraph object", False)
        m_GraphEfficientFrontier = New LineGraph(GraphUsage.Normal, String.Empty, Context)

        Context.DebugLog.WriteText("About to assign PGrGraph object to the left control", False)
        ' The frontier graph goes into PalGraphAllTrials_EfficientFrontier and m_GraphAllTrials
        ' into the progress control, so later rescaling of m_GraphAllTrials acts on the progress
        ' graph.
        Me.PalGraphAllTrials_EfficientFrontier.Graph = m_GraphEfficientFrontier
        Context.DebugLog.WriteText("About to assign PGrGraph object to the right control", False)
        PalGraphLastTrials_ProgressConstrainingValues.Graph = m_GraphAllTrials
        Context.DebugLog.WriteText("Done assigning PGrGraph objects to controls", False)

        Localizer.SetControlText(PalTLPLabelOptimizationStatus, Nothing)

        Context.DebugLog.WriteText("About to make legend of left graph invisible", False)
        Context.DebugLog.WriteText("About to make legend of right graph invisible", False)
        PalGraphAllTrials_EfficientFrontier.Graph.Legend.Visible = False
        Context.DebugLog.WriteText("Done making legends invisible", False)


        Context.DebugLog.WriteText("About to assign title to progress graph", False)
        PalGraphLastTrials_ProgressConstrainingValues.Graph.Title.AutomaticMainText =
            Localizer.MiscText("EFProgressGraph")

        With PalGraphAllTrials_EfficientFrontier.Graph


            Context.DebugLog.WriteText("About to assign title to EF graph", False)

            ' With a target-value goal, the frontier title gets an extra description line after a
            ' line break.
            If m_Configuration.RuntimeGoalType = OptimizerGoalType.TargetValue Then
                .Title.AutomaticMainText = String.Format("{0}{1}{2}", Localizer.MiscText("EFGraphTitle"), vbNewLine,
                                                         Localizer.MiscText("EFGraphDescriptionForTarget"))
            Else
                .Title.AutomaticMainText = Localizer.MiscText("EFGraphTitle")

            End If

            Context.DebugLog.WriteText("Done assigning title to EF graph", False)


            ' The first and last constraining values in optimization order are the range ends. The
            ' order may run either way, so the comparison below passes the smaller one first: 50
            ' first and 10 last gives DefineCustomAutoscaling(10, 50). An empty collection makes
            ' Item(0) raise, which ends setup in the handler.
            l_MinEFConstrainingValue = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.
                    Item(0)
            l_MaxEFConstrainingValue =
                    m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.
                            Item(m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1)

            Context.DebugLog.WriteText("FormProgressEF, about to DefineCustomAutoscaling for EF graph", False)
            If l_MinEFConstrainingValue < l_MaxEFConstrainingValue Then
                .XAxis.DefineCustomAutoscaling(l_MinEFConstrainingValue, l_MaxEFConstrainingValue)
            Else
                .XAxis.DefineCustomAutoscaling(l_MaxEFConstrainingValue, l_MinEFConstrainingValue)
            End If

            Context.DebugLog.WriteText("FormProgressEF, about to set ScalingIsAutomatic for EF graph XAxis", False)
            .XAxis.ScalingIsAutomatic = True

            Context.DebugLog.WriteText(
                "FormProgressEF, about to set ManualScalingAllowed for EF graph XAxis and YAxis", False)
            .XAxis.ManualScalingAllowed = False
            .YAxis.ManualScalingAllowed = False

            Context.DebugLog.WriteText("FormProgressEF, about to set TitleText for EF graph XAxis and YAxis", False)
            ' Axis titles come straight from the configuration: the constraint formula on X and
            ' the objective text on Y.
            .XAxis.TitleText = m_Configuration.EFConstraintFormula
            .YAxis.TitleText = m_Configuration.OptimizationObjectiveStr

            Context.DebugLog.WriteText("FormProgressEF, done setting properties of EF graph", False)

        End With

        ' m_ConstrainingValuesWithCurves selects which constraining-value indices get a curve on
        ' the progress graph; only its keys are looked up. m_ConstrainingValueIndexToCurveIndex is
        ' filled later as curves are created.
        m_ConstrainingValuesWithCurves = New Dictionary(Of Integer, String)
        m_ConstrainingValueIndexToCurveIndex = New Dictionary(Of Integer, Integer)
        ' Up to MAX_CURVES_TO_SHOW values, every index gets a curve.
        If (m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count <= MAX_CURVES_TO_SHOW) Then
            For l_ConstrainingValue As Integer = 0 To m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
                m_ConstrainingValuesWithCurves.Add(l_ConstrainingValue, Str(l_ConstrainingValue))
            Next l_ConstrainingValue
        Else
            ' Otherwise ten indices are picked: the first, the last, and eight spread between them
            ' by flooring k*(count-1)/9 for k = 1 to 8. With 20 values, (count-1)/9 is about 2.11,
            ' which gives indices 0, 2, 4, 6, 8, 10, 12, 14, 16 and 19.
            m_ConstrainingValuesWithCurves.Add(0, Str(0))
            For l_CVPositionInLittle10 As Integer = 1 To 8
                Dim l_CVIndex As Integer =
                        Math.Floor(
                            l_CVPositionInLittle10 *
                            ((m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1) / 9))
                m_ConstrainingValuesWithCurves.Add(l_CVIndex, Str(l_CVIndex))
            Next l_CVPositionInLittle10
            m_ConstrainingValuesWithCurves.Add(
                m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1,
                Str(m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1))
        End If
        ' Both Y axes show dates only when target cells are dates and the statistic is neither
        ' standard deviation nor percentile.
        If m_Configuration.TargetCellValuesTreatedAsDates And (Not (m_Configuration.TargetDistributionStatistic =
                                                                    OptimizerStatistic.StdDeviation Or
                                                                    m_Configuration.TargetDistributionStatistic =
                                                                    OptimizerStatistic.Percentile)) Then
            Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, about to set DateScaling", False)
            PalGraphLastTrials_ProgressConstrainingValues.Graph.YAxis.DateScaling = True
            PalGraphAllTrials_EfficientFrontier.Graph.YAxis.DateScaling = True
            Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, set DateScaling", False)
        End If

        Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, about to set number format of Y axes", False)
        Dim l_E As String
        ' The Y number format comes from the stopping information in stop mode and from the live
        ' progress info otherwise; both graphs get the same format.
        If (m_OptimizationStopMode) Then
            l_E = m_StoppingInformation.TargetFormatter.ExcelNumberFormatEquivalent(0)
        Else
            l_E = m_ProgressInfo.TargetFormatter.ExcelNumberFormatEquivalent(0)
        End If
        PalGraphAllTrials_EfficientFrontier.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = l_E
        PalGraphLastTrials_ProgressConstrainingValues.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = l_E
        Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, done setting number format of Y axes", False)
        ' With date constraining values, the frontier X axis always uses dates, while the progress
        ' graph's X axis does so only under the same statistic condition as the Y axes.
        If m_Configuration.EFConstrainedCellValuesTreatedAsDates Then
            Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, about to set X Axis DateScaling", False)
            If Not (m_Configuration.TargetDistributionStatistic = OptimizerStatistic.StdDeviation Or
                    m_Configuration.TargetDistributionStatistic = OptimizerStatistic.Percentile) Then
                PalGraphLastTrials_ProgressConstrainingValues.Graph.XAxis.DateScaling = True
            End If
            PalGraphAllTrials_EfficientFrontier.Graph.XAxis.DateScaling = True
            Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, done setting X axis DateScaling", False)
        End If

        Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, about to set number format of X axis of EF graph", False)
        ' The frontier X format is chosen from the span from first to last constraining value,
        ' taken in optimization order.
        PalGraphAllTrials_EfficientFrontier.Graph.ExcelCellNumberFormat(
            NumberFormatUsage.StatisticXDimensioned) =
            m_Configuration.EFConstrainedCellNumberFormatter(Context).ExcelNumberFormatEquivalent(l_MaxEFConstrainingValue -
                                                                                                 l_MinEFConstrainingValue)
        Context.DebugLog.WriteText("WATCHER, ProgressTab_Initialize, done setting number format of X axis of EF graph", False)

' This label is also reached by fall-through after a successful run; Err.Number is 0 then, and
' nothing is logged.
Errors_Handler:

        If (Err.Number <> 0) Then
            Context.DebugLog.WriteText(
                String.Format("Error initializing progress tab in Watcher: {0}", Err.Description), False)
        End If

Errors_Cleanup:

    End Sub

#End Region

    ''' <summary>
    ''' Sets the initial X ranges once the first trial is in, dispatching on analysis type. A
    ''' frontier run uses only p_NumLastTrialsToShow, as its progress graph's starting trial range;
    ''' p_GraphAllTrialsInitialNumTrialsShown is ignored there.
    ''' </summary>
    Private Sub ProgressTab_InitializeAfterFirstTrial(p_GraphAllTrialsInitialNumTrialsShown As Integer,
                                                      p_NumLastTrialsToShow As Integer)
        If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
            ProgressTab_InitializeAfterFirstTrial_Standard(p_GraphAllTrialsInitialNumTrialsShown,
                                                           p_NumLastTrialsToShow)
        Else
            ProgressTab_InitializeAfterFirstTrial_EF(p_NumLastTrialsToShow)
        End If
    End Sub


    Private Sub ProgressTab_InitializeAfterFirstTrial_Standard(p_GraphAllTrialsInitialNumTrialsShown As Integer,
                                                               p_NumLastTrialsToShow As Integer)

        On Error GoTo Errors_Handler

        ' The last-trials X axis runs from minus the count shown up to 0; with 50, the range is
        ' -50 to 0.
        m_GraphLastTrialsNumTrialsShown = p_NumLastTrialsToShow
        With PalGraphLastTrials_ProgressConstrainingValues.Graph
            .Title.AutomaticMainText = Localizer.MiscText("LastTrialsGraphTitle", m_GraphLastTrialsNumTrialsShown)
            .XAxis.DefineCustomAutoscaling(-m_GraphLastTrialsNumTrialsShown, 0)
            .XAxis.ScalingIsAutomatic = True
            .XAxis.ManualScalingAllowed = False
            .YAxis.ManualScalingAllowed = False
        End With
        With PalGraphAllTrials_EfficientFrontier.Graph
            .Title.AutomaticMainText = Localizer.MiscText("AllTrialsGraphTitle")
            ' The all-trials range runs from 0 to the given count. m_GraphAllTrialsNumTrialsShown
            ' records that width so ProgressTab_UpdateAllTrialsGraph can tell when trials overrun
            ' it.
            .XAxis.DefineCustomAutoscaling(0, p_GraphAllTrialsInitialNumTrialsShown)
            m_GraphAllTrialsNumTrialsShown = p_GraphAllTrialsInitialNumTrialsShown
            .XAxis.ScalingIsAutomatic = True
            .XAxis.ManualScalingAllowed = False
            .YAxis.ManualScalingAllowed = False
        End With

' As in the frontier setup, fall-through reaches this label with Err.Number 0, so only real errors
' are logged.
Errors_Handler:

        If (Err.Number <> 0) Then
            DebugLog.WriteText(
                String.Format("Error in ProgressTab_InitializeAfterFirstTrial in Watcher: {0}", Err.Description),
                False)
        End If

    End Sub


    Private Sub ProgressTab_InitializeAfterFirstTrial_EF(p_GraphCurrentOptimizationInitialNumTrialsShown As Integer)

        On Error GoTo Errors_Handler

        ' Records the starting width so ProgressTab_UpdateAllTrialsGraph_EF widens the progress X
        ' axis only after the trial count passes it.
        m_GraphAllTrialsNumTrialsShown = p_GraphCurrentOptimizationInitialNumTrialsShown
        Context.DebugLog.WriteText(
            "FormProgressEF.ProgressTab_InitializeAfterFirstTrial, about to set properties of PalGraphCurrentConstrainingValue",
            False)
        Context.DebugLog.WriteText("About to set some properties of progress graph", False)
        With PalGraphLastTrials_ProgressConstrainingValues.Graph
            .XAxis.DefineCustomAutoscaling(0, p_GraphCurrentOptimizationInitialNumTrialsShown)
            .XAxis.ScalingIsAutomatic = True
            .XAxis.ManualScalingAllowed = False
            .YAxis.ManualScalingAllowed = False
        End With
        Context.DebugLog.WriteText(
            "FormProgressEF.ProgressTab_InitializeAfterFirstTrial, set properties of PalGraphCurrentConstrainingValue",
            False)

Errors_Handler:
        If (Err.Number <> 0) Then
            Context.DebugLog.WriteText(
                String.Format("Error in ProgressTab_InitializeAfterFirstTrial in Watcher: {0}", Err.Description),
                False)
        End If

    End Sub


    ''' <summary>
    ''' Only toggles visibility; graph content comes from the initialize and update methods.
    ''' </summary>
    Private Sub ProgressTab_ShowGraphs()

        PalGraphLastTrials_ProgressConstrainingValues.Visible = True
        PalGraphAllTrials_EfficientFrontier.Visible = True

    End Sub

    ''' <summary>
    ''' Records new best values as step points, dispatching on analysis type; ProgressTab_Update
    ''' later turns the stored points into curves.
    ''' </summary>
    Friend Sub ProgressTab_UpdateProgressStepInfo()
        If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
            UpdateProgressStepInfo_Standard()
        Else
            UpdateProgressStepInfo_EF()
        End If
    End Sub


    ''' <summary>
    ''' Appends step points for a standard run to m_AllTrialsGraphData, with trial numbers in row 0
    ''' and best penalized values in row 1, and mirrors each improvement in
    ''' m_ProgressStepsTrialNumbers and m_ProgressStepsValues. Once the step list exceeds
    ''' MAX_PROGRESS_STEPS_TO_SHOW nothing more is added, and any error ends the call silently at
    ''' Errors_Handler.
    ''' </summary>
    Private Sub UpdateProgressStepInfo_Standard()

        Dim l_NumTrials As Double
        Dim l_BestValueWithPenalties As Double

        On Error GoTo Errors_Handler

        If m_ProgressStepsValues.Count <= MAX_PROGRESS_STEPS_TO_SHOW Then

            DebugLog.WriteText(String.Format("WATCHER: about to call EvPopGetProgressStepCount({0})", m_Configuration.PopHandle), False)
            If (m_ProgressInfo.BestSolutionExists) Then
                l_NumTrials = m_ProgressInfo.NumTrials
                l_BestValueWithPenalties = m_ProgressInfo.BestValueWithPenalties
                ' A point is added only when a best solution exists and its penalized value is a
                ' number that differs from the last one seen, so calls between improvements add
                ' nothing.
                If (m_ProgressInfo.BestValueWithPenalties <> m_LastSeenBestValue) AndAlso (Not Double.IsNaN(l_BestValueWithPenalties)) Then
                    m_LastSeenBestValue = l_BestValueWithPenalties
                    ' On the first improvement, the line starts at trial 1 with the original value
                    ' when that value is known, giving two points at once; otherwise it starts
                    ' with a single point at the current trial.
                    If m_AllTrialsGraphNumPoints = 0 Then
                        Dim l_OriginalValueWithPenalties As Double = m_ProgressInfo.OriginalValueWithPenalties
                        If Not Double.IsNaN(l_OriginalValueWithPenalties) Then
                            'add two points, trialnumber 1 (currentnumber) corresponding to the original value and a new one
                            m_AllTrialsGraphNumPoints = 2
                            ' ReDim Preserve can resize only the last dimension, which is why
                            ' trial columns are the second index.
                            ReDim Preserve m_AllTrialsGraphData(0 To 1, 0 To (m_AllTrialsGraphNumPoints - 1))
                            m_ProgressStepsTrialNumbers.Add(1)
                            m_ProgressStepsValues.Add(l_OriginalValueWithPenalties)
                            m_AllTrialsGraphData(0, 0) = 1
                            m_AllTrialsGraphData(1, 0) = l_OriginalValueWithPenalties
                            m_ProgressStepsTrialNumbers.Add(l_NumTrials)
                            m_ProgressStepsValues.Add(l_BestValueWithPenalties)
                            m_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints - 1)) = l_NumTrials
                            m_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints - 1)) = l_BestValueWithPenalties
                        Else
                            m_ProgressStepsTrialNumbers.Add(l_NumTrials)
                            m_ProgressStepsValues.Add(l_BestValueWithPenalties)
                            m_AllTrialsGraphNumPoints = 1
                            ReDim Preserve m_AllTrialsGraphData(0 To 1, 0 To (m_AllTrialsGraphNumPoints - 1))
                            m_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints - 1)) = l_NumTrials
                            m_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints - 1)) = l_BestValueWithPenalties
                        End If
                    Else
                        'add two more points
                        m_ProgressStepsTrialNumbers.Add(l_NumTrials)
                        m_ProgressStepsValues.Add(l_BestValueWithPenalties)
                        ' Each later improvement adds a step: first a point at the new trial with
                        ' the previous best value, then one with the new value. With (1, 100) and
                        ' (40, 90) stored and a new best of 85 at trial 70, the array grows to
                        ' four columns ending in (70, 90) and (70, 85). The step lists get only
                        ' one entry.
                        m_AllTrialsGraphNumPoints += 2
                        ReDim Preserve m_AllTrialsGraphData(0 To 1, 0 To (m_AllTrialsGraphNumPoints - 1))
                        m_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints - 1)) = l_NumTrials
                        m_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints - 1)) = l_BestValueWithPenalties
                        m_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints - 2)) = l_NumTrials
                        m_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints - 2)) = m_AllTrialsGraphData(1,
                                                                                                        (
                                                                                                            m_AllTrialsGraphNumPoints -
                                                                                                            3))
                    End If
                End If
            End If

        End If


Errors_Handler:

    End Sub


    ''' <summary>
    ''' Refreshes every constraining value, including those without a curve; the full list of arrays
    ''' is later handed to m_ProgressInfo.
    ''' </summary>
    Private Sub UpdateProgressStepInfo_EF()

        For l_ConstrainingValueIndex As Integer = 0 To m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
            ProgressTab_UpdateProgressStepInfoPerConstrainingValue_EF(l_ConstrainingValueIndex)
        Next l_ConstrainingValueIndex

    End Sub


    ''' <summary>
    ''' Reads the current frontier value for one constraining value from the optimization log and,
    ''' when it has changed, appends step points to that value's array in
    ''' m_AllTrialsGraphDataArrays. The helper's other arguments are only passed through; only its
    ''' return value is used here. A NaN value leaves everything unchanged, and any error ends the
    ''' call silently.
    ''' </summary>
    Private Sub ProgressTab_UpdateProgressStepInfoPerConstrainingValue_EF(ByVal p_ConstrainingValueIndex As Integer)

        Dim l_ExtraFrontierColumnIndex, l_ExtraConstrainingValueColumnIndex As Integer
        Dim l_AllTrialsGraphData(,) As Double
        Dim l_LastSeenBestValue As Double
        Dim l_BestValueWithPenalties As Double
        Dim l_NumTrials As Double
        Dim l_VectorOfExtraFrontierValues() As Double = New Double() {}

        On Error GoTo Errors_Handler

        Context.DebugLog.WriteText(
            String.Format(
                "ProgressTab_UpdateProgressStepInfoPerConstrainingValue, p_ConstrainingValueIndex = {0}",
                p_ConstrainingValueIndex), False)

        l_BestValueWithPenalties = OptSharedXLWatcherUtils.Log_EFGetFrontierSolution(Context, m_Configuration.LogPath, p_ConstrainingValueIndex, l_ExtraFrontierColumnIndex,
                                                                 l_ExtraConstrainingValueColumnIndex,
                                                                 l_VectorOfExtraFrontierValues,
                                                                 l_LastSeenBestValue)

        Context.DebugLog.WriteText(String.Format("l_BestValueWithPenalties = {0}", l_BestValueWithPenalties),
                                   False)

        If Not Double.IsNaN(l_BestValueWithPenalties) Then
            ' The trial count from the same log stamps the new points.
            l_NumTrials = OptSharedXLWatcherUtils.Log_GetTrialCount(Context, m_Configuration.LogPath)

            Context.DebugLog.WriteText(String.Format("l_TrialNum = {0}", l_NumTrials), False)

            If l_BestValueWithPenalties <> m_LastSeenBestValue_EF(p_ConstrainingValueIndex) Then
                m_LastSeenBestValue_EF(p_ConstrainingValueIndex) = l_BestValueWithPenalties

                ' For the first point, l_AllTrialsGraphData is still Nothing, so ReDim Preserve
                ' just creates a 2-by-1 array holding (trial count, value), which replaces the
                ' empty placeholder.
                If m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) = 0 Then
                    'add first point

                    Context.DebugLog.WriteText("Adding first point", False)

                    m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) = 1

                    ReDim Preserve l_AllTrialsGraphData(0 To 1, 0 To (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 1))
                    l_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 1)) = l_NumTrials
                    l_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 1)) = l_BestValueWithPenalties

                Else
                    Context.DebugLog.WriteText("Adding two more points", False)

                    'add two more points
                    m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) += 2
                    ' Later changes load the stored array and add a step pair as in the standard
                    ' case. With (12, 5.0) stored and a new value of 4.2 at trial 30, the array
                    ' becomes (12, 5.0), (30, 5.0), (30, 4.2).
                    l_AllTrialsGraphData = m_AllTrialsGraphDataArrays(p_ConstrainingValueIndex)
                    ReDim Preserve l_AllTrialsGraphData(0 To 1, 0 To (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 1))
                    l_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 1)) = l_NumTrials
                    l_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 1)) = l_BestValueWithPenalties
                    l_AllTrialsGraphData(0, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 2)) = l_NumTrials
                    l_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 2)) = _
                                            l_AllTrialsGraphData(1, (m_AllTrialsGraphNumPoints_EF(p_ConstrainingValueIndex) - 3))
                End If

                ' ReDim Preserve produces a new array, so it has to be written back into the list
                ' or the added points would be lost.
                m_AllTrialsGraphDataArrays(p_ConstrainingValueIndex) = l_AllTrialsGraphData

                Context.DebugLog.WriteText("ProgressTab_UpdateProgressStepInfoPerConstrainingValue, Exiting", False)

            Else
                Context.DebugLog.WriteText("l_BestValueWithPenalties = m_LastSeenBestValue(p_ConstrainingValueIndex), exiting", False)
            End If
        End If


Errors_Handler:

    End Sub

    ''' <summary>
    ''' Redraws the progress tab from the stored step points. A standard run is skipped while there
    ''' are no steps or more than MAX_PROGRESS_STEPS_TO_SHOW; a frontier run refreshes its progress
    ''' curves and then the frontier graph. On Error Resume Next lets an error in one call fall
    ''' through to the next, and On Error GoTo 0 restores normal handling before returning.
    ''' </summary>
    Friend Sub ProgressTab_Update()

        On Error Resume Next

        If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
            If m_ProgressStepsValues.Count > MAX_PROGRESS_STEPS_TO_SHOW Then
                Exit Sub
            Else
                If m_ProgressStepsValues.Count = 0 Then
                    Exit Sub
                End If
            End If
            Call ProgressTab_UpdateAllTrialsGraph()
            Call ProgressTab_UpdateLastTrialsGraph()
        Else
            Call ProgressTab_UpdateAllTrialsGraph_EF()
            Call ProgressTab_UpdateGraphEfficientFrontier()
        End If

Errors_Handler:

        On Error GoTo 0

    End Sub


    ''' <summary>
    ''' Updates the all-trials curve in the left control for a standard run, and does nothing until
    ''' at least one step point exists.
    ''' </summary>
    Private Sub ProgressTab_UpdateAllTrialsGraph()

        Dim l_MaybeUpdateGraphCurveByDirectCopyingData As Boolean

        If m_AllTrialsGraphNumPoints <> 0 Then
            On Error GoTo Errors_Handler
            ' Once trials pass the current width, the width becomes RoundUpToGetSingleNonZeroDigit
            ' of twice the trial count, so the next rescale waits until the count passes that new
            ' width. With a trial limit set and constraint solver mode off, the smaller of that
            ' value and the limit is used; with 130 trials and a limit of 200, the rounded value
            ' of 260 is compared with 200.
            If m_ProgressInfo.NumTrials > m_GraphAllTrialsNumTrialsShown Then
                If m_Configuration.Runtime_TrialCount > 0 AndAlso (Not m_Configuration.ConstraintSolverMode) Then
                    m_GraphAllTrialsNumTrialsShown = _
                     Math.Min(DoubleUtil.RoundUpToGetSingleNonZeroDigit(2 * m_ProgressInfo.NumTrials), m_Configuration.Runtime_TrialCount)
                Else
                    m_GraphAllTrialsNumTrialsShown = _
                    DoubleUtil.RoundUpToGetSingleNonZeroDigit(2 * m_ProgressInfo.NumTrials)
                End If
                m_GraphAllTrials.XAxis.DefineCustomAutoscaling(0, m_GraphAllTrialsNumTrialsShown)
            End If

            ' A temporary extra column holds (current trial count, current best value).
            ' Errors_Handler trims it off afterwards, so the stored array keeps only step points
            ' and m_AllTrialsGraphNumPoints stays its true column count.
            ReDim Preserve m_AllTrialsGraphData(0 To 1, 0 To m_AllTrialsGraphNumPoints)
            ' The flag is set only after the resize succeeds, so the trim runs only when there is
            ' an extra column to remove.
            l_MaybeUpdateGraphCurveByDirectCopyingData = True
            m_AllTrialsGraphData(0, m_AllTrialsGraphNumPoints) = m_ProgressInfo.NumTrials
            m_AllTrialsGraphData(1, m_AllTrialsGraphNumPoints) = m_ProgressInfo.BestValueWithPenalties
            ' The curve's data source is built from m_AllTrialsData, which is also handed to
            ' m_ProgressInfo.
            m_ProgressInfo.AllTrialsGraphData = m_AllTrialsData
            Dim l_LineDataSourceAllTrials As LineDataSource = New LineDataSource(m_AllTrialsData)
            ' The first call adds the line curve; later calls keep curve 0 and only replace its
            ' data source.
            If (PalGraphAllTrials_EfficientFrontier.Graph.Curves.Count = 0) Then
                PalGraphAllTrials_EfficientFrontier.Graph.Curves.Add(CurveType.LineCurve, l_LineDataSourceAllTrials)
            Else
                PalGraphAllTrials_EfficientFrontier.Graph.Curves(0).ChangeDataSource(l_LineDataSourceAllTrials)
            End If

            m_ProgressInfo.NumTrialsShown = m_GraphAllTrialsNumTrialsShown
' Runs on success and on error alike, because the label is reached by fall-through as well as by
' the error jump.
Errors_Handler:
            If l_MaybeUpdateGraphCurveByDirectCopyingData Then
                ReDim Preserve m_AllTrialsGraphData(0 To 1, 0 To (m_AllTrialsGraphNumPoints - 1))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Updates the progress graph of a frontier run. It widens the X axis as trials grow, then, for
    ''' each index chosen in m_ConstrainingValuesWithCurves that has a step point, draws that
    ''' value's stored steps plus one column for the current trial and the frontier value read from
    ''' the log. Any error ends the loop at Errors_Handler, leaving the remaining indices
    ''' unrefreshed.
    ''' </summary>
    Private Sub ProgressTab_UpdateAllTrialsGraph_EF()

        Dim l_AllTrialsGraphDataForCurrentConstrainingValue(,) As Double
        Dim l_LastSeenBestValue As Double
        Dim l_VectorOfExtraFrontierValues() As Double = New Double() {}
        Dim l_ExtraFrontierColumnIndex, l_ExtraConstrainingValueColumnIndex As Integer

        On Error GoTo Errors_Handler

        ' Same widening rule as the standard graph, but always capped at Runtime_TrialCount.
        If m_ProgressInfo.NumTrials > m_GraphAllTrialsNumTrialsShown Then
            m_GraphAllTrialsNumTrialsShown = _
                Math.Min(DoubleUtil.RoundUpToGetSingleNonZeroDigit(2 * m_ProgressInfo.NumTrials), _
                         m_Configuration.Runtime_TrialCount)
            Context.DebugLog.WriteText(
                String.Format("{0}, about to DefineCustomAutoscaling for progress graph",
                              System.Reflection.MethodBase.GetCurrentMethod().Name), False)
            m_GraphAllTrials.XAxis.DefineCustomAutoscaling(0, m_GraphAllTrialsNumTrialsShown)
            Context.DebugLog.WriteText(
                String.Format("{0}, DefineCustomAutoscaling call returned",
                              System.Reflection.MethodBase.GetCurrentMethod().Name), False)
        End If

        ' Indices are visited from last to first. Among values that get their first point in the
        ' same call, higher indices are added to the graph first and take lower curve positions.
        For l_ConstrainingValueIndex As Integer = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1 To 0 Step -1
            If (m_ConstrainingValuesWithCurves.ContainsKey(l_ConstrainingValueIndex)) Then
                If (m_AllTrialsGraphNumPoints_EF(l_ConstrainingValueIndex) > 0) Then
                    l_AllTrialsGraphDataForCurrentConstrainingValue = _
                    m_AllTrialsGraphDataArrays(l_ConstrainingValueIndex)

                    ' ReDim Preserve copies into a new array that is not written back. The
                    ' current-trial column therefore exists only in the curve's data, and the
                    ' stored array keeps just its step points.
                    ReDim Preserve l_AllTrialsGraphDataForCurrentConstrainingValue(0 To 1, _
                                            0 To m_AllTrialsGraphNumPoints_EF(l_ConstrainingValueIndex))
                    l_AllTrialsGraphDataForCurrentConstrainingValue(0, m_AllTrialsGraphNumPoints_EF(l_ConstrainingValueIndex)) = OptSharedXLWatcherUtils.Log_GetTrialCount(Context, m_Configuration.LogPath)
                    l_AllTrialsGraphDataForCurrentConstrainingValue(1, m_AllTrialsGraphNumPoints_EF(l_ConstrainingValueIndex)) = _
                                        OptSharedXLWatcherUtils.Log_EFGetFrontierSolution(Context, m_Configuration.LogPath, _
                                        l_ConstrainingValueIndex, _
                                        l_ExtraFrontierColumnIndex, l_ExtraConstrainingValueColumnIndex, _
                                        l_VectorOfExtraFrontierValues, l_LastSeenBestValue)

                    ' A curve's position is remembered the first time it is added, so later calls
                    ' replace the data source of that same curve. Its description is the
                    ' constraining value, formatted like the constrained cell.
                    If Not m_ConstrainingValueIndexToCurveIndex.ContainsKey(l_ConstrainingValueIndex) Then
                        Context.DebugLog.WriteText("FormProgressEF, about to add curve to progress graph", False)
                        Dim lMcLineDataSource As New LineDataSource(l_AllTrialsGraphDataForCurrentConstrainingValue)
                        Dim lMcGraphCurve As GraphCurve = _
                                           PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Add(CurveType.LineCurve, lMcLineDataSource)
                        m_ConstrainingValueIndexToCurveIndex.Add(l_ConstrainingValueIndex, _
                                                                 PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Count - 1)
                        lMcGraphCurve.Description = m_Configuration.EFConstrainedCellNumberFormatter(Context).FormatValue(m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(l_ConstrainingValueIndex))
                        Context.DebugLog.WriteText("FormProgressEF, call to add curve to progress graph returned", False)
                    Else
                        Context.DebugLog.WriteText("FormProgressEF, about to add ChangeDataSource for progress graph", False)
                        Dim l_McLineDataSource As New LineDataSource(l_AllTrialsGraphDataForCurrentConstrainingValue)
                        PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves(m_ConstrainingValueIndexToCurveIndex(l_ConstrainingValueIndex)).ChangeDataSource(l_McLineDataSource)
                        Context.DebugLog.WriteText("FormProgressEF, call to add ChangeDataSource for progress graph returned", False)
                    End If

                End If
            End If

        Next l_ConstrainingValueIndex
        ' Shares the per-value step arrays with m_ProgressInfo; they hold only step points, not
        ' the temporary current-trial columns.
        m_ProgressInfo.EFAllTrialsGraphDataArrays = m_AllTrialsGraphDataArrays

Errors_Handler:


    End Sub

#End Region

End Class
