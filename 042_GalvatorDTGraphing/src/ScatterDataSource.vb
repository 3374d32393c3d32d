' Holds a scatter data set and the statistics a scatter graph needs from it. The data is a two-row
' array with X values in row 0 and Y values in row 1, and each column is one point. The
' constructor checks the array shape and point count, then runs one pass for minimum, maximum,
' minimum positive value and mean, and a second pass for standard deviation. Correlation
' coefficients are computed on first request and then cached. Plotting code can get the data
' standardized on either axis, and that result is also cached. GetRectangleOccupation measures the
' share of points inside a rectangle.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class ScatterDataSource
    Inherits DataSource

#Region "Private Constants"

    ''' <summary>
    ''' Upper limit on the number of columns. A larger array is never stored; only an error message
    ''' is recorded, which IsValid and CheckValidity report.
    ''' </summary>
    Private Const MAX_NUM_DATA_POINTS As Integer = 1048576

#End Region

#Region "Private Data Members"

    ''' <summary>
    ''' Row 0 is X and row 1 is Y, one column per point. A NaN in either row marks that point as
    ''' missing. The caller's array reference is kept as is, so later changes the caller makes to it
    ''' show through here.
    ''' </summary>
    Private m_DataArray(,) As Double
    Private m_NumDataPoints As Integer
    ''' <summary>
    ''' Counts points whose X and Y are both non-NaN. Means, standard deviations and occupation
    ''' fractions divide by this count, not by m_NumDataPoints.
    ''' </summary>
    Private m_NumValidDataPoints As Integer
    Private m_XMinimum As Double
    Private m_XMinimumStd As Double
    Private m_XMaximum As Double
    Private m_XMaximumStd As Double
    Private m_XMean As Double
    Private m_XStdDeviation As Double
    ''' <summary>
    ''' Smallest strictly positive valid X, or NaN when no valid point has X above 0.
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
    ''' NaN means not yet computed. The correlation properties fill it on first read.
    ''' </summary>
    Private m_PearsonCorrelationCoefficient As Double = Double.NaN
    Private m_RankCorrelationCoefficient As Double = Double.NaN
    ''' <summary>
    ''' Last standardized array built by DataArray, together with the pair of flags it was built
    ''' for.
    ''' </summary>
    Private m_CachedStdArray(,) As Double
    Private m_CachedStdArrayXIsStandardized As Boolean
    Private m_CachedStdArrayYIsStandardized As Boolean
    ''' <summary>
    ''' Stays Nothing unless the constructor rejects the data. VB treats Nothing = "" as True, so an
    ''' unset message reads as valid.
    ''' </summary>
    Private m_ErrorMessage As String
    Private m_DataLabels() As String

#End Region

#Region "Initialization"

    ''' <summary>
    ''' The optional standard deviations are used only when both are given. If either one is NaN,
    ''' CalculateStatistics recomputes both from the data.
    ''' </summary>
    Public Sub New( _
        ByVal p_DataArray(,) As Double, _
        Optional ByVal p_AlreadyCalculatedXStdDev As Double = Double.NaN, _
        Optional ByVal p_AlreadyCalculatedYStdDev As Double = Double.NaN)

        If p_DataArray.Rank <> 2 Then Throw New RankException("DataArray")
        If p_DataArray.GetLowerBound(0) <> 0 Or p_DataArray.GetLowerBound(1) <> 0 Then _
            Throw New ArgumentException("DataArray")
        ' Dimension 1 is the point index, so its length is the point count, including missing
        ' points.
        m_NumDataPoints = p_DataArray.GetLength(1)
        If m_NumDataPoints > MAX_NUM_DATA_POINTS Then
            m_ErrorMessage = "Too many data points to graph."
            Exit Sub
        End If
        m_DataArray = p_DataArray
        m_XStdDeviation = p_AlreadyCalculatedXStdDev
        m_YStdDeviation = p_AlreadyCalculatedYStdDev
        CalculateStatistics()

    End Sub

#End Region

    ''' <summary>
    ''' Throws GraphingException carrying the recorded message whenever the constructor rejected the
    ''' data.
    ''' </summary>
    Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
        If m_ErrorMessage <> "" Then Throw New GraphingException(m_ErrorMessage)
    End Sub

    Friend Overrides Function IsValid() As Boolean
        Return (m_ErrorMessage = "")
    End Function

    Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
        'We know this routine is going be called only after Validity has been proven invalid.
        Return m_ErrorMessage
    End Function

#Region "Labels Array"
    Public Property LabelsArray As String()
        Get
            Return m_DataLabels
        End Get
        Set(ByVal value As String())
            m_DataLabels = value
        End Set
    End Property
#End Region


#Region "Calculate Statistics"
    ''' <summary>
    ''' Expects m_DataArray to be set and to have at least rows 0 and 1. It must run once, after the
    ''' optional standard deviations are stored, because it reads them to decide whether to
    ''' recompute.
    ''' </summary>
    Private Sub CalculateStatistics()
        Dim X, Y, SumX, SumY As Double
        Dim Index As Integer
        Dim XDelta, YDelta As Double
        Dim SumXDeltaSquared, SumYDeltaSquared As Double
        ' Infinite seeds let the first valid value replace them. With no valid point, the minima
        ' stay +Infinity and the maxima stay -Infinity.
        m_XMinimum = Double.PositiveInfinity
        m_XMaximum = Double.NegativeInfinity
        m_XMinimumPositiveValue = Double.PositiveInfinity
        m_YMinimum = Double.PositiveInfinity
        m_YMaximum = Double.NegativeInfinity
        m_YMinimumPositiveValue = Double.PositiveInfinity
        For Index = m_DataArray.GetLowerBound(1) To m_DataArray.GetUpperBound(1)
            X = m_DataArray(0, Index)
            Y = m_DataArray(1, Index)
            ' A point missing only one coordinate is still left out of both axes' statistics, so X
            ' and Y always share the same set of points.
            If Not Double.IsNaN(X) And Not Double.IsNaN(Y) Then
                m_NumValidDataPoints += 1
                m_XMinimum = Math.Min(m_XMinimum, X)
                m_XMaximum = Math.Max(m_XMaximum, X)
                ' Zero and negative values never count, so the minimum positive value is greater
                ' than 0 or NaN.
                If X > 0 Then m_XMinimumPositiveValue = Math.Min(m_XMinimumPositiveValue, X)
                m_YMinimum = Math.Min(m_YMinimum, Y)
                m_YMaximum = Math.Max(m_YMaximum, Y)
                If Y > 0 Then m_YMinimumPositiveValue = Math.Min(m_YMinimumPositiveValue, Y)
                SumX += X
                SumY += Y
            End If
        Next Index
        'Depending on whether we can init with posInf for all languages, this may not be necessary
        If Double.IsPositiveInfinity(m_XMinimumPositiveValue) Then m_XMinimumPositiveValue = Double.NaN
        If Double.IsPositiveInfinity(m_YMinimumPositiveValue) Then m_YMinimumPositiveValue = Double.NaN
        ' Example: valid points (1,2) and (5,6) give XMean = 6/2 = 3 and YMean = 8/2 = 4. With no
        ' valid points both means become NaN.
        If m_NumValidDataPoints > 0 Then
            m_XMean = SumX / m_NumValidDataPoints
            m_YMean = SumY / m_NumValidDataPoints
        Else
            m_XMean = Double.NaN
            m_YMean = Double.NaN
        End If
        'Next calculate standard deviation if not already given, using N-1 in denominator.
        If Double.IsNaN(m_XStdDeviation) Or Double.IsNaN(m_YStdDeviation) Then
            ' With fewer than two valid points the N-1 divisor would be zero or negative, so the
            ' standard deviations keep whatever was passed in, which may be NaN.
            If m_NumValidDataPoints > 1 Then
                For Index = 0 To m_NumDataPoints - 1
                    If Not (Double.IsNaN(m_DataArray(0, Index)) Or Double.IsNaN(m_DataArray(1, Index))) Then
                        XDelta = m_DataArray(0, Index) - m_XMean
                        YDelta = m_DataArray(1, Index) - m_YMean
                        SumXDeltaSquared += XDelta ^ 2
                        SumYDeltaSquared += YDelta ^ 2
                    End If
                Next Index
                ' Continuing the example: X deltas are -2 and 2, so the sum of squares is 8,
                ' divided by 1 gives 8, and XStdDeviation is about 2.83.
                m_XStdDeviation = Math.Sqrt(SumXDeltaSquared / (m_NumValidDataPoints - 1))
                m_YStdDeviation = Math.Sqrt(SumYDeltaSquared / (m_NumValidDataPoints - 1))
            End If
        End If
        'Calculate standardized x minimum and maximum, handling divide by 0.
        'An alternate approach that would extend the min and max to be in [-3, 3],
        'or even [3*rangescale, -3*rangescale] would look weird. Axis label format would
        'be junk, etc.
        If m_XStdDeviation <> 0 Then
            m_XMinimumStd = (m_XMinimum - m_XMean) / m_XStdDeviation
            m_XMaximumStd = (m_XMaximum - m_XMean) / m_XStdDeviation
        Else
            m_XMinimumStd = 0
            m_XMaximumStd = 0
        End If
        'Calculate standardized y minimum and maximum, handling divide by 0
        If m_YStdDeviation <> 0 Then
            m_YMinimumStd = (m_YMinimum - m_YMean) / m_YStdDeviation
            m_YMaximumStd = (m_YMaximum - m_YMean) / m_YStdDeviation
        Else
            m_YMinimumStd = 0
            m_YMaximumStd = 0
        End If
    End Sub
#End Region

#Region "Simple Statistics"

    ''' <summary>
    ''' Total column count, counting missing points.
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

    ''' <summary>
    ''' When p_Standardized is True, returns the value computed as (minimum - mean) / standard
    ''' deviation, or 0 if the deviation is 0.
    ''' </summary>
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

    ''' <summary>
    ''' NaN when no valid point is strictly positive; see CalculateStatistics.
    ''' </summary>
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

    ''' <summary>
    ''' Computed once and cached. A NaN result is not cached, so it is recomputed on every read.
    ''' </summary>
    Public ReadOnly Property PearsonCorrelationCoefficient() As Double
        Get
            If Not Double.IsNaN(m_PearsonCorrelationCoefficient) Then Return m_PearsonCorrelationCoefficient
            ' Passes the full array and the total point count, including NaN points. The last
            ' argument 0 selects the Pearson coefficient here.
            m_PearsonCorrelationCoefficient = RskLib.RSK5_CalcArrayCorrelationCoeffsNet(m_NumDataPoints, m_DataArray, 0)
            Return m_PearsonCorrelationCoefficient
        End Get
    End Property

    Public ReadOnly Property RankCorrelationCoefficient() As Double
        Get
            If Not Double.IsNaN(m_RankCorrelationCoefficient) Then Return m_RankCorrelationCoefficient
            ' The same routine with last argument 1 gives the rank coefficient.
            m_RankCorrelationCoefficient = RskLib.RSK5_CalcArrayCorrelationCoeffsNet(m_NumDataPoints, m_DataArray, 1)
            Return m_RankCorrelationCoefficient
        End Get
    End Property

    ''' <summary>
    ''' Answers scatter statistic requests from the values computed at construction. Any other
    ''' statistic kind goes to the base class.
    ''' </summary>
    Friend Overrides Function GetStatistic(ByVal p_StatisticDefinition As Statistic) As Statistic
        If TypeOf p_StatisticDefinition Is ScatterStatistic Then
            Dim theStatistic As ScatterStatistic = DirectCast(p_StatisticDefinition, ScatterStatistic)
            Select Case theStatistic.StatisticType
                ' The third constructor argument is the axis standard deviation for the mean and
                ' deviation statistics.
                Case ScatterStatisticType.XMean : Return New ScatterStatistic(ScatterStatisticType.XMean, m_XMean, m_XStdDeviation)
                Case ScatterStatisticType.XStdDeviation : Return New ScatterStatistic(ScatterStatisticType.XStdDeviation, XStdDeviation, m_XStdDeviation)
                Case ScatterStatisticType.YMean : Return New ScatterStatistic(ScatterStatisticType.YMean, m_YMean, m_YStdDeviation)
                Case ScatterStatisticType.YStdDeviation : Return New ScatterStatistic(ScatterStatisticType.YStdDeviation, YStdDeviation, m_YStdDeviation)
                ' The correlation statistics pass -1 as the third argument instead of a deviation.
                Case ScatterStatisticType.PearsonCorrelationCoefficient : Return New ScatterStatistic(ScatterStatisticType.PearsonCorrelationCoefficient, PearsonCorrelationCoefficient, -1)
                Case ScatterStatisticType.RankCorrelationCoefficient : Return New ScatterStatistic(ScatterStatisticType.RankCorrelationCoefficient, RankCorrelationCoefficient, -1)
                ' A scatter statistic type not listed here yields Nothing.
                Case Else : Return Nothing
            End Select
        Else
            Return MyBase.GetStatistic(p_StatisticDefinition)
        End If
    End Function

#End Region

#Region "Derived Calculations for Plotting"

    ''' <summary>
    ''' Uses the unstandardized X range. Example: X from 2 to 7 gives 5, and all-equal X values give
    ''' 0.
    ''' </summary>
    Friend Overrides ReadOnly Property RangeScaleX() As Double
        Get
            Return m_XMaximum - m_XMinimum
        End Get
    End Property

    Public ReadOnly Property DataArray(Optional ByVal p_StandardizeXValues As Boolean = False, Optional ByVal p_StandardizeYValues As Boolean = False) As Double(,)
        Get
            ' With neither axis standardized, the stored array itself is returned, not a copy, so
            ' callers must not change it.
            If Not p_StandardizeXValues And Not p_StandardizeYValues Then Return m_DataArray
            'If we get a different combination than last time, need to re-calculate.
            If m_CachedStdArrayXIsStandardized <> p_StandardizeXValues Or _
                m_CachedStdArrayYIsStandardized <> p_StandardizeYValues Or _
                m_CachedStdArray Is Nothing Then
                'Cache the result.
                m_CachedStdArray = CalculateStandardizedDataArray(p_StandardizeXValues, p_StandardizeYValues)
                m_CachedStdArrayXIsStandardized = p_StandardizeXValues
                m_CachedStdArrayYIsStandardized = p_StandardizeYValues
            End If
            Return m_CachedStdArray
        End Get
    End Property

    ''' <summary>
    ''' Builds a new 2 x N array. Each axis is either copied or mapped to (value - mean) /
    ''' deviation.
    ''' </summary>
    Private Function CalculateStandardizedDataArray(ByVal p_StandardizeXValues As Boolean, ByVal p_StandardizeYValues As Boolean) As Double(,)
        ' A new Double array starts filled with 0, so an axis with zero deviation stays 0 except
        ' at missing values. This matches the 0 standardized minimum and maximum. NaN points stay
        ' NaN under standardization.
        Dim l_Result As Double(,) = New Double(1, m_NumDataPoints - 1) {}
        Dim Index As Integer
        If p_StandardizeXValues = False Then
            For Index = 0 To m_NumDataPoints - 1
                l_Result(0, Index) = m_DataArray(0, Index)
            Next Index
        ElseIf m_XStdDeviation <> 0 Then
            For Index = 0 To m_NumDataPoints - 1
                ' A NaN input stays NaN after the subtraction and division, so missing points stay
                ' missing.
                l_Result(0, Index) = (m_DataArray(0, Index) - m_XMean) / m_XStdDeviation
            Next Index
        Else
            For Index = 0 To m_NumDataPoints - 1
                If Double.IsNaN(m_DataArray(0, Index)) Then l_Result(0, Index) = Double.NaN
            Next Index
        End If
        If p_StandardizeYValues = False Then
            For Index = 0 To m_NumDataPoints - 1
                l_Result(1, Index) = m_DataArray(1, Index)
            Next Index
        ElseIf m_YStdDeviation <> 0 Then
            For Index = 0 To m_NumDataPoints - 1
                l_Result(1, Index) = (m_DataArray(1, Index) - m_YMean) / m_YStdDeviation
            Next Index
        Else
            For Index = 0 To m_NumDataPoints - 1
                If Double.IsNaN(m_DataArray(1, Index)) Then l_Result(1, Index) = Double.NaN
            Next Index
        End If
        Return l_Result

    End Function

#End Region

#Region "Non-Prompt Functions"

    ''' <summary>
    ''' Returns the fraction of valid points inside p_BoundingRectangle, using the same
    ''' standardization the graph plots with. Top is the upper Y bound, since Y must be below Top
    ''' and above Bottom. Each boundary flag decides whether a point lying exactly on that edge
    ''' counts.
    ''' </summary>
    Friend Function GetRectangleOccupation(ByVal p_BoundingRectangle As RectangleD, _
                    ByVal p_StandardizeXValues As Boolean, ByVal p_StandardizeYValues As Boolean, _
                    ByVal p_IncludeLeftBoundary As Boolean, ByVal p_IncludeTopBoundary As Boolean, _
                    ByVal p_IncludeRightBoundary As Boolean, ByVal p_IncludeBottomBoundary As Boolean) As Double
        ' No valid points means there is no denominator, so NaN is returned.
        If m_NumValidDataPoints = 0 Then Return Double.NaN
        Dim TheArray As Double(,) = Me.DataArray(p_StandardizeXValues, p_StandardizeYValues)
        Dim Index, NumInRectangle As Integer
        For Index = 0 To m_NumDataPoints - 1
            ' And binds tighter than Or, so each side reads "strictly inside, or on the edge when
            ' that edge is included". Comparisons with NaN are False, so missing points never
            ' count.
            If _
                (TheArray(0, Index) > p_BoundingRectangle.Left _
                Or p_IncludeLeftBoundary And TheArray(0, Index) = p_BoundingRectangle.Left) _
                And _
                (TheArray(0, Index) < p_BoundingRectangle.Right _
                Or p_IncludeRightBoundary And TheArray(0, Index) = p_BoundingRectangle.Right) _
                And _
                (TheArray(1, Index) < p_BoundingRectangle.Top _
                Or p_IncludeTopBoundary And TheArray(1, Index) = p_BoundingRectangle.Top) _
                And _
                (TheArray(1, Index) > p_BoundingRectangle.Bottom _
                Or p_IncludeBottomBoundary And TheArray(1, Index) = p_BoundingRectangle.Bottom) _
                Then NumInRectangle += 1
        Next
        ' Example: 5 points, 4 of them valid, with 1 inside gives 1/4 = 0.25.
        Return NumInRectangle / m_NumValidDataPoints
    End Function

#End Region

End Class
