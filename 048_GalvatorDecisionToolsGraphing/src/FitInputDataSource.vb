' Wraps a native FitLib fit-input object, holding samples, density points or cumulative points, as
' a graph data source. The file constructor reads the object from a temporary file, takes
' ownership, and can delete the file afterward; the pointer constructor only borrows the object.
' CommonInitializer reads the discrete flag, data type, point counts and statistics once, and
' throws if the statistics cannot be read, so any constructed instance reports itself valid. Later
' queries go to the Input* library calls, and the practical limits are simply the observed minimum
' and maximum.
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core

Public Class FitInputDataSource
    Inherits DistributedDataSource

    Private m_FitInputPtr As IntPtr
    Private m_FreePtrOnDispose As Boolean
    Private m_IsDiscrete As Boolean
    ''' <summary>
    ''' Cast from the library's integer code in CommonInitializer; IsSampledData and NumSamples
    ''' throw for values outside the enum.
    ''' </summary>
    Private m_DataType As InputDataType
    Private m_NumDataPoints As Integer
    ''' <summary>
    ''' Computed as a difference of two library counts; see CommonInitializer.
    ''' </summary>
    Private m_NumFilteredPoints As Integer

    Private m_Minimum As DistributionSummaryStatistic
    Private m_Maximum As DistributionSummaryStatistic
    Private m_Mean As DistributionSummaryStatistic
    Private m_Mode As DistributionSummaryStatistic
    Private m_Median As DistributionSummaryStatistic
    Private m_StdDeviation As DistributionSummaryStatistic
    Private m_Skewness As DistributionSummaryStatistic
    Private m_Kurtosis As DistributionSummaryStatistic
    ''' <summary>
    ''' Observed maximum minus observed minimum, passed into every summary statistic.
    ''' </summary>
    Private m_PracticalRange As Double


    Public Enum InputDataType
        Samples = 0
        DensityPoints = 1
        CumulativePoints = 2
    End Enum

#Region "Constructors"

    Public Sub New(p_TempStorageFile As String, p_DeleteTempFile As Boolean)
        ' The path is trimmed, then checked for blankness and existence before the native read, so
        ' bad paths fail with ArgumentException.
        p_TempStorageFile = Microsoft.VisualBasic.Trim(p_TempStorageFile)
        If p_TempStorageFile = "" Then
            Throw New ArgumentException("TempStorageFile may not be a blank string.")
        ElseIf Not IO.File.Exists(p_TempStorageFile) Then
            Throw New ArgumentException("The file '" & p_TempStorageFile & "' does not exist.")
        End If

        Dim fitInputPtr As IntPtr

        ' A nonzero return means the read failed; nothing has been allocated into fitInputPtr by
        ' this object yet.
        If FitLib.InputReadFromFile(p_TempStorageFile, fitInputPtr) <> 0 Then
            Throw New ArgumentException("Unable to read file '" & p_TempStorageFile & "'.")
        End If

        ' This object owns the pointer read from the file and frees it on disposal.
        CommonInitializer(fitInputPtr, True)

        If p_DeleteTempFile Then
            ' Runs only after CommonInitializer succeeds, so the file is left in place if
            ' initialization throws.
            System.IO.File.Delete(p_TempStorageFile)
        End If
    End Sub

    Public Sub New(p_FitInputPtr As IntPtr)
        ' A borrowed pointer: the caller keeps ownership and must keep it alive while this source
        ' is used.
        CommonInitializer(p_FitInputPtr, False)
    End Sub

    Private Sub CommonInitializer(p_FitInputPtr As IntPtr, p_FreePtrOnDispose As Boolean)
        ' A zero pointer is rejected before any library call.
        If p_FitInputPtr = IntPtr.Zero Then Throw New ArgumentNullException("fitInputPtr")
        m_FitInputPtr = p_FitInputPtr
        m_FreePtrOnDispose = p_FreePtrOnDispose
        m_IsDiscrete = (FitLib.InputIsDiscrete(p_FitInputPtr) <> 0)
        m_DataType = CType(FitLib.InputGetDataType(p_FitInputPtr), InputDataType)
        m_NumDataPoints = FitLib.InputGetNumDataPoints(p_FitInputPtr, 0S)
        ' The filtered count is the count returned with flag 1 minus the count with flag 0; for
        ' example, 120 and 100 give 20 filtered points.
        m_NumFilteredPoints = FitLib.InputGetNumDataPoints(p_FitInputPtr, 1S) - m_NumDataPoints

        ' Nothing for a Double is 0; the library overwrites each value by reference.
        Dim FitLibMean As Double = Nothing
        Dim FitLibMinimum As Double = Nothing
        Dim FitLibMaximum As Double = Nothing
        Dim FitLibMode As Double = Nothing
        Dim FitLibVariance As Double = Nothing
        Dim FitLibSkewness As Double = Nothing
        Dim FitLibKurtosis As Double = Nothing
        '
        ' Summary Stats
        '
        If FitLib.InputGetSummaryStats(p_FitInputPtr, FitLibMean, FitLibVariance, FitLibSkewness, FitLibKurtosis, FitLibMode, FitLibMinimum, FitLibMaximum) <> 0 Then
            ' Failure to read statistics aborts construction, which is why IsValid can return True
            ' unconditionally.
            Throw New InvalidOperationException("Unable to read statistics from fit input object.")
        End If

        FitLibMean = FitLib.TranslateFromFitLibDouble(FitLibMean)
        FitLibVariance = FitLib.TranslateFromFitLibDouble(FitLibVariance)
        Dim stdDev As Double
        ' The square root is taken only when the variance is finite; infinity or NaN passes
        ' through as the standard deviation.
        If DoubleUtil.IsFinite(FitLibVariance) Then
            stdDev = Math.Sqrt(FitLibVariance)
        Else
            stdDev = FitLibVariance
        End If
        FitLibSkewness = FitLib.TranslateFromFitLibDouble(FitLibSkewness)
        FitLibKurtosis = FitLib.TranslateFromFitLibDouble(FitLibKurtosis)
        FitLibMinimum = FitLib.TranslateFromFitLibDouble(FitLibMinimum)
        FitLibMode = FitLib.TranslateFromFitLibDouble(FitLibMode)
        FitLibMaximum = FitLib.TranslateFromFitLibDouble(FitLibMaximum)

        'set up distribution summary stats
        m_PracticalRange = FitLibMaximum - FitLibMinimum
        ' The range comes from the observed extremes; for example, data from 2 to 10 gives 8.
        m_Minimum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum, FitLibMinimum, False, m_PracticalRange)
        m_Maximum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum, FitLibMaximum, False, m_PracticalRange)
        m_Mean = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, FitLibMean, False, m_PracticalRange)
        'fit honors mode, but we won't unless it's a continuous case
        m_Mode = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode, FitLibMode, (m_DataType = InputDataType.Samples And Not m_IsDiscrete), m_PracticalRange)
        ' Requires m_FitInputPtr, which was set at the top of this method.
        m_Median = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median, PtoX(0.5), False, m_PracticalRange)
        m_StdDeviation = New DistributionSummaryStatistic(DistributionSummaryStatisticType.StdDeviation, stdDev, False, m_PracticalRange)
        m_Skewness = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skewness, FitLibSkewness, False, m_PracticalRange)
        m_Kurtosis = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis, FitLibKurtosis, False, m_PracticalRange)

    End Sub

#End Region

    Protected Overrides Sub DisposeUnmanagedResources()
        MyBase.DisposeUnmanagedResources()
        ' The pointer is freed only when owned and non-zero; zeroing it makes a repeat disposal do
        ' nothing.
        If m_FreePtrOnDispose And (m_FitInputPtr <> IntPtr.Zero) Then
            FitLib.InputFree(m_FitInputPtr)
            m_FitInputPtr = IntPtr.Zero
        End If
    End Sub

    Friend Overrides Sub CheckValidity(p_Graph As Graph)
        'everything should work
    End Sub

    Friend Overrides Function IsValid() As Boolean
        ' Construction throws on any failure, so every existing instance is valid.
        Return True
    End Function

    Friend Overrides Function ErrorText(p_Graph As Graph) As String
        Return ""
    End Function

    Friend Overrides ReadOnly Property StandardHistogram As HistogramRequest
        Get
            ' With no points, or with all values equal, no bin width can be formed, so no
            ' histogram is returned.
            If m_NumDataPoints = 0 Then
                Return Nothing
            End If
            If m_Minimum.Value = m_Maximum.Value Then
                Return Nothing
            End If

            Dim request As New HistogramRequest()
            request.Minimum = m_Minimum.Value
            request.Maximum = m_Maximum.Value
            If (m_DataType = InputDataType.Samples) Then
                ' Sample data gets a bin count derived from the number of valid points, and the
                ' bins are not marked arbitrary.
                request.NumBins = StandardBinCountForSampleData(m_NumDataPoints)
                request.IsArbitrary = False
            Else
                request.NumBins = 30
                request.IsArbitrary = True
            End If
            Return request
        End Get
    End Property

    Friend Overrides ReadOnly Property CDFHasStaircaseFormat As Boolean
        Get
            ' Nothing converts to False for a Boolean, so the CDF is never drawn as a staircase.
            Return Nothing
        End Get
    End Property

    Friend Overrides ReadOnly Property HasSixSigmaInformation As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overrides ReadOnly Property BaseValue As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Friend Overrides ReadOnly Property IsSampledData As Boolean
        Get
            ' The Else branch catches data-type codes the CType cast in CommonInitializer let
            ' through.
            Select Case m_DataType
            Case InputDataType.Samples : Return True
            Case InputDataType.DensityPoints : Return False
            Case InputDataType.CumulativePoints : Return False
            Case Else
                Throw New EnumerationException(m_DataType)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Only sample data reports counts. Errors is always 0, and Total is filtered plus valid; for
    ''' example, 20 + 100 gives 120.
    ''' </summary>
    Friend Overrides ReadOnly Property NumSamples(p_QueryType As SampleDataQueryType) As Integer
        Get
            Select Case m_DataType
            Case InputDataType.Samples
                Select Case p_QueryType
                Case SampleDataQueryType.Valid : Return m_NumDataPoints
                Case SampleDataQueryType.Errors : Return 0
                Case SampleDataQueryType.Filtered : Return m_NumFilteredPoints
                Case SampleDataQueryType.Total : Return m_NumFilteredPoints + m_NumDataPoints
                Case Else
                    Throw New EnumerationException(p_QueryType)
                End Select
            Case InputDataType.DensityPoints : Return 0
            Case InputDataType.CumulativePoints : Return 0
            Case Else
                Throw New EnumerationException(m_DataType)
            End Select
        End Get
    End Property

    Public ReadOnly Property DataType As InputDataType
        Get
            Return m_DataType
        End Get
    End Property

    Public ReadOnly Property NumDataPoints As Integer
        Get
            Return m_NumDataPoints
        End Get
    End Property

    Public ReadOnly Property IsDiscrete As Boolean
        Get
            Return m_IsDiscrete
        End Get
    End Property

    Friend Overrides ReadOnly Property AppearsDiscrete As Boolean
        Get
            Return m_IsDiscrete
        End Get
    End Property

    Friend Overrides ReadOnly Property Minimum As DistributionSummaryStatistic
        Get
            Return m_Minimum
        End Get
    End Property

    Friend Overrides ReadOnly Property Maximum As DistributionSummaryStatistic
        Get
            Return m_Maximum
        End Get
    End Property

    Friend Overrides ReadOnly Property Mean As DistributionSummaryStatistic
        Get
            Return m_Mean
        End Get
    End Property

    Friend Overrides ReadOnly Property Mode As DistributionSummaryStatistic
        Get
            Return m_Mode
        End Get
    End Property

    Friend Overrides ReadOnly Property Median As DistributionSummaryStatistic
        Get
            Return m_Median
        End Get
    End Property

    Friend Overrides ReadOnly Property StdDeviation As DistributionSummaryStatistic
        Get
            Return m_StdDeviation
        End Get
    End Property

    Friend Overrides ReadOnly Property Skewness As DistributionSummaryStatistic
        Get
            Return m_Skewness
        End Get
    End Property

    Friend Overrides ReadOnly Property Kurtosis As DistributionSummaryStatistic
        Get
            Return m_Kurtosis
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMaximum As Double
        Get
            ' The practical limits are the observed extremes, with none of the quantile adjustment
            ' used in DistributionDataSource.
            Return m_Maximum.Value
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMinimum As Double
        Get
            Return m_Minimum.Value
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalRange As Double
        Get
            Return m_PracticalRange
        End Get
    End Property

    Friend Overrides Function XtoYDensity(x As Double) As Double
        ' The discrete and non-discrete cases split the same way as in DistributionDataSource,
        ' with NaN on the unused side.
        If m_IsDiscrete Then
            Return Double.NaN
        Else
            Return FitLib.TranslateFromFitLibDouble(FitLib.InputXtoY(m_FitInputPtr, x))
        End If
    End Function

    Friend Overrides Function XtoYDiscrete(x As Double) As Double
        If m_IsDiscrete Then
            Return FitLib.TranslateFromFitLibDouble(FitLib.InputXtoY(m_FitInputPtr, x))
        Else : If m_DataType = InputDataType.Samples Then
                ' For continuous samples, the mass at x is the XtoP step between the doubles just
                ' above and just below x. It is nonzero only where the cumulative curve jumps at
                ' x, for example at a repeated sample value.
                Return XtoP(DoubleUtil.NextDouble(x)) - XtoP(DoubleUtil.PreviousDouble(x))
            Else
                ' Density-point and cumulative-point data have no mass at a single x.
                Return Double.NaN
            End If
        End If
    End Function

    Friend Overrides Function PtoX(p As Double) As Double
        ' p is passed to the library without a range check; only the result is translated.
        Return FitLib.TranslateFromFitLibDouble(FitLib.InputPtoX(m_FitInputPtr, p))
    End Function

    Friend Overrides Function XtoP(x As Double) As Double
        ' x is passed to the library untranslated; only the returned probability is translated.
        Return FitLib.TranslateFromFitLibDouble(FitLib.InputXtoP(m_FitInputPtr, x, 0S))
    End Function

End Class
