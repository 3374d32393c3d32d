' Runs several candidate solutions through Dtools worker processes at once and collects their
' results. Solutions wait in EvaluableSolutions and are started while fewer than
' NumWorkerProcesses are in flight; those are tracked in m_SolutionsUnderEvaluation. Once Dtools
' reports a valid result, each is wrapped as an EvaluatedSolution and stored in
' EvaluatedSolutions, keyed by trial ID for in-order consumption. InteractWithDtools does one
' round of starting and polling; the drain method repeats it until nothing is queued or in flight,
' or the optimization is marked to stop.
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress
Imports Galvator.DT.Core

Public Class MulticoreManager
    Private m_Context As Main.RiskContext
    Private m_NumWorkerProcesses As Integer
    ''' <summary>
    ''' In-flight OptQuest solutions; the send loop keeps the count at or below
    ''' m_NumWorkerProcesses.
    ''' </summary>
    Private m_SolutionsUnderEvaluation As New List(Of com.opttek.optquest.COptQuestSolution)
    Friend EvaluableSolutions As New Queue(Of EvaluableSolution)
    Friend EvaluatedSolutionsToMonitor As New Dictionary(Of Integer, EvaluatedSolution)
    Friend EvaluatedSolutions As New EvaluatedSolutions

    Public Sub New(ByVal p_Context As Main.RiskContext)

        m_Context = p_Context
        m_NumWorkerProcesses = Main.OptUtilsGeneral.GetNumberOfCoresToUse_Final(p_Context)

    End Sub

    Public ReadOnly Property NumWorkerProcesses As Integer
        Get
            Return m_NumWorkerProcesses
        End Get
    End Property

    Public Sub InteractWithDtools(ByVal p_Variables As List(Of com.opttek.optquest.COptQuestVariable),
                                          ByVal p_ParentServer As OptQuestServer)

        Dim l_SolutionToEvaluate As EvaluableSolution = Nothing
        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText("MulticoreManager.InteractWithDtools: Entering", False)
        Dim l_StartingTickCount As Integer = Environment.TickCount
        'The first if/then deals with sending new solutions to Dtools to run.
        If m_SolutionsUnderEvaluation.Count < Me.m_NumWorkerProcesses Then
            Do
                If Me.EvaluableSolutions.Count = 0 Then
                    l_SolutionToEvaluate = Nothing
                Else
                    l_SolutionToEvaluate = Me.EvaluableSolutions.Dequeue
                End If
                If l_SolutionToEvaluate IsNot Nothing Then
                    l_SolutionToEvaluate.MultiCoreRun(p_Variables)
                    m_SolutionsUnderEvaluation.Add(l_SolutionToEvaluate.OptQuestSolution)
                End If
            Loop Until l_SolutionToEvaluate Is Nothing Or m_SolutionsUnderEvaluation.Count = Me.m_NumWorkerProcesses
        End If

        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText("MulticoreManager.InteractWithDtools: past section that sends solutions for evaluation", False)

        'The following code checks whether any solutions are done being evaluated
        If Me.m_SolutionsUnderEvaluation.Count > 0 Then
            Do
                ' Walks backwards so RemoveAt on a finished entry does not shift the indices still
                ' to visit.
                For l_SolutionUnderEvaluationIndex As Integer = m_SolutionsUnderEvaluation.Count - 1 To 0 Step -1
                    If OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context) Then Exit For
                    ' A fresh EvaluatedSolution is built on each poll; one whose result is not yet
                    ' valid is dropped, and its solution stays in flight for the next pass.
                    Dim l_EvaluatedSolution As New EvaluatedSolution(Me.m_Context, p_ParentServer, m_SolutionsUnderEvaluation(l_SolutionUnderEvaluationIndex))
                    Dim l_SolutionResultsWereSuccessfullyObtainedFromDtools As Boolean
                    ' While original values are forced on the first trial, this blocks until
                    ' Dtools returns a valid result instead of moving on.
                    If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                        Do
                            l_SolutionResultsWereSuccessfullyObtainedFromDtools = l_EvaluatedSolution.CallRiskOptMultiCoreGetRunResults
                        Loop Until l_SolutionResultsWereSuccessfullyObtainedFromDtools
                    Else
                        l_SolutionResultsWereSuccessfullyObtainedFromDtools = l_EvaluatedSolution.CallRiskOptMultiCoreGetRunResults
                    End If
                    ' Until the watcher is initialized, the screen is refreshed at most about once
                    ' per 400 ms of this call.
                    If Not m_Context.OptRunInfo.WatcherInitializedAfterFirstTrial AndAlso Environment.TickCount - l_StartingTickCount > 400 Then
                        OptimizationUtils.QuickScreenUpdate(m_Context)
                        l_StartingTickCount = Environment.TickCount
                    End If
                    If l_SolutionResultsWereSuccessfullyObtainedFromDtools Then
                        ' Add throws if the trial ID is already a key, so each trial must be
                        ' collected once.
                        Me.EvaluatedSolutions.Add(l_EvaluatedSolution.solutionID_Dtools, l_EvaluatedSolution)
                        m_SolutionsUnderEvaluation.RemoveAt(l_SolutionUnderEvaluationIndex)
                    End If
                Next
                ' Short pause between polling passes; the loop ends once a worker slot frees or a
                ' stop is requested.
                System.Threading.Thread.Sleep(10)
            Loop Until Me.m_SolutionsUnderEvaluation.Count < Me.m_NumWorkerProcesses Or OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context)
        End If

    End Sub

    ''' <summary>
    ''' Drains the pipeline: keeps starting and collecting until the queue and the in-flight list
    ''' are both empty, or a stop is requested.
    ''' </summary>
    Public Sub InteractWithDtoolsUntilSimulationsFinishedForAllQueuedSolutions(
               ByVal p_Variables As List(Of com.opttek.optquest.COptQuestVariable),
               ByVal p_ParentServer As OptQuestServer)

        Do While (Me.EvaluableSolutions.Count > 0 Or Me.m_SolutionsUnderEvaluation.Count > 0) AndAlso Not OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context)
            Me.InteractWithDtools(p_Variables, p_ParentServer)
        Loop

    End Sub

End Class
