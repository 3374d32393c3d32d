' Records the outcome of one optimization run: best and original objective values with and without
' penalties, the stop reason, trial counts, timing and whether the run completed. Its report
' information object is created in the constructor from this instance and the model's context, and
' Dispose releases it.
Option Strict On
Option Explicit On

Partial Public Class OptResults
    Implements IDisposable
    ''' <summary>
    ''' Used in the constructor for its context.
    ''' </summary>
    Private m_Model As OptModelInMemory

    ''' <summary>
    ''' NaN until assigned, which keeps an unset value distinct from any real result such as 0.
    ''' </summary>
    Public BestValueWithoutPenalties As Double = Double.NaN
    Public BestValueWithPenalties As Double = Double.NaN
    Public OriginalValueWithoutPenalties As Double = Double.NaN
    Public OriginalValueWithPenalties As Double = Double.NaN
    Public OriginalSolutionIsValid As Boolean = False

    ''' <summary>
    ''' Owned here: created in the constructor and disposed in Dispose.
    ''' </summary>
    Private m_ReportInformation As OptReportInformation
    Private m_StopReason As OptimizerStopReason
    ''' <summary>
    ''' Counts are held as Double, matching the properties below that expose them.
    ''' </summary>
    Private m_NumTrials As Double
    Private m_NumValidTrials As Double
    Private m_BestTrialNumber As Double
    ''' <summary>
    ''' Run length and time taken to reach the best trial, both in seconds.
    ''' </summary>
    Private m_OptimizationTimeInSeconds As Double
    Private m_BestTrialSecondsToGet As Double
    Private m_StartTime As DateTime
    Private m_FinishTime As DateTime

    ''' <summary>
    ''' False unless set after the run.
    ''' </summary>
    Public CompletedOptimization As Boolean


    Public Sub New(p_Model As OptModelInMemory)
        m_Model = p_Model
        m_ReportInformation = New OptReportInformation(Me, m_Model.Context)
    End Sub

    ''' <summary>
    ''' Disposes only the report information; the model is left alone.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        m_ReportInformation.Dispose()
    End Sub

    Public ReadOnly Property ReportInformation() As OptReportInformation
        Get
            Return m_ReportInformation
        End Get
    End Property

    Public Property StopReason() As OptimizerStopReason
        Get
            StopReason = m_StopReason
        End Get
        Set(ByVal Value As OptimizerStopReason)
            m_StopReason = Value
        End Set
    End Property

    Public Property NumTrials() As Double
        Get
            NumTrials = m_NumTrials
        End Get
        Set(ByVal Value As Double)
            If Value > 500 Then
                m_NumTrials = Value
            End If
            m_NumTrials = Value

        End Set
    End Property
    Public Property NumValidTrials() As Double
        Get
            NumValidTrials = m_NumValidTrials
        End Get
        Set(ByVal Value As Double)
            m_NumValidTrials = Value
        End Set
    End Property

    Public Property BestTrialNumber() As Double
        Get
            BestTrialNumber = m_BestTrialNumber
        End Get
        Set(ByVal Value As Double)
            m_BestTrialNumber = Value
        End Set
    End Property

    Public Property OptimizationTimeInSeconds() As Double
        Get
            OptimizationTimeInSeconds = m_OptimizationTimeInSeconds
        End Get
        Set(ByVal Value As Double)
            m_OptimizationTimeInSeconds = Value
        End Set
    End Property

    Public Property BestTrialSecondsToGet() As Double
        Get
            BestTrialSecondsToGet = m_BestTrialSecondsToGet
        End Get
        Set(ByVal Value As Double)
            m_BestTrialSecondsToGet = Value
        End Set
    End Property

    Public Property StartTime() As DateTime
        Get
            StartTime = m_StartTime
        End Get
        Set(ByVal Value As DateTime)
            m_StartTime = Value
        End Set
    End Property

    Public Property FinishTime() As DateTime
        Get
            FinishTime = m_FinishTime
        End Get
        Set(ByVal Value As DateTime)
            m_FinishTime = Value
        End Set
    End Property
End Class
