' Holds an X/Y data set for a scatter graph together with its summary statistics. The constructor
' checks the array shape. A set over the point cap stores an error message instead of data;
' otherwise min, max and mean are computed in one pass and the sample standard deviations in a
' second. Correlation coefficients are computed only when first read and then cached. The error
' message is the only validity flag, read by CheckValidity, IsValid and ErrorText. Standardized
' copies of the data are built on request and cached for the last combination asked for.
' GetRectangleOccupation counts points against that array.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Core

''' <summary>
''' AutoDual exposes the class's members to COM clients through a generated dual interface.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class ScatterDataSource
    Inherits DataSource

#Region "              Instantiation"

    ''' <summary>
    ''' Above this count the constructor keeps no data and the source is invalid.
    ''' </summary>
    Private Const MAX_NUM_DATA_POINTS As Integer = 1048576

    ''' <summary>
    ''' Expects a 2×n array in which row 0 holds X, row 1 holds Y and each column is one point.
    ''' Supplying both precomputed standard deviations skips the second pass over the data;
    ''' supplying only one does not.
    ''' </summary>
    Public Sub New(ByVal p_DataArray(,) As Double, Optional ByVal p_AlreadyCalculatedXStdDev As Double = Double.NaN, Optional ByVal p_AlreadyCalculatedYStdDev As Double = Double.NaN)

        If p_DataArray.Rank <> 2 Then Throw New RankException("DataArray")
        ' Non-zero lower bounds are rejected because the later loops index from 0.
        If (p_DataArray.GetLowerBound(0) <> 0) Or (p_DataArray.GetLowerBound(1) <> 0) Then Throw New ArgumentException("DataArray")

        ' If too many data points, just give up and, in the display, only report that there are too many data points to graph.
        m_NumDataPoints = p_DataArray.GetLength(1)
        ' On this path m_DataArray stays Nothing and no statistics are computed, so callers must
        ' check IsValid before reading data or statistics.
        If m_NumDataPoints > MAX_NUM_DATA_POINTS Then
            m_ErrorMessage = "Too many data points to graph."
            Exit Sub
        End If

        'Hang on to the array.
        m_DataArray = p_DataArray
        m_XStdDeviation = p_AlreadyCalculatedXStdDev 'Might be NaN, but will be ignored at that point.
        m_YStdDeviation = p_AlreadyCalculatedYStdDev 'Might be NaN, but will be ignored at that point.

        'Do initial calculations
        Me.CalculateStatistics()

    End Sub

#End Region

#Region "              Implementation of DataSource base class"

    Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)

        ' Only the point cap in the constructor sets a message.
        If m_ErrorMessage <> "" Then Throw New GraphingException(m_ErrorMessage)

    End Sub

    Friend Overrides Function IsValid() As Boolean

        IsValid = (m_ErrorMessage = "")

    End Function

    Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String

        Return m_ErrorMessage

    End Function

#End Region

#Region "              Implementation-level data and methods"

    ''' <summary>
    ''' The caller's array itself, stored by reference. The cached statistics assume it is not
    ''' changed afterwards.
    ''' </summary>
    Private m_DataArray(,) As Double
    Private m_NumDataPoints As Integer
    Private m_NumValidDataPoints As Integer
    Private m_XMinimum As Double
    ''' <summary>
    ''' Standardized extremes are the z-scores (value - mean)/deviation of the raw extremes, or 0
    ''' when the deviation is 0.
    ''' </summary>
    Private m_XMinimumStd As Double
    Private m_XMaximum As Double
    Private m_XMaximumStd As Double
    Private m_XMean As Double
    Private m_XStdDeviation As Double
    ''' <summary>
    ''' Smallest strictly positive X, or NaN when no valid X is positive. Used as the lower bound of
    ''' a log domain axis.
    ''' </summary>
    Private m_XMinimumPositiveValue As Double
    Private m_YMinimum As Double
    Private m_YMinimumStd As Double
    Private m_YMaximum As Double
    Private m_YMaximumStd As Double
    Private m_YMean As Double
    Private m_YMinimumPositiveValue As Double
    Private m_YStdDeviation As Double
    ''' <summary>
    ''' NaN means "not yet computed" for the two correlation getters.
    ''' </summary>
    Private m_PearsonCorrelationCoefficient As Double = Double.NaN
    Private m_RankCorrelationCoefficient As Double = Double.NaN
    ''' <summary>
    ''' Standardized copy of the data and the two flags it was built with. Only one combination is
    ''' cached at a time.
    ''' </summary>
    Private m_CachedStdArray(,) As Double
    Private m_CachedStdArrayXIsStandardized As Boolean
    Private m_CachedStdArrayYIsStandardized As Boolean
    Private m_ErrorMessage As String

    ''' <summary>
    ''' Any point whose X or Y is NaN is skipped in both passes, so every statistic describes only
    ''' complete pairs.
    ''' </summary>
    Private Sub CalculateStatistics()

        'Min, max, and mean requires a pass through all data.
        m_XMinimum = Double.PositiveInfinity
        ' Seeding the minimum with +∞ and the maximum with -∞ lets the first valid point replace
        ' both. With no valid points they stay infinite.
        m_XMaximum = Double.NegativeInfinity
        m_XMinimumPositiveValue = Double.PositiveInfinity
        m_YMinimum = Double.PositiveInfinity
        m_YMaximum = Double.NegativeInfinity
        m_YMinimumPositiveValue = Double.PositiveInfinity

        Dim calcArrayIndex As Integer
        Dim XSum As Double
        Dim YSum As Double
        Dim currX As Double
        Dim currY As Double
        Dim currDevFromX As Double
        Dim currDevFromY As Double
        Dim sumOfSquaredDevFromXMean As Double
        Dim sumOfSquaredDevFromYMean As Double

        For calcArrayIndex = m_DataArray.GetLowerBound(1) To m_DataArray.GetUpperBound(1)

            currX = m_DataArray(0, calcArrayIndex)
            currY = m_DataArray(1, calcArrayIndex)

            ' A point counts as valid only when both of its coordinates are present.
            If Not (Double.IsNaN(currX)) And Not (Double.IsNaN(currY)) Then

                m_NumValidDataPoints += 1

                'X Calculations
                m_XMinimum = Math.Min(m_XMinimum, currX)
                m_XMaximum = Math.Max(m_XMaximum, currX)
                If currX > 0 Then m_XMinimumPositiveValue = Math.Min(m_XMinimumPositiveValue, currX)

                m_YMinimum = Math.Min(m_YMinimum, currY)
                m_YMaximum = Math.Max(m_YMaximum, currY)
                If currY > 0 Then m_YMinimumPositiveValue = Math.Min(m_YMinimumPositiveValue, currY)

                XSum += currX
                YSum += currY

            End If

        Next calcArrayIndex

        ' A leftover +∞ means no positive value was seen. NaN reports that to callers sizing log
        ' axes.
        If Double.IsPositiveInfinity(m_XMinimumPositiveValue) Then m_XMinimumPositiveValue = Double.NaN
        If Double.IsPositiveInfinity(m_YMinimumPositiveValue) Then m_YMinimumPositiveValue = Double.NaN

        'Calculate means (only if it is even necessary).
        If m_NumValidDataPoints > 0 Then
            ' With no valid points the means are set to NaN instead of dividing by zero.
            m_XMean = XSum / m_NumValidDataPoints
            m_YMean = YSum / m_NumValidDataPoints
        Else
            m_XMean = Double.NaN
            m_YMean = Double.NaN
        End If

        'Standard deviation requires another pass through all data.  (If it was pre-calculated, this step is omitted.)  
        If (Double.IsNaN(m_XStdDeviation) Or Double.IsNaN(m_YStdDeviation)) AndAlso m_NumValidDataPoints > 1 Then

            ' Runs when either deviation was not supplied and there are at least two valid points,
            ' and then recomputes both. With one valid point or none, the fields keep whatever the
            ' caller passed, which is NaN by default.
            For calcArrayIndex = 0 To m_NumDataPoints - 1
                If Not (Double.IsNaN(m_DataArray(0, calcArrayIndex))) And Not (Double.IsNaN(m_DataArray(1, calcArrayIndex))) Then
                    currDevFromX = m_DataArray(0, calcArrayIndex) - m_XMean
                    currDevFromY = m_DataArray(1, calcArrayIndex) - m_YMean
                    sumOfSquaredDevFromXMean += currDevFromX ^ 2
                    sumOfSquaredDevFromYMean += currDevFromY ^ 2
                End If
            Next calcArrayIndex
            ' Divides by n-1. For X = 1, 2, 3 the mean is 2 and the sum of squared deviations is
            ' 2, so the deviation is √(2/2) = 1.
            m_XStdDeviation = Math.Sqrt(sumOfSquaredDevFromXMean / (m_NumValidDataPoints - 1)) 'sample standard deviation.
            m_YStdDeviation = Math.Sqrt(sumOfSquaredDevFromYMean / (m_NumValidDataPoints - 1)) 'sample standard deviation.

        End If

        'Calculate remaining standardized values.
        If Not m_XStdDeviation = 0 Then
            ' Example: min 1, mean 2 and deviation 1 give a standardized minimum of -1. A NaN
            ' deviation is not 0, so it yields NaN extremes here.
            m_XMinimumStd = (m_XMinimum - m_XMean) / m_XStdDeviation
            m_XMaximumStd = (m_XMaximum - m_XMean) / m_XStdDeviation
        Else
            m_XMinimumStd = 0 'definitional value.
            m_XMaximumStd = 0 'definitional value.
        End If

        If Not m_YStdDeviation = 0 Then
            m_YMinimumStd = (m_YMinimum - m_YMean) / m_YStdDeviation
            m_YMaximumStd = (m_YMaximum - m_YMean) / m_YStdDeviation
        Else
            m_YMinimumStd = 0 'definitional value.
            m_YMaximumStd = 0 'definitional value.
        End If

    End Sub

#End Region

#Region "              Implementation of public ScatterGraph-specific interface elements"

    ''' <summary>
    ''' Counts every column, including pairs with missing values. NumValidDataPoints counts only
    ''' complete pairs.
    ''' </summary>
    Public ReadOnly Property NumDataPoints() As Double
        Get
            Return m_NumDataPoints
        End Get
    End Property

    Public ReadOnly Property NumValidDataPoints() As Double
        Get
            Return m_NumValidDataPoints
        End Get
    End Property

    Public ReadOnly Property XMinimum(Optional ByVal p_Standardized As Boolean = False) As Double
        Get

            If p_Standardized Then
                Return m_XMinimumStd
            Else
                Return m_XMinimum
            End If

        End Get
    End Property

    Public ReadOnly Property XMaximum(Optional ByVal p_Standardized As Boolean = False) As Double
        Get

            If p_Standardized Then
                Return m_XMaximumStd
            Else
                Return m_XMaximum
            End If

        End Get
    End Property

    Public ReadOnly Property XMean() As Double
        Get
            Return m_XMean
        End Get
    End Property

    Public ReadOnly Property XStdDeviation() As Double
        Get
            Return m_XStdDeviation
        End Get
    End Property

    Public ReadOnly Property XMinimumPositiveValue() As Double
        Get
            Return m_XMinimumPositiveValue
        End Get
    End Property

    Public ReadOnly Property YMinimumPositiveValue() As Double
        Get
            Return m_YMinimumPositiveValue
        End Get
    End Property

    Public ReadOnly Property YMinimum(Optional ByVal p_Standardized As Boolean = False) As Double
        Get

            If p_Standardized Then
                Return m_YMinimumStd
            Else
                Return m_YMinimum
            End If

        End Get
    End Property

    Public ReadOnly Property YMaximum(Optional ByVal p_Standardized As Boolean = False) As Double
        Get

            If p_Standardized Then
                Return m_YMaximumStd
            Else
                Return m_YMaximum
            End If

        End Get
    End Property

    Public ReadOnly Property YMean() As Double
        Get
            Return m_YMean
        End Get
    End Property

    Public ReadOnly Property YStdDeviation() As Double
        Get
            Return m_YStdDeviation
        End Get
    End Property

    Public ReadOnly Property PearsonCorrelationCoefficient() As Double
        Get
            If Not Double.IsNaN(m_PearsonCorrelationCoefficient) Then Return m_PearsonCorrelationCoefficient
            ' Computed on first read by the external library over all columns. The last argument
            ' selects the kind of coefficient: 0 here and 1 in RankCorrelationCoefficient. A NaN
            ' result is not cached, so it is recomputed on each read.
            m_PearsonCorrelationCoefficient = RskLib.RSK5_CalcArrayCorrelationCoeffsNet(m_NumDataPoints, m_DataArray, 0)
            Return m_PearsonCorrelationCoefficient
        End Get
    End Property

    Public ReadOnly Property RankCorrelationCoefficient() As Double
        Get
            If Not Double.IsNaN(m_RankCorrelationCoefficient) Then Return m_RankCorrelationCoefficient
            m_RankCorrelationCoefficient = RskLib.RSK5_CalcArrayCorrelationCoeffsNet(m_NumDataPoints, m_DataArray, 1)
            Return m_RankCorrelationCoefficient
        End Get
    End Property

#End Region

#Region "              Internal interface elements"

    Friend Overrides Function GetStatistic(ByVal p_StatisticDefinition As Statistic) As Statistic


        ' Only ScatterStatistic requests are answered here; all others go to the base class. Each
        ' answer carries the value plus a second argument: the same axis's deviation for mean and
        ' deviation statistics, and -1 for the correlations.
        If TypeOf (p_StatisticDefinition) Is ScatterStatistic Then

            Select Case CType(p_StatisticDefinition, ScatterStatistic).StatisticType
                Case ScatterStatisticType.XMean : Return New ScatterStatistic(ScatterStatisticType.XMean, m_XMean, m_XStdDeviation)
                Case ScatterStatisticType.XStdDeviation : Return New ScatterStatistic(ScatterStatisticType.XStdDeviation, Me.XStdDeviation, m_XStdDeviation)
                Case ScatterStatisticType.YMean : Return New ScatterStatistic(ScatterStatisticType.YMean, m_YMean, m_YStdDeviation)
                Case ScatterStatisticType.YStdDeviation : Return New ScatterStatistic(ScatterStatisticType.YStdDeviation, Me.YStdDeviation, m_YStdDeviation)
                Case ScatterStatisticType.PearsonCorrelationCoefficient : Return New ScatterStatistic(ScatterStatisticType.PearsonCorrelationCoefficient, Me.PearsonCorrelationCoefficient, -1) 'nonequal to any legitimate value.
                Case ScatterStatisticType.RankCorrelationCoefficient : Return New ScatterStatistic(ScatterStatisticType.RankCorrelationCoefficient, Me.RankCorrelationCoefficient, -1) 'nonequal to any legitimate value.
                Case Else
                    ' An unhandled statistic type yields Nothing. The statistics panel calls
                    ' ValueText on the result, so any new type must be added here.
                    Return Nothing
            End Select

        Else
            Return MyBase.GetStatistic(p_StatisticDefinition)
        End If

    End Function

    Friend Overrides ReadOnly Property RangeScaleX() As Double
        Get
            ' Raw X spread, ignoring standardization. For example, X from 2 to 10 gives 8.
            Return m_XMaximum - m_XMinimum
        End Get
    End Property

    Public ReadOnly Property DataArray(ByVal p_StandardizeXValues As Boolean, ByVal p_StandardizeYValues As Boolean) As Double(,)
        Get
            ' With neither axis standardized, the stored array itself is returned rather than a
            ' copy, so callers must not modify it.
            If Not (p_StandardizeXValues Or p_StandardizeYValues) Then Return m_DataArray
            ' Rebuilds the cache when either flag differs from the last build or nothing is cached
            ' yet. Alternating between two combinations therefore rebuilds on every call.
            If Not m_CachedStdArrayXIsStandardized = p_StandardizeXValues Or Not m_CachedStdArrayYIsStandardized = p_StandardizeYValues Or m_CachedStdArray Is Nothing Then
                m_CachedStdArray = CalculateStandardizedDataArray(p_StandardizeXValues, p_StandardizeYValues)
                m_CachedStdArrayXIsStandardized = p_StandardizeXValues
                m_CachedStdArrayYIsStandardized = p_StandardizeYValues
            End If
            Return m_CachedStdArray
        End Get
    End Property

    Private Function CalculateStandardizedDataArray(ByVal p_StandardizeXValues As Boolean, ByVal p_StandardizeYValues As Boolean) As Double(,)

        Dim currCalcArrayIndex As Integer
        ' ReDim creates a 2×n array filled with zeros, which the zero-deviation branches rely on.
        ReDim CalculateStandardizedDataArray(1, m_NumDataPoints - 1)

        'Calculate what values are desired, for X-Values.
        If p_StandardizeXValues = False Then
            For currCalcArrayIndex = 0 To m_NumDataPoints - 1
                CalculateStandardizedDataArray(0, currCalcArrayIndex) = m_DataArray(0, currCalcArrayIndex)
            Next currCalcArrayIndex
        Else 'Standardized XValues desired.
            ' With a zero deviation the row keeps ReDim's zeros, matching the 0 definitional
            ' extremes, except that missing X values stay NaN.
            If m_XStdDeviation <> 0 Then
                ' Each X becomes its z-score. NaN stays NaN through the arithmetic, so missing
                ' points remain missing.
                For currCalcArrayIndex = 0 To m_NumDataPoints - 1
                    CalculateStandardizedDataArray(0, currCalcArrayIndex) = (m_DataArray(0, currCalcArrayIndex) - m_XMean) / m_XStdDeviation
                Next currCalcArrayIndex
            Else
                For currCalcArrayIndex = 0 To m_NumDataPoints - 1
                    If Double.IsNaN(m_DataArray(0, currCalcArrayIndex)) Then CalculateStandardizedDataArray(0, currCalcArrayIndex) = Double.NaN
                Next currCalcArrayIndex
            End If
        End If

        'Calculate what values are desired, for Y-Values.
        If p_StandardizeYValues = False Then
            For currCalcArrayIndex = 0 To m_NumDataPoints - 1
                CalculateStandardizedDataArray(1, currCalcArrayIndex) = m_DataArray(1, currCalcArrayIndex)
            Next currCalcArrayIndex
        Else 'Standardized YValues desired.
            If m_YStdDeviation <> 0 Then
                ' Same rule as for X: z-scores when the deviation is nonzero, otherwise zeros with
                ' NaN kept for missing values.
                For currCalcArrayIndex = 0 To m_NumDataPoints - 1
                    CalculateStandardizedDataArray(1, currCalcArrayIndex) = (m_DataArray(1, currCalcArrayIndex) - m_YMean) / m_YStdDeviation
                Next currCalcArrayIndex
            Else
                For currCalcArrayIndex = 0 To m_NumDataPoints - 1
                    If Double.IsNaN(m_DataArray(1, currCalcArrayIndex)) Then CalculateStandardizedDataArray(1, currCalcArrayIndex) = Double.NaN
                Next currCalcArrayIndex
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the fraction of valid points lying inside the rectangle, tested against the raw or
    ''' standardized array as requested. Each edge flag decides whether a point exactly on that edge
    ''' counts. Top is the larger Y, so a point counts when Bottom &lt; y &lt; Top.
    ''' </summary>
    Friend Function GetRectangleOccupation(ByVal p_BoundingRectangle As RectangleD, _
                                            ByVal p_StandardizeXValues As Boolean, ByVal p_StandardizeYValues As Boolean, _
                                            ByVal p_IncludeLeftBoundary As Boolean, ByVal p_IncludeTopBoundary As Boolean, _
                                            ByVal p_IncludeRightBoundary As Boolean, ByVal p_IncludeBottomBoundary As Boolean) As Double

        ' With no valid points the result is NaN instead of 0/0.
        If m_NumValidDataPoints = 0 Then Return Double.NaN

        Dim currDataPointIndex As Integer
        Dim numDataPointsInRectangle As Integer
        Dim useArray As Double(,) = Me.DataArray(p_StandardizeXValues, p_StandardizeYValues)

        ' A point with a NaN coordinate fails every comparison, so it never counts even though the
        ' loop visits all columns. For example, with Left = 0 a point at x = 0 counts only when
        ' p_IncludeLeftBoundary is True.
        For currDataPointIndex = 0 To m_NumDataPoints - 1

            ' Will be TRUE if both (Left border inclusive or left border exclusive) and (x-coordinate within both
            '  inclusive and exclusive borders and one is true.)
            Dim xCompTrue As Integer = _
                (If(((useArray(0, currDataPointIndex) > p_BoundingRectangle.Left) Or (p_IncludeLeftBoundary And (useArray(0, currDataPointIndex) = p_BoundingRectangle.Left))), 1, 0) _
                 And _
                 If(((useArray(0, currDataPointIndex) < p_BoundingRectangle.Right) Or (p_IncludeRightBoundary And (useArray(0, currDataPointIndex) = p_BoundingRectangle.Right))), 1, 0))

            Dim yCompTrue As Integer = _
                (If(((useArray(1, currDataPointIndex) < p_BoundingRectangle.Top) Or (p_IncludeTopBoundary And (useArray(1, currDataPointIndex) = p_BoundingRectangle.Top))), 1, 0) _
                 And _
                 If(((useArray(1, currDataPointIndex) > p_BoundingRectangle.Bottom) Or (p_IncludeBottomBoundary And (useArray(1, currDataPointIndex) = p_BoundingRectangle.Bottom))), 1, 0))


            ' Each flag is 0 or 1, so the bitwise And is 1 only when the point passes on both
            ' axes.
            If (xCompTrue And yCompTrue) = 1 Then numDataPointsInRectangle += 1

        Next

        ' VB's / yields a Double here. For example, 3 points inside out of 12 valid points gives
        ' 0.25.
        Return numDataPointsInRectangle / m_NumValidDataPoints

    End Function

#End Region


End Class
