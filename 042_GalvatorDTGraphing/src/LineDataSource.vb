Option Explicit On
Option Strict On
Option Infer Off

'''<summary>
'''Associates a set of data recorded for some curve of the Line Graph,
'''aligned such that the values correspond to a given set of X-Axis data values.
'''</summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class LineDataSource
 Inherits DataSource

#Region "Constants"

 ''' <summary>
 ''' Maximum number of data points supported by the Line Graph Type
 ''' </summary>
 Public Const MAX_NUM_DATA_POINTS As Integer = 1500000

#End Region 'Constants

#Region "Member Fields"

 ''' <summary>
 ''' The rows of the DataArray contain first all the X values, and then all the Y values,
 ''' all translated to FitLib canonical values, and sorted in the same order as the 
 ''' corresponding X values.  
 ''' </summary>
 ''' <remarks>
 ''' Note:
 ''' NaN values are permissible here, and are handled in ways consistent with the mathematical
 ''' conventions.
 ''' </remarks>
 Private m_DataArray(,) As Double

 ''' <summary>
 ''' The number of Data Points in the above array (which is the number of columns in the array)
 ''' </summary>
 Private m_NumDataPoints As Integer

 ''' <summary>
 '''The Minimum X value found in the data array.
 ''' </summary>
 Private m_XMinimum As Double

 ''' <summary>
 ''' The Maximum X value in the data array.
 ''' </summary>
 Private m_XMaximum As Double

 ''' <summary>
 ''' The Minimum Y value found in the data array (only considering points where both X and Y values are non-NaN).
 ''' </summary>
 Private m_YMinimum As Double

 ''' <summary>
 ''' The Maximum Y value found in the data array (only considering points where both X and Y values are non-NaN).
 ''' </summary>
 Private m_YMaximum As Double

 ''' <summary>
 ''' The smallest positive X value found in the data array.
 ''' </summary>
 Private m_XSmallestPositiveValue As Double

 ''' <summary>
 ''' The smallest positive Y value found in the array.
 ''' </summary>
 Private m_YSmallestPositiveValue As Double

 ''' <summary>
 ''' Number of blocks of consecutive valid data in the data set.
 ''' </summary>
 Private m_NumDataBlocks As Integer

 ''' <summary>
 ''' List of starting indices for the respective data blocks.
 ''' </summary>
 Private m_DataBlockStartingIndex() As Integer

 ''' <summary>
 ''' List of block lengths for the respective data blocks.
 ''' </summary>
 Private m_DataBlockLength() As Integer

#End Region 'Member Fields

#Region "Constructor"

 ''' <summary>
 ''' The array is stored by reference, not copied, so the NaN translation below rewrites the
 ''' caller's array in place. Row 0 holds X and row 1 holds Y, one column per point; any further
 ''' rows are ignored.
 ''' </summary>
 Public Sub New(ByVal p_DataArray(,) As Double)

   If p_DataArray.Rank <> 2 Then
     Throw New RankException("DataArray")
   End If

   ' Both dimensions must start at 0, because the block indices and DataBlock copies below assume
   ' zero-based columns.
   If p_DataArray.GetLowerBound(0) <> 0 Or p_DataArray.GetLowerBound(1) <> 0 Then
     Throw New ArgumentException("DataArray")
   End If

   ' The point count is the number of columns, limited to MAX_NUM_DATA_POINTS.
   m_NumDataPoints = p_DataArray.GetLength(1)
   If m_NumDataPoints > MAX_NUM_DATA_POINTS Then
     Throw New ArgumentException("DataArray")
   End If

   m_DataArray = p_DataArray

   'Translate from NAN_MARKER - values (which may be passed in from PHI).
   For I As Integer = m_DataArray.GetLowerBound(1) To m_DataArray.GetUpperBound(1)
     m_DataArray(0, I) = Core.FitLib.TranslateFromFitLibDouble(m_DataArray(0, I))
     m_DataArray(1, I) = Core.FitLib.TranslateFromFitLibDouble(m_DataArray(1, I))
   Next

   'Now calculate the extrema.
   m_XMinimum = Double.PositiveInfinity
   ' The extrema start at opposite infinities so the first valid point replaces them. With no
   ' columns, or no column where both X and Y are non-NaN, XMinimum stays +Infinity and XMaximum
   ' stays -Infinity (likewise for Y).
   m_XMaximum = Double.NegativeInfinity
   m_XSmallestPositiveValue = Double.PositiveInfinity
   m_YMinimum = Double.PositiveInfinity
   m_YMaximum = Double.NegativeInfinity
   m_YSmallestPositiveValue = Double.PositiveInfinity

   Dim nextXValue As Double
   Dim nextYValue As Double

   For I As Integer = m_DataArray.GetLowerBound(1) To m_DataArray.GetUpperBound(1)
     ' This reads p_DataArray, which is the same array as m_DataArray, so the values are already
     ' translated.
     nextXValue = p_DataArray(0, I)
     nextYValue = p_DataArray(1, I)

     ' A point counts toward the extrema only if both X and Y are non-NaN, so a valid X paired
     ' with a NaN Y is excluded from the X range too.
     If Not Double.IsNaN(nextXValue) And Not Double.IsNaN(nextYValue) Then
       m_XMinimum = Math.Min(m_XMinimum, nextXValue)
       m_XMaximum = Math.Max(m_XMaximum, nextXValue)
       ' Zero and negative values are excluded. For example, X values -2, 0, 3, 5 give a smallest
       ' positive value of 3.
       If nextXValue > 0 Then
         m_XSmallestPositiveValue = Math.Min(m_XSmallestPositiveValue, nextXValue)
       End If
       m_YMinimum = Math.Min(m_YMinimum, nextYValue)
       m_YMaximum = Math.Max(m_YMaximum, nextYValue)
       If nextYValue > 0 Then
         m_YSmallestPositiveValue = Math.Min(m_YSmallestPositiveValue, nextYValue)
       End If
     End If
   Next

   ' NaN, rather than +Infinity, signals to callers that there is no positive value.
   If Double.IsPositiveInfinity(m_XSmallestPositiveValue) Then
     m_XSmallestPositiveValue = Double.NaN
   End If

   If Double.IsPositiveInfinity(m_YSmallestPositiveValue) Then
     m_YSmallestPositiveValue = Double.NaN
   End If

   DetermineDataBlockStructure()

 End Sub 'New

 ''' <summary>
 ''' Helper function to determine data block structure.
 ''' </summary>
 Private Sub DetermineDataBlockStructure()
   'Determine the list of valid data blocks in case we later have to break into multiple 
   'data blocks for plotting.
   ReDim m_DataBlockStartingIndex(m_NumDataPoints \ 2)
   ' An upper bound of n \ 2 gives n \ 2 + 1 slots, which covers the worst case of alternating
   ' valid and NaN points. For n = 5, V N V N V makes 3 blocks into 3 slots. This relies on
   ' m_NumDataBlocks starting at zero, so it must run only once per instance.
   ReDim m_DataBlockLength(m_NumDataPoints \ 2)
   Dim nextBlockStart As Integer = -1 'flag no block definition being processed.
   ' The loop runs one past the last column. That extra pass at I = m_NumDataPoints closes a
   ' block that reaches the end. OrElse keeps that index from being read.
   For I As Integer = 0 To m_NumDataPoints
     If I = m_NumDataPoints OrElse (Double.IsNaN(m_DataArray(0, I)) Or Double.IsNaN(m_DataArray(1, I))) Then
       'end the block in process
       If nextBlockStart <> -1 Then
         m_DataBlockStartingIndex(m_NumDataBlocks) = nextBlockStart
         ' For example, with X = [1, 2, NaN, 4, 5, 6] and every Y valid, the blocks are (start 0,
         ' length 2) and (start 3, length 3).
         m_DataBlockLength(m_NumDataBlocks) = I - nextBlockStart
         nextBlockStart = -1
         m_NumDataBlocks += 1
       End If
     Else
       If nextBlockStart = -1 Then
         'start a new block
         nextBlockStart = I
       End If
     End If
   Next

   ' The arrays are trimmed to NumDataBlocks + 1 entries. With empty or all-NaN data,
   ' NumDataBlocks is 0.
   ReDim Preserve m_DataBlockStartingIndex(m_NumDataBlocks)
   ReDim Preserve m_DataBlockLength(m_NumDataBlocks)

 End Sub ' DetermineDataBlockStructure

#End Region 'Constructor

#Region "Methods overridden from base class"

 ''' <summary>
 ''' There is no validity condition for line data, so the overrides below always report valid with
 ''' no error text.
 ''' </summary>
 Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)

 End Sub ' CheckValidity()


 Friend Overrides Function IsValid() As Boolean

   Return True

 End Function ' IsValid


 Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String

   Return ""

 End Function ' ErrorText

#End Region 'Methods overridden from base class

#Region "Public properties"

 Friend ReadOnly Property NumDataPoints() As Double
   Get
     Return m_NumDataPoints
   End Get
 End Property ' NumDataPoints


 Friend ReadOnly Property XMinimum() As Double
   Get
     Return m_XMinimum
   End Get
 End Property ' XMinimum


 Friend ReadOnly Property XMaximum() As Double
   Get
     Return m_XMaximum
   End Get
 End Property ' XMaximum


 Friend ReadOnly Property XSmallestPositiveValue() As Double
   Get
     Return m_XSmallestPositiveValue
   End Get
 End Property ' XSmallestPositiveValue


 Friend ReadOnly Property YSmallestPositiveValue() As Double
   Get
     Return m_YSmallestPositiveValue
   End Get
 End Property ' YSmallestPositiveValue

 Friend ReadOnly Property YMinimum() As Double
   Get
     Return m_YMinimum
   End Get
 End Property ' YMinimum


 Friend ReadOnly Property YMaximum() As Double
   Get
     Return m_YMaximum
   End Get
 End Property ' YMaximum


 ''' <summary>
 ''' With empty or all-NaN data this is -Infinity - (+Infinity), which is -Infinity. For X from 2
 ''' to 10 it is 8.
 ''' </summary>
 Friend Overrides ReadOnly Property RangeScaleX() As Double
   Get
     Return m_XMaximum - m_XMinimum
   End Get
 End Property ' RangeScaleX


 Friend ReadOnly Property DataArray() As Double(,)
   Get
     Return m_DataArray
   End Get
 End Property ' DataArray


 Friend ReadOnly Property NumDataBlocks() As Integer
   Get
     Return m_NumDataBlocks
   End Get
 End Property ' NumDataBlocks

 Friend ReadOnly Property DataBlock(ByVal p_Index As Integer) As Double(,)
   Get

     ' Valid indices are 0 to NumDataBlocks - 1. With zero blocks, every index throws.
     If p_Index < 0 Or p_Index > m_NumDataBlocks - 1 Then
       Throw New ArgumentOutOfRangeException("Index")
     End If

     ' When a single block covers every column of a two-row array, this returns the stored array
     ' itself, without copying, so changes made by a caller affect this source.
     If m_NumDataBlocks = 1 AndAlso m_DataBlockLength(0) = m_NumDataPoints AndAlso m_DataArray.GetLength(0) = 2 Then
       'avoid making new array if only one block spanning the whole array (which is highly likely).
       Return m_DataArray
     End If

     'Length of data block
     Dim dataBlockLength As Integer = m_DataBlockLength(p_Index)
     'Index of the data block within the source data array
     Dim dataBlockStartingIndexInSourceArray As Integer = m_DataBlockStartingIndex(p_Index)

     ' The result has 2 rows (X and Y) and one column per point of the block.
     Dim reply(,) As Double = New Double(1, dataBlockLength - 1) {}
     For I As Integer = 0 To dataBlockLength - 1
       reply(0, I) = m_DataArray(0, dataBlockStartingIndexInSourceArray + I)
       reply(1, I) = m_DataArray(1, dataBlockStartingIndexInSourceArray + I)
     Next

     Return reply

   End Get
 End Property ' DataBlock


#End Region 'Public properties

End Class ' LineDataSource
