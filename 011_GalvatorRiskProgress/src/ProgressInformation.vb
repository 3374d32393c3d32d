' Keeps a snapshot of optimization-run progress read from the native context and turns it into
' display values: a progress mode, counts, rate, percent done and times, plus per-worker details
' for a parallel run. The constructor builds the worker list once, with the master first, and then
' calls Update. Each later Update replaces the snapshot and refreshes the existing worker entries
' in place. StopInitiated forces a pending-stop mode that Update keeps while iterations continue.
' The properties only read the last snapshot, so new values appear only after Update runs.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.Core

''' <summary>
'''     This class maintains progress information for as optimization run.
''' </summary>
Friend Class ProgressInformation
    ''' <summary>
    ''' Handed to every WorkerInformation created in the constructor.
    ''' </summary>
    Private m_Localizer As FormLocalizer
    Private m_ProgressMode As SimulationProgressMode
    Private m_ProgressData As UserDisplayProgressData
    Private m_WorkerInformation As List(Of WorkerInformation)
    ''' <summary>
    ''' Set on each Update from the real-time results period and the screen-update flag read through
    ''' RskLib.
    ''' </summary>
    Private m_UpdateResultWindows As Boolean
    Private m_ShowExcelRecalculations As Boolean

    ''' <summary>
    ''' The snapshot taken here only sizes and orders the worker list; Update then takes a fresh
    ''' one.
    ''' </summary>
    Public Sub New(p_Localizer As FormLocalizer)
        m_Localizer = p_Localizer
        m_ProgressData = New UserDisplayProgressData(g_NativeContext)


        m_WorkerInformation = New List(Of WorkerInformation)

        If m_ProgressData.ParallelRunStatus.RunIsParallel() Then
            For i As Integer = 0 To m_ProgressData.ParallelRunStatus.WorkerStatus.Length - 1
                Dim wStatus As ParallelWorkerStatus = m_ProgressData.ParallelRunStatus.WorkerStatus(i)
                Dim v_WorkerInformation As New WorkerInformation(wStatus, i, m_Localizer)
                ' The master moves to the front and the others keep their relative order. For
                ' example, statuses [worker, master, worker] give the list [master(1), worker(0),
                ' worker(2)]; the stored index i keeps each entry's original position for Update.
                If wStatus.IsMaster Then
                    m_WorkerInformation.Insert(0, v_WorkerInformation)
                Else
                    m_WorkerInformation.Add(v_WorkerInformation)
                End If
            Next
        End If

        Update()
    End Sub

    Public ReadOnly Property WorkerInformation() As IEnumerable(Of WorkerInformation)
        Get
            Return m_WorkerInformation
        End Get
    End Property

    ''' <summary>
    '''     Updates the state after it has been read form the NativeContext object.
    ''' </summary>
    Public Sub Update()
        ' A Static local in an instance method is kept per object, so this counts the Update calls
        ' on this instance, while the debug text restarts on every call.
        Static s_UpdateCount As Integer = 0
        s_UpdateCount = s_UpdateCount + 1
        m_DebugText = "Update = " & CStr(s_UpdateCount) & vbCrLf

        Try
            m_ProgressData = New UserDisplayProgressData(g_NativeContext)

            If m_ProgressData.ParallelRunStatus.RunIsParallel() Then
                Dim numCPUs As Integer = m_ProgressData.ParallelRunStatus.WorkerStatus.Length
                m_DebugText &= "NumCPUs = " & CStr(numCPUs) & vbCrLf
                m_DebugText &= "WorkerInformation = " & CStr(m_WorkerInformation.Count) & vbCrLf

                ' Once the master has moved to the front, list position and status position
                ' differ, so each entry finds its status by its stored index. If the list has
                ' fewer entries than the current worker count, for example when the run was not
                ' parallel at construction, the lookup throws and the catch sets the mode to
                ' Invalid.
                For i As Integer = 0 To numCPUs - 1
                    Dim MPIID As Integer = m_WorkerInformation(i).Index
                    m_WorkerInformation(i).Update(m_ProgressData.ParallelRunStatus.WorkerStatus(MPIID))
                Next
            End If

            ' A period of -1 or higher counts as enabled: -1 gives True and -2 gives False.
            m_UpdateResultWindows = (RskLib.RSK5_GetRealTimeResultsPeriod(g_HVars) > -2)
            m_ShowExcelRecalculations = (RskLib.RSK5_GetScreenUpdateFlag(g_HVars) <> 0)
            Select Case Me.m_ProgressData.Status
                Case UserDisplayProgressData.State.Initializing
                    m_ProgressMode = SimulationProgressMode.Initializing
                Case UserDisplayProgressData.State.DoingIters
                    ' A pending stop is kept while the status stays DoingIters. Statuses not
                    ' listed in this Select also leave the mode unchanged.
                    If ProgressMode <> SimulationProgressMode.StopPending Then
                        Dim v_PauseState As PauseState = CType(RskLib.RSK5_GetRealTimeResultsPause(g_HVars), PauseState)
                        If v_PauseState.HasFlag(PauseState.StandardPause) Then
                            m_ProgressMode = SimulationProgressMode.Paused
                        Else
                            m_ProgressMode = SimulationProgressMode.Running
                        End If
                    End If
                Case UserDisplayProgressData.State.Finalizing
                    m_ProgressMode = SimulationProgressMode.Stopping
                Case UserDisplayProgressData.State.Done
                    m_ProgressMode = SimulationProgressMode.Completed
                Case UserDisplayProgressData.State.Invalid
                    m_ProgressMode = SimulationProgressMode.Invalid
            End Select
        Catch ex As Exception
            ' Any failure here, including a worker lookup, marks the mode Invalid. m_ProgressData
            ' keeps whichever snapshot was last assigned.
            m_DebugText &= "Exception = " & ex.Message & vbCrLf
            m_ProgressMode = SimulationProgressMode.Invalid
        End Try
        ' These lines run whether or not the Try block failed, recording both the native status
        ' and the derived mode.
        m_DebugText &= "Alex Status = " & Me.m_ProgressData.Status.ToString() & vbCrLf
        m_DebugText &= "Sam Status = " & Me.m_ProgressMode.ToString() & vbCrLf
    End Sub

    Public Sub StopInitiated()
        ' This is set before Update so that the DoingIters branch sees StopPending and keeps it
        ' instead of recomputing Running or Paused.
        Me.m_ProgressMode = SimulationProgressMode.StopPending
        Update()
    End Sub

    Public ReadOnly Property ProgressMode As SimulationProgressMode
        Get
            Return (m_ProgressMode)
        End Get
    End Property

    Public ReadOnly Property UpdateResultWindows As Boolean
        Get
            Return m_UpdateResultWindows
        End Get
    End Property

    Public ReadOnly Property ShowExcelRecalculations As Boolean
        Get
            Return m_ShowExcelRecalculations
        End Get
    End Property

    Public ReadOnly Property NumberOfCPUs As Integer
        Get
            ' A non-parallel run counts as one CPU.
            If m_ProgressData Is Nothing Then
                Return (0)
            ElseIf Not m_ProgressData.ParallelRunStatus.RunIsParallel Then
                Return (1)
            Else
                Return (m_ProgressData.ParallelRunStatus.WorkerStatus.Length)
            End If
        End Get
    End Property

    Public ReadOnly Property MaxSimulations As Integer
        Get
            If m_ProgressData Is Nothing Then
                Return 0
            End If

            Return m_ProgressData.NumberOfSimulations
        End Get
    End Property

    Public ReadOnly Property CurrentSimulation As Integer
        Get
            If m_ProgressData Is Nothing Then
                Return 0
            End If

            Return m_ProgressData.CurrentSimulation
        End Get
    End Property

    Public ReadOnly Property MaxIterations As Integer
        Get
            If m_ProgressData Is Nothing Then
                Return 0
            End If

            Return (m_ProgressData.IterationsPerSimulation)
        End Get
    End Property

    Public ReadOnly Property CurrentIteration As Integer
        Get
            If m_ProgressData Is Nothing Then
                Return 0
            End If
            Return m_ProgressData.CurrentIteration
        End Get
    End Property

    Public ReadOnly Property IterationsPerSecond As Double
        Get
            If m_ProgressData Is Nothing Then
                Return Double.NaN
            ElseIf m_ProgressData.Status <> UserDisplayProgressData.State.DoingIters Then
                Return Double.NaN
            Else
                Return m_ProgressData.IterationsPerSecond
            End If
        End Get
    End Property

    Public ReadOnly Property PercentComplete As Double
        Get
            ' Converts the fraction done to a percentage, so 0.25 gives 25.0. A NaN fraction reads
            ' as 0.
            If m_ProgressData Is Nothing OrElse Double.IsNaN(m_ProgressData.FractionDoneState) Then
                Return (0.0)
            Else
                Return (m_ProgressData.FractionDoneState * 100.0)
            End If
        End Get
    End Property

    Public ReadOnly Property ElapsedRunTime As TimeSpan
        Get
            If m_ProgressData Is Nothing Then
                Return (New TimeSpan(0, 0, 0))
            ElseIf m_ProgressData.Status <> UserDisplayProgressData.State.DoingIters Then
                Return (New TimeSpan(0, 0, 0))
            Else
                ' Seconds become TimeSpan ticks at 10,000,000 per second, so 2.5 s becomes
                ' 25,000,000 ticks. CLng rounds any fraction of a tick to a whole number.
                Return (New TimeSpan(CLng(10000000.0 * m_ProgressData.CurrentStateTime)))
            End If
        End Get
    End Property

    Public ReadOnly Property EstimatedRunTime As TimeSpan
        Get
            If m_ProgressData Is Nothing Then
                Return (New TimeSpan(0, 0, 0))
            ElseIf m_ProgressData.Status <> UserDisplayProgressData.State.DoingIters Then
                Return (New TimeSpan(0, 0, 0))
            Else
                ' This uses the same seconds-to-ticks conversion as ElapsedRunTime, applied to the
                ' estimated time.
                Return (New TimeSpan(CLng(10000000.0 * m_ProgressData.EstimatedStateTime)))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt on each Update, holding the call count, the worker counts, any exception message and
    ''' both statuses.
    ''' </summary>
    Private m_DebugText As String = Nothing

    Public ReadOnly Property DebugText As String
        Get
            Return m_DebugText
        End Get
    End Property
End Class
