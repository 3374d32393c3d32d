''' <summary>
''' Wraps a native RskLib simulation-results snapshot handle and exposes its raw data, summary
''' statistics and percentile lookups. A snapshot is either built from a managed array or adopted
''' from an existing handle, with a flag that says whether finalization deletes it. Every statistic
''' property calls CalculateStats, which fetches the statistics structure and the mode together on
''' the first read and caches them for the life of the object. PtoX and XtoP share one native target
''' call and differ only in its direction argument.
''' </summary>
Public Class DataSnapshot
    Private m_Handle As Long
    Private m_FreeHandleOnFinalize As Boolean
    Private m_StatsAreCalculated As Boolean
    Private m_Statistics As RSK5_STATS
    Private m_Mode As Double

    Public Sub New(p_Data() As Double, p_IsDiscrete As Boolean, Optional p_RskLibHVars As Integer = 0)
        RskLib.CheckInitialization()
        ' A zero value selects the library's internal HVars, so most callers can omit the
        ' argument.
        If p_RskLibHVars = 0 Then p_RskLibHVars = RskLib.InternalHVars
        ' The Boolean is turned into the 1 or 0 integer that the native call takes.
        RskLib.RSK5_SimResultsSnapshotCreateFromArrayNet(p_RskLibHVars, p_Data, CInt(IIf(p_IsDiscrete, 1, 0)), m_Handle)
    End Sub

    ''' <summary>
    ''' The caller decides ownership here: with False, the caller remains responsible for deleting
    ''' the handle.
    ''' </summary>
    Public Sub New(p_ExistingHandle As Long, p_FreeHandleOnFinalize As Boolean)
        m_Handle = p_ExistingHandle
        m_FreeHandleOnFinalize = p_FreeHandleOnFinalize
    End Sub

    Protected Overrides Sub Finalize()
        ' The native delete runs only when this object was given ownership of the handle.
        If m_FreeHandleOnFinalize Then RskLib.RSK5_SimResultsSnapshotDeleteNet(m_Handle)
        MyBase.Finalize()
    End Sub

    Public ReadOnly Property Handle() As Long
        Get
            Return m_Handle
        End Get
    End Property

    Public ReadOnly Property ValuesAreDates() As Boolean
        Get
            Return RskLib.RSK5_SimResultsSnapshotIsFormattedAsDate(m_Handle)
        End Get
    End Property

    Public ReadOnly Property RawData() As Double()
        Get
            ' This is a two-pass read: a count of -1 with no buffer returns the length, and the
            ' second call fills an array of that size. A length of 0 gives Dim dataValues(-1), an
            ' empty array.
            Dim length As Integer = RskLib.RSK5_SimResultsSnapshotRawDataNet(m_Handle, 0, -1, Nothing)
            Dim dataValues(length - 1) As Double
            RskLib.RSK5_SimResultsSnapshotRawDataNet(m_Handle, 0, length, dataValues)
            Return dataValues
        End Get
    End Property

    Public ReadOnly Property Mean() As Double
        Get
            CalculateStats()
            Return m_Statistics.Mean
        End Get
    End Property

    Public ReadOnly Property Mode() As Double
        Get
            CalculateStats()
            Return m_Mode
        End Get
    End Property

    Public ReadOnly Property Minimum() As Double
        Get
            CalculateStats()
            Return m_Statistics.Min
        End Get
    End Property

    Public ReadOnly Property Maximum() As Double
        Get
            CalculateStats()
            Return m_Statistics.Max
        End Get
    End Property

    Public ReadOnly Property StdDev() As Double
        Get
            CalculateStats()
            Return m_Statistics.Sd
        End Get
    End Property

    Public ReadOnly Property Variance() As Double
        Get
            CalculateStats()
            Return m_Statistics.Var
        End Get
    End Property

    Public ReadOnly Property Skewness() As Double
        Get
            CalculateStats()
            Return m_Statistics.Skewness
        End Get
    End Property

    Public ReadOnly Property Kurtosis() As Double
        Get
            CalculateStats()
            Return m_Statistics.Kurtosis
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            CalculateStats()
            Return m_Statistics.NumUsedData
        End Get
    End Property

    ''' <summary>
    ''' The flag is set only after both native calls return, so if either call throws, the next
    ''' property read retries both.
    ''' </summary>
    Private Sub CalculateStats()
        If Not m_StatsAreCalculated Then
            RskLib.RSK5_SimResultsSnapshotStatisticsNet(m_Handle, m_Statistics)
            RskLib.RSK5_SimResultsSnapshotModeNet(m_Handle, m_Mode)
            m_StatsAreCalculated = True
        End If
    End Sub

    ''' <summary>
    ''' Passes direction 1 with p, while XtoP passes 0 with x. Any exception becomes NaN, so callers
    ''' must test with Double.IsNaN rather than catch.
    ''' </summary>
    Public Function PtoX(p As Double) As Double
        Dim t As Double
        Try
            RskLib.RSK5_SimResultsSnapshotTargetNet(m_Handle, 1, p, t)
            PtoX = t
        Catch ex As Exception
            PtoX = Double.NaN
        End Try
    End Function

    Public Function XtoP(x As Double) As Double
        Dim t As Double
        Try
            RskLib.RSK5_SimResultsSnapshotTargetNet(m_Handle, 0, x, t)
            XtoP = t
        Catch ex As Exception
            XtoP = Double.NaN
        End Try
    End Function
End Class
