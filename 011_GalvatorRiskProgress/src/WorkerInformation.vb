' Wraps one parallel worker's native status record as display-ready values: a fixed name, a
' localized status line, a color code and the iteration count. The constructor fixes the name and
' array index, then calls Update. Later Update calls with fresh status data refresh the text,
' color and count. Index lets the caller find the matching element in the native status array.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native

Friend Class WorkerInformation

#Region " Construction "

    Public Sub New(ByVal p_WorkerStatus As ParallelWorkerStatus, _
                   ByVal p_NativeArrayIndex As Integer, _
                   ByVal p_Localizer As FormLocalizer)

        REM cache the localizer object
        m_Localizer = p_Localizer

        REM keep track of this for later indexing into the array
        REM of parallel worker statuses so we can update the correct
        REM element.
        m_Index = p_NativeArrayIndex

        ' Worker Ids are zero-based but shown one-based, so Id 0 gets the CPU name text with "1";
        ' the master worker gets its own name instead.
        m_ProcessName = If(p_WorkerStatus.IsMaster, _
                               m_Localizer.MiscText("WorkerNameMaster"), _
                               m_Localizer.MiscText("WorkerNameCPU", CStr(p_WorkerStatus.Id + 1)))

        REM Save initial data of native counterpart
        Update(p_WorkerStatus)
    End Sub

#End Region

#Region " Display Updating "

    REM Set the display values from the current native data
    Public Sub Update(ByVal p_WorkerStatus As ParallelWorkerStatus)
        REM native struct is directly updated elsewhere, but we can
        REM maintain Int32 properties immediately with the simple data
        m_IterationsCompleted = p_WorkerStatus.NumIterationsRun

        ' Error shows the worker's raw error text in red, start-up and waiting states are yellow,
        ' and finished or working states are green. A state not listed here leaves the previous
        ' text and color in place; on the first call from the constructor, that means Nothing and
        ' the enum's zero value.
        Select Case p_WorkerStatus.Status
            Case ParallelWorkerStatus.State.Error
                m_Status = p_WorkerStatus.ErrorText
                m_StatusColor = WorkerStatusColor.Red
            Case ParallelWorkerStatus.State.StartingExcel
                m_Status = m_Localizer.MiscText("WorkerStatusStartingExcel")
                m_StatusColor = WorkerStatusColor.Yellow
            Case ParallelWorkerStatus.State.InitializingExcel
                m_Status = m_Localizer.MiscText("WorkerStatusInitializingExcel")
                m_StatusColor = WorkerStatusColor.Yellow
            Case ParallelWorkerStatus.State.LoadingModel
                m_Status = m_Localizer.MiscText("WorkerStatusLoadingModel")
                m_StatusColor = WorkerStatusColor.Yellow
            Case ParallelWorkerStatus.State.RunFinished
                m_Status = m_Localizer.MiscText("WorkerStatusFinishedWork")
                m_StatusColor = WorkerStatusColor.Green
            Case ParallelWorkerStatus.State.WaitingForWork
                m_Status = m_Localizer.MiscText("WorkerStatusWaitingForWork")
                m_StatusColor = WorkerStatusColor.Yellow
            Case ParallelWorkerStatus.State.WorkingOnIters
                ' Iterations are zero-based in the native data and shown one-based. A start of 10
                ' with 5 iterations gives "11" to "15", while a single iteration at start 10 gives
                ' just "11".
                If p_WorkerStatus.CurrentNumIters = 1 Then
                    m_Status = m_Localizer.MiscText("WorkerStatusSingleIteration", CStr(CInt(p_WorkerStatus.CurrentStartIter) + 1))
                Else
                    m_Status = m_Localizer.MiscText("WorkerStatusMultipleIterations", _
                        CStr(p_WorkerStatus.CurrentStartIter + 1), _
                        CStr(p_WorkerStatus.CurrentStartIter + p_WorkerStatus.CurrentNumIters))
                End If

                m_StatusColor = WorkerStatusColor.Green
        End Select
    End Sub

#End Region

#Region " Members and Properties "

    Private m_Localizer As FormLocalizer
    Private m_ProcessName As String
    ''' <summary>
    ''' Position of this worker in the native status array, fixed at construction.
    ''' </summary>
    Private m_Index As Integer
    Private m_Status As String
    Private m_StatusColor As WorkerStatusColor
    Private m_IterationsCompleted As Integer

    Public ReadOnly Property Index() As Integer
        Get
            Return m_Index
        End Get
    End Property

    Public ReadOnly Property ProcessName() As String
        Get
            Return m_ProcessName
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property

    ''' <summary>
    ''' Exposes the color as its underlying integer rather than the enum, so callers compare it
    ''' against the WorkerStatusColor values.
    ''' </summary>
    Public ReadOnly Property StatusColor() As Integer
        Get
            Return CInt(m_StatusColor)
        End Get
    End Property

    ''' <summary>
    ''' Copied from NumIterationsRun on each Update, so it lags the native count until the next
    ''' Update.
    ''' </summary>
    Public ReadOnly Property IterationsCompleted() As Integer
        Get
            Return m_IterationsCompleted
        End Get
    End Property
#End Region

End Class
