Option Explicit On
Option Strict On
Option Compare Binary

Imports Galvator.DecisionTools.Core

''' <summary>
''' Represents a data set to be drawn on a line graph.
''' </summary>
''' <remarks>
''' A LineDataSource represents numeric data in an X-Y format.
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class LineDataSource
    Inherits DataSource

    'constants:
    Private Const MAX_NUM_DATA_POINTS As Integer = 250000

    ' constant data members:
    Private m_DataArray(,) As Double 'rank 2 array of numbers to be graphed in XY form (first index: 0 = X, 1 = Y; second index: data point)

    ' non-cached, recomputable data:
    Private m_NumDataPoints As Integer
    Private m_XMinimum As Double
    Private m_XMaximum As Double
    Private m_YMinimum As Double
    Private m_YMaximum As Double
    Private m_XSmallestPositiveValue As Double
    Private m_YSmallestPositiveValue As Double
    Private m_NumDataBlocks As Integer
    Private m_DataBlockStartingIndex() As Integer
    Private m_DataBlockLength() As Integer

    ' initialization and termination:
    Public Sub New(ByVal p_DataArray(,) As Double)

        'set the data array, and check it for consistency:
        If p_DataArray.Rank <> 2 Then Throw New RankException("DataArray") ' don't localize
        ' The lower bounds of both dimensions must be zero, because every loop here starts at
        ' 0 with X at first index 0 and Y at first index 1.
        If (p_DataArray.GetLowerBound(0) <> 0) Or (p_DataArray.GetLowerBound(1) <> 0) Then Throw New ArgumentException("DataArray") ' don't localize
        m_NumDataPoints = p_DataArray.GetLength(1)
        ' Up to 250,000 points are accepted; 250,001 points throw.
        If m_NumDataPoints > MAX_NUM_DATA_POINTS Then
            Throw New ArgumentException("DataArray") ' don't localize
        End If
        ' The array is stored, not copied, so the translation below writes into the caller's
        ' array.
        m_DataArray = p_DataArray

        'translate the values in the data array from those used by FITLIB (if FITLIB is in use) (otherwise, this operation doesn't change the data)
        Dim i As Integer
        ' This runs before the min/max scan so that the bounds and the blocks see translated
        ' values.
        For i = m_DataArray.GetLowerBound(1) To m_DataArray.GetUpperBound(1)
            m_DataArray(0, i) = FitLib.TranslateFromFitLibDouble(m_DataArray(0, i))
            m_DataArray(1, i) = FitLib.TranslateFromFitLibDouble(m_DataArray(1, i))
        Next

        'find X and Y minimum/maximum
        m_XMinimum = Double.PositiveInfinity
        ' The bounds start at opposite infinities so the first plottable point replaces them.
        ' With no plottable point, the minimums stay +Infinity and the maximums stay
        ' -Infinity.
        m_XMaximum = Double.NegativeInfinity
        m_XSmallestPositiveValue = Double.PositiveInfinity
        m_YMinimum = Double.PositiveInfinity
        m_YMaximum = Double.NegativeInfinity
        m_YSmallestPositiveValue = Double.PositiveInfinity
        Dim XDataPoint As Double
        Dim YDataPoint As Double
        For i = m_DataArray.GetLowerBound(1) To m_DataArray.GetUpperBound(1)
            ' p_DataArray and m_DataArray are the same array, so these reads see the
            ' translated values.
            XDataPoint = p_DataArray(0, i)
            YDataPoint = p_DataArray(1, i)
            ' A point is skipped when either coordinate is NaN. Infinite values are not NaN
            ' and are still counted.
            If (Not (Double.IsNaN(XDataPoint)) And Not (Double.IsNaN(YDataPoint))) Then
                m_XMinimum = Math.Min(m_XMinimum, XDataPoint)
                m_XMaximum = Math.Max(m_XMaximum, XDataPoint)
                If (XDataPoint > 0) Then m_XSmallestPositiveValue = Math.Min(m_XSmallestPositiveValue, XDataPoint)
                m_YMinimum = Math.Min(m_YMinimum, YDataPoint)
                m_YMaximum = Math.Max(m_YMaximum, YDataPoint)
                If (YDataPoint > 0) Then m_YSmallestPositiveValue = Math.Min(m_YSmallestPositiveValue, YDataPoint)
            End If
        Next
        ' NaN here means there is no positive value, rather than a usable +Infinity.
        If Double.IsPositiveInfinity(m_XSmallestPositiveValue) Then m_XSmallestPositiveValue = Double.NaN
        If Double.IsPositiveInfinity(m_YSmallestPositiveValue) Then m_YSmallestPositiveValue = Double.NaN

        'determine the data block structure of the data:
        DetermineDataBlockStructure()
    End Sub

    ' private initialization and utility methods:
    Private Sub DetermineDataBlockStructure()

        ' make worst-case estimates for the number of data blocks (data blocks are separated by at least one NaN):
        ReDim m_DataBlockStartingIndex(0 To m_NumDataPoints \ 2)
        ' n points hold at most (n + 1) \ 2 blocks, and the bounds 0 To n \ 2 give exactly
        ' that many slots. For example, 5 points laid out as value, NaN, value, NaN, value
        ' form 3 blocks in 3 slots.
        ReDim m_DataBlockLength(0 To m_NumDataPoints \ 2)
        Dim DataBlockStartingIndex As Integer = -1

        Dim i As Integer
        ' Index n is a sentinel that closes a block running to the end. OrElse keeps the loop
        ' from reading m_DataArray at index n, which is out of range.
        For i = 0 To m_NumDataPoints 'intentionally inclusive in order to handle termination correctly
            If (i = m_NumDataPoints) OrElse _
              ((Double.IsNaN(m_DataArray(0, i))) Or (Double.IsNaN(m_DataArray(1, i)))) Then
                ' if at the end of the data, or at an NaN, end the current data block:
                If DataBlockStartingIndex <> -1 Then
                    ' we are ending a data block:
                    m_DataBlockStartingIndex(m_NumDataBlocks) = DataBlockStartingIndex
                    ' The length excludes index i. For example, with a NaN at index 2 of 5
                    ' points, the blocks are (start 0, length 2) and (start 3, length 3).
                    m_DataBlockLength(m_NumDataBlocks) = i - DataBlockStartingIndex
                    DataBlockStartingIndex = -1
                    m_NumDataBlocks += 1
                End If
            Else
                ' this vertex is not an NaN.  if we are not currently in a data block, start one now:
                If DataBlockStartingIndex = -1 Then
                    ' start a new data block:
                    DataBlockStartingIndex = i
                End If
            End If
        Next

        ' truncate the data block starting index and length arrays:
        ReDim Preserve m_DataBlockStartingIndex(0 To m_NumDataBlocks)
        ' Both arrays keep NumDataBlocks + 1 slots, and only indices below m_NumDataBlocks
        ' hold blocks.
        ReDim Preserve m_DataBlockLength(0 To m_NumDataBlocks)
    End Sub

    ' validity:
    Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
    End Sub

    Friend Overrides Function IsValid() As Boolean
        Dim result As Boolean = True
        Return result
    End Function

    Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
        Return ""
    End Function

    ' internal properties:
    Friend ReadOnly Property NumDataPoints() As Double
        Get
            Return m_NumDataPoints
        End Get
    End Property

    Friend ReadOnly Property XMinimum() As Double
        Get
            Return m_XMinimum
        End Get
    End Property

    Friend ReadOnly Property XMaximum() As Double
        Get
            Return m_XMaximum
        End Get
    End Property

    Friend ReadOnly Property XSmallestPositiveValue() As Double
        Get
            Return m_XSmallestPositiveValue
        End Get
    End Property

    Friend ReadOnly Property YSmallestPositiveValue() As Double
        Get
            Return m_YSmallestPositiveValue
        End Get
    End Property

    Friend ReadOnly Property YMinimum() As Double
        Get
            Return m_YMinimum
        End Get
    End Property

    Friend ReadOnly Property YMaximum() As Double
        Get
            Return m_YMaximum
        End Get
    End Property

    ''' <summary>
    ''' With no plottable point this is -Infinity minus +Infinity, which is -Infinity.
    ''' </summary>
    Friend Overrides ReadOnly Property RangeScaleX() As Double
        Get
            Return m_XMaximum - m_XMinimum
        End Get
    End Property

    Friend ReadOnly Property DataArray() As Double(,) 'returns data array in XXXXXYYYYY form.  returns true report-format data, even in the presence of FitLib
        Get
            Return m_DataArray
        End Get
    End Property

    Friend ReadOnly Property NumDataBlocks() As Integer
        Get
            Return m_NumDataBlocks
        End Get
    End Property

    Friend ReadOnly Property DataBlock(ByVal p_Index As Integer) As Double(,) 'returns a data block.  returns true report-format data, even in the presence of FitLib
        Get
            If (p_Index < 0) Or (p_Index > m_NumDataBlocks - 1) Then Throw New ArgumentOutOfRangeException("Index") ' don't localize
            ' With a single block covering every point, the shared array is returned uncopied.
            If m_NumDataBlocks = 1 AndAlso m_DataBlockLength(0) = m_NumDataPoints Then
                Return m_DataArray
            Else
                Dim DBLength As Integer = m_DataBlockLength(p_Index)
                Dim DBStartIndex As Integer = m_DataBlockStartingIndex(p_Index)
                ' With several blocks, each call copies the block into a new 2 x length array.
                Dim ReturnBlock(0 To 1, 0 To DBLength - 1) As Double
                Dim DBIndex As Integer
                For DBIndex = 0 To DBLength - 1
                    ReturnBlock(0, DBIndex) = m_DataArray(0, DBStartIndex + DBIndex)
                    ReturnBlock(1, DBIndex) = m_DataArray(1, DBStartIndex + DBIndex)
                Next
                Return ReturnBlock
            End If
        End Get
    End Property

End Class
