' Holds the data and display settings for one curve of a graph: names, colours, drawing, line,
' point and fill styles, and many value arrays for plain XY points, a secondary overlay, summary
' series, tornado bars and box-and-whisker plots. Every array is filled by a Put...Array method.
' Most of them copy the argument into a fresh zero-based array whatever the caller's lower bound,
' and most are read back one element at a time through an accessor that delegates to
' Risk_5_Utilities. Apart from their public setters, the point counts change only in PutXArray,
' PutX2Array and PutTornadoDataLeftRightArray, so the X-side put decides them and the Y-side puts
' never touch them. The box-whisker, tick-position and data-label arrays are sparse instead:
' values land at tick positions, and the arrays grow with ReDim Preserve so slots from earlier
' puts survive.
Option Explicit On

Imports System.Drawing
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Class PXGCurve
    Implements IDisposable

#Region "Member Variables"
    ''' <summary>
    ''' Point count of the last X-side put; PutXArray and PutTornadoDataLeftRightArray set it to the
    ''' length of their input.
    ''' </summary>
    Private m_NumberOfPoints As Integer
    ''' <summary>
    ''' Set by PutXArray to one less than the point count, which is the highest index of the X
    ''' array; an empty input gives -1.
    ''' </summary>
    Private m_NumberOfElements As Integer

    Private m_Color As System.Drawing.Color
    Private m_SecondaryOverlayColor As System.Drawing.Color
    Private m_SummaryColor As System.Drawing.Color
    Private m_SummaryOneColor As System.Drawing.Color
    Private m_SummaryTwoColor As System.Drawing.Color

    Private m_CurveName As String
    Private m_SummaryName As String
    Private m_SummaryOneName As String
    Private m_SummaryTwoName As String

    Private m_DrawingType As DrawingType
    Private m_DrawingStyle As DrawingStyle
    Private m_LineStyle As LineStyle
    Private m_LineWidth As LineWidth
    Private m_PointStyle As PointStyle
    Private m_MeanLabelString As String

    ''' <summary>
    ''' Count of secondary overlay points; PutX2Array sets it and PutY2Array leaves it alone.
    ''' </summary>
    Private m_NumberOfSecondaryPoints As Integer
    Private m_XValues As Double()
    Private m_YValues As Double()
    Private m_XValuesSecondary As Double()
    Private m_YValuesSecondary As Double()

    Private m_DrawingTypeSecondary As DrawingType
    Private m_DrawingStyleSecondary As DrawingStyle
    ''' <summary>
    ''' Arrays for the summary line and the PlusOne, PlusTwo, MinusOne and MinusTwo series; each has
    ''' its own put, and no put compares their lengths with each other or with NumberOfPoints.
    ''' </summary>
    Private m_SummaryXValues As Double()
    Private m_SummaryYValues As Double()
    Private m_SummaryYPlusOneValues As Double()
    Private m_SummaryYPlusTwoValues As Double()
    Private m_SummaryYMinusOneValues As Double()
    Private m_SummaryYMinusTwoValues As Double()

    ''' <summary>
    ''' Merged per-bar labels built by PutTornadoDataLabelsLeftRightArray, with the left label first
    ''' and the right one as fallback.
    ''' </summary>
    Private m_TornadoDataLabels As String()
    Private m_TornadoDataLabelsLeft As String()
    Private m_TornadoDataLabelsRight As String()
    Private m_TornadoTickPosition As Integer()
    ''' <summary>
    ''' Merged per-bar values built by PutTornadoDataLeftRightArray: the left value, or the right
    ''' value where the left one is exactly 0.
    ''' </summary>
    Private m_TornadoData As Double()
    Private m_TornadoDataLeft As Double()
    Private m_TornadoDataRight As Double()
    Private m_TornadoShading As Double()
    ''' <summary>
    ''' True when the last PutTornadoShadingArray call saw any value of exactly -1 or 1; False
    ''' before any such call.
    ''' </summary>
    Private m_TornadoShadingInBars As Boolean

    Private m_FillStyle As FillStyle
    Private m_HatchStyle As Integer
    Private m_NumberOfPointsPerSimulations As Integer
    Private m_NumberOfSimulations As Integer
    ''' <summary>
    ''' The box-whisker arrays are indexed by tick position, not by point number; a position that is
    ''' never written holds 0 or a value kept from an earlier put.
    ''' </summary>
    Private m_BoxWhiskerTopValues As Double()
    Private m_BoxWhiskerBoxTopValues As Double()
    Private m_BoxWhiskerBoxCenterValues As Double()
    Private m_BoxWhiskerBoxBottomValues As Double()
    Private m_BoxWhiskerBottomValues As Double()
    ''' <summary>
    ''' Also indexed by tick position and grown with ReDim Preserve, like the box-whisker arrays.
    ''' </summary>
    Private m_DataLabels As String()
    Private m_TickPosition As Integer()

    Private m_ScatterDisplayType As PXGScatterDisplayType
    Private m_ActualNumberOfPoints As Integer

    ''' <summary>
    ''' Set once by Dispose; Dispose is the only code that reads it.
    ''' </summary>
    Private m_Disposed As Boolean = False
#End Region

#Region "Properties"

#Region "CurveName property"
    ''' <summary>
    ''' The setter and the getter are not symmetric: a value that is set comes back wrapped in
    ''' formula form rather than as the trimmed text.
    ''' </summary>
    Public Property CurveName() As String
        Get
            ' Builds = followed by the name between two Chr(&H22) double quotes, after passing it
            ' through StringUtil.StripSingleAndDoubleQuotesFromString. A stored Sales returns
            ' ="Sales", which is the form of a spreadsheet formula that yields a text literal.
            Return ("=" & Chr(&H22) & _
            StringUtil.StripSingleAndDoubleQuotesFromString(m_CurveName) & Chr(&H22))
        End Get
        Set(ByVal Value As String)
            ' Trim$ removes leading and trailing spaces, so "  Sales " is stored as "Sales"; any
            ' quotes are kept in the stored value and are handled only on read.
            m_CurveName = Trim$(Value)
        End Set
    End Property
#End Region

    Public Property NumberOfPoints() As Integer
        Get
            Return (m_NumberOfPoints)
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfPoints = Value
        End Set
    End Property

    Public Property NumberOfElements() As Integer
        Get
            Return (m_NumberOfElements)
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfElements = Value
        End Set
    End Property
    Public Property Color() As System.Drawing.Color
        Get
            Return (m_Color)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_Color = Value
        End Set
    End Property

    Public Property SecondaryOverlayColor() As System.Drawing.Color
        Get
            Return (m_SecondaryOverlayColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_SecondaryOverlayColor = Value
        End Set
    End Property


    Public Property DrawingType() As DrawingType
        Get
            Return (m_DrawingType)
        End Get
        Set(ByVal Value As DrawingType)
            m_DrawingType = Value
        End Set
    End Property

    Public Property DrawingStyle() As DrawingStyle
        Get
            Return (m_DrawingStyle)
        End Get
        Set(ByVal Value As DrawingStyle)
            m_DrawingStyle = Value
        End Set
    End Property

    Public Property DrawingTypeSecondary() As DrawingType
        Get
            Return (m_DrawingTypeSecondary)
        End Get
        Set(ByVal Value As DrawingType)
            m_DrawingTypeSecondary = Value
        End Set
    End Property

    Public Property DrawingStyleSecondary() As DrawingStyle
        Get
            Return (m_DrawingStyleSecondary)
        End Get
        Set(ByVal Value As DrawingStyle)
            m_DrawingStyleSecondary = Value
        End Set
    End Property

    Public Property LineStyle() As LineStyle
        Get
            Return (m_LineStyle)
        End Get
        Set(ByVal Value As LineStyle)
            m_LineStyle = Value
        End Set
    End Property
    Public Property LineWidth() As LineWidth
        Get
            Return (m_LineWidth)
        End Get
        Set(ByVal Value As LineWidth)
            m_LineWidth = Value
        End Set
    End Property
    Public Property PointStyle() As PointStyle
        Get
            Return (m_PointStyle)
        End Get
        Set(ByVal Value As PointStyle)
            m_PointStyle = Value
        End Set
    End Property

    Public Property FillStyle() As FillStyle
        Get
            Return (m_FillStyle)
        End Get
        Set(ByVal Value As FillStyle)
            m_FillStyle = Value
        End Set
    End Property

    Public Property HatchStyle() As Integer
        Get
            Return (m_HatchStyle)
        End Get
        Set(ByVal Value As Integer)
            m_HatchStyle = Value
        End Set
    End Property
    Public Property MeanLabelString() As String
        Get
            Return m_MeanLabelString
        End Get
        Set(ByVal Value As String)
            m_MeanLabelString = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads element p_Index of the zero-based X array through Risk_5_Utilities.ArrayDouble and
    ''' passes "X" as the label; index 0 is the first value, whatever lower bound the caller's array
    ''' had.
    ''' </summary>
    Public Function X(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_XValues, p_Index, "X"))
    End Function
    ''' <summary>
    ''' Replaces the X array with a zero-based copy of p_Values and updates both point counts from
    ''' its length.
    ''' </summary>
    Public Sub PutXArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        ' The source is read starting at its own lower bound, so a non-zero-based input still
        ' lands at index 0 here; if p_Values is Nothing, the .Length read above throws.
        l_LowerBound = LBound(p_Values)
        ' ReDim without Preserve discards the previous X values; an empty input gives ReDim(-1),
        ' which is a zero-length array.
        ReDim m_XValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_XValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
        ' Example: five values give NumberOfPoints 5 and NumberOfElements 4. Both are set through
        ' the properties, so these are the counts that other code reads for this curve.
        NumberOfPoints = l_NumberOfPoints
        NumberOfElements = l_NumberOfPoints - 1
    End Sub
    Public Function Y(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_YValues, p_Index, "Y"))
    End Function
    ''' <summary>
    ''' Copies the same way as PutXArray but leaves NumberOfPoints and NumberOfElements unchanged,
    ''' so the counts keep describing the X array; this method does not detect a Y array whose
    ''' length differs.
    ''' </summary>
    Public Sub PutYArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_YValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_YValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Property NumberOfSecondaryPoints() As Integer
        Get
            Return (m_NumberOfSecondaryPoints)
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfSecondaryPoints = Value
        End Set
    End Property

    ''' <summary>
    ''' The index is zero-based into the secondary overlay X array, and "X2" is the label passed
    ''' along.
    ''' </summary>
    Public Function X2(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_XValuesSecondary, p_Index, "X2"))
    End Function

    ''' <summary>
    ''' Copies the values into the secondary X array and sets the secondary count, the same way
    ''' PutXArray sets NumberOfPoints.
    ''' </summary>
    Public Sub PutX2Array(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_XValuesSecondary(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_XValuesSecondary(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
        ' Written to the field directly; the result matches going through the
        ' NumberOfSecondaryPoints setter, which only stores the value.
        m_NumberOfSecondaryPoints = l_NumberOfPoints
    End Sub

    Public Function Y2(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_YValuesSecondary, p_Index, "Y2"))
    End Function

    ''' <summary>
    ''' Like PutYArray, this leaves the secondary count as PutX2Array or the setter last set it.
    ''' </summary>
    Public Sub PutY2Array(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_YValuesSecondary(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_YValuesSecondary(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub

    Public Property SummaryName() As String
        Get
            Return (m_SummaryName)
        End Get
        Set(ByVal Value As String)
            m_SummaryName = Value
        End Set
    End Property
    Public Property SummaryOneName() As String
        Get
            Return (m_SummaryOneName)
        End Get
        Set(ByVal Value As String)
            m_SummaryOneName = Value
        End Set
    End Property
    Public Property SummaryTwoName() As String
        Get
            Return (m_SummaryTwoName)
        End Get
        Set(ByVal Value As String)
            m_SummaryTwoName = Value
        End Set
    End Property

    Public Property SummaryColor() As System.Drawing.Color
        Get
            Return (m_SummaryColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_SummaryColor = Value
        End Set
    End Property
    Public Property SummaryOneColor() As System.Drawing.Color
        Get
            Return (m_SummaryOneColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_SummaryOneColor = Value
        End Set
    End Property
    Public Property SummaryTwoColor() As System.Drawing.Color
        Get
            Return (m_SummaryTwoColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_SummaryTwoColor = Value
        End Set
    End Property
    Public Function SummaryX(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_SummaryXValues, p_Index, "SummaryX"))
    End Function

    ''' <summary>
    ''' Same copy pattern as PutXArray but sets no count, so the length of the summary series is
    ''' independent of NumberOfPoints.
    ''' </summary>
    Public Sub PutSummaryXArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_SummaryXValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_SummaryXValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub

    Public Function SummaryY(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_SummaryYValues, p_Index, "SummaryY"))
    End Function

    ''' <summary>
    ''' Replaces the central summary series; the PlusOne, PlusTwo, MinusOne and MinusTwo arrays are
    ''' not touched and must be put separately.
    ''' </summary>
    Public Sub PutSummaryYArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_SummaryYValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_SummaryYValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function SummaryYPlusOne(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_SummaryYPlusOneValues, p_Index, "SummaryYPlusOne"))
    End Function
    ''' <summary>
    ''' Each of the four band puts replaces only its own array, with no Preserve, so earlier values
    ''' of that band are lost.
    ''' </summary>
    Public Sub PutSummaryYPlusOneArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_SummaryYPlusOneValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_SummaryYPlusOneValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function SummaryYPlusTwo(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_SummaryYPlusTwoValues, p_Index, "SummaryYPlusTwo"))
    End Function
    Public Sub PutSummaryYPlusTwoArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_SummaryYPlusTwoValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_SummaryYPlusTwoValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub

    Public Function SummaryYMinusOne(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_SummaryYMinusOneValues, p_Index, "SummaryYMinusOne"))
    End Function
    ''' <summary>
    ''' Same copy as the other band puts; a caller that gives the bands different lengths gets
    ''' arrays of different lengths.
    ''' </summary>
    Public Sub PutSummaryYMinusOneArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_SummaryYMinusOneValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_SummaryYMinusOneValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function SummaryYMinusTwo(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_SummaryYMinusTwoValues, p_Index, "SummaryYMinusTwo"))
    End Function
    Public Sub PutSummaryYMinusTwoArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_SummaryYMinusTwoValues(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_SummaryYMinusTwoValues(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub

    ''' <summary>
    ''' p_Index is a tick position, not the order in which the labels were put.
    ''' </summary>
    Public Function DataLabels(ByVal p_Index As Integer) As String
        Return (Risk_5_Utilities.ArrayString(m_DataLabels, p_Index, "DataLabels"))
    End Function
    ''' <summary>
    ''' Scatters the labels into m_DataLabels at the slots named by p_TickPositions, growing the
    ''' array as needed.
    ''' </summary>
    Public Sub PutDataLabelsArray(ByVal p_Values() As String, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ' The upper bound comes from the last entry of p_TickPositions, so that entry must be the
        ' largest position; with ticks {0, 2, 5} the array gets slots 0 to 5.
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ' Preserve keeps labels from earlier calls in slots that stay in range, so an unwritten
        ' position keeps its old text or Nothing; a smaller last tick drops the slots past it.
        ReDim Preserve m_DataLabels(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            ' p_TickPositions is indexed with the loop counter from 0, so it must be zero-based
            ' and have at least as many entries as p_Values. Labels {"a","b","c"} with ticks
            ' {0,2,5} fill slots 0, 2 and 5.
            m_DataLabels(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function TornadoDataLabelsLeft(ByVal p_Index As Integer) As String
        Return (Risk_5_Utilities.ArrayString(m_TornadoDataLabelsLeft, p_Index, "TornadoDataLabelsLeft"))
    End Function
    ''' <summary>
    ''' Replaces the whole left-label array with a zero-based copy; the merged labels change only
    ''' when PutTornadoDataLabelsLeftRightArray is called.
    ''' </summary>
    Public Sub PutTornadoDataLabelsLeftArray(ByVal p_Values() As String)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoDataLabelsLeft(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoDataLabelsLeft(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function TornadoDataLabelsRight(ByVal p_Index As Integer) As String
        Return (Risk_5_Utilities.ArrayString(m_TornadoDataLabelsRight, p_Index, "TornadoDataLabelsRight"))
    End Function
    Public Sub PutTornadoDataLabelsRightArray(ByVal p_Values() As String)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoDataLabelsRight(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoDataLabelsRight(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function TornadoDataLeft(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_TornadoDataLeft, p_Index, "TornadoDataLeft"))
    End Function
    ''' <summary>
    ''' Stores the left bar values on their own, separate from the merged m_TornadoData.
    ''' </summary>
    Public Sub PutTornadoDataLeftArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoDataLeft(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoDataLeft(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function TornadoDataRight(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_TornadoDataRight, p_Index, "TornadoDataRight"))
    End Function
    Public Sub PutTornadoDataRightArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoDataRight(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoDataRight(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    ''' <summary>
    ''' Read-only, because its value comes only from the scan in PutTornadoShadingArray.
    ''' </summary>
    Public ReadOnly Property TornadoShadingInBars() As Boolean
        Get
            Return m_TornadoShadingInBars
        End Get
    End Property
    Public Function TornadoShading(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_TornadoShading, p_Index, "TornadoShading"))
    End Function
    ''' <summary>
    ''' Copies the shading values and, in the same pass, records whether any of them is exactly -1
    ''' or 1.
    ''' </summary>
    Public Sub PutTornadoShadingArray(ByVal p_Values() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ' The flag is reset before the scan, so a later call with no -1 or 1 clears a flag that an
        ' earlier call had set.
        m_TornadoShadingInBars = False
        ReDim m_TornadoShading(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoShading(l_Index) = p_Values(l_LowerBound)
            ' The comparison is exact, so -0.999 does not count. Example: {0.2, -1, 0.5} sets the
            ' flag at the second value, and nothing later in the loop clears it.
            If (p_Values(l_LowerBound) = -1 Or p_Values(l_LowerBound) = 1) Then m_TornadoShadingInBars = True
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    ''' <summary>
    ''' Reads through Risk_5_Utilities.ArrayLong even though the stored values are Integer.
    ''' </summary>
    Public Function TornadoTickPosition(ByVal p_Index As Integer) As Integer
        Return (Risk_5_Utilities.ArrayLong(m_TornadoTickPosition, p_Index, "TornadoTickPosition"))
    End Function
    Public Sub PutTornadoTickPositionArray(ByVal p_Values() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoTickPosition(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoTickPosition(l_Index) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    ''' <summary>
    ''' Builds one value per bar from two parallel arrays, taking the left value unless it is zero.
    ''' </summary>
    Public Sub PutTornadoDataLeftRightArray(ByVal p_Values() As Double, ByVal p_Values2() As Double)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoData(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoData(l_Index) = p_Values(l_LowerBound)
            ' A left value equal to 0 is replaced by the right value at the same source index, so
            ' p_Values2 needs the same lower bound and at least as many elements. Left {0, -3}
            ' with right {4, 0} gives {4, -3}.
            If (m_TornadoData(l_Index) = 0) Then _
                m_TornadoData(l_Index) = p_Values2(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
        ' Sets NumberOfPoints to the bar count but, unlike PutXArray, leaves NumberOfElements as
        ' it was last set.
        NumberOfPoints = l_NumberOfPoints
    End Sub
    ''' <summary>
    ''' Merges two label arrays per bar, in the same way as the numeric merge above.
    ''' </summary>
    Public Sub PutTornadoDataLabelsLeftRightArray(ByVal p_Values() As String, ByVal p_Values2() As String)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ReDim m_TornadoDataLabels(l_NumberOfPoints - 1)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TornadoDataLabels(l_Index) = p_Values(l_LowerBound)
            ' In Visual Basic's string equality, Nothing compares equal to "", so a missing left
            ' label also takes the right one at the same source index.
            If (m_TornadoDataLabels(l_Index) = "") Then _
                m_TornadoDataLabels(l_Index) = p_Values2(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function BoxWhiskerTopValues(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_BoxWhiskerTopValues, p_Index, "BoxWhiskerTopValues"))
    End Function
    ''' <summary>
    ''' Same tick-position pattern as PutDataLabelsArray: the last tick sets the upper bound, and
    ''' Preserve keeps slots that are not written.
    ''' </summary>
    Public Sub PutBoxWhiskerTopValuesArray(ByVal p_Values() As Double, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        ' If p_TickPositions is empty, UBound is -1 and this read throws before the array is
        ' resized.
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ReDim Preserve m_BoxWhiskerTopValues(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_BoxWhiskerTopValues(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function BoxWhiskerBoxTopValues(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_BoxWhiskerBoxTopValues, p_Index, "BoxWhiskerBoxTopValues"))
    End Function
    ''' <summary>
    ''' Fills the box-top series using the same scatter-by-tick steps as the whisker-top put above.
    ''' </summary>
    Public Sub PutBoxWhiskerBoxTopValuesArray(ByVal p_Values() As Double, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ReDim Preserve m_BoxWhiskerBoxTopValues(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_BoxWhiskerBoxTopValues(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function BoxWhiskerBoxCenterValues(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_BoxWhiskerBoxCenterValues, p_Index, "BoxWhiskerBoxCenterValues"))
    End Function
    ''' <summary>
    ''' Centre values go to the same tick slots as the other box-whisker series when the same
    ''' p_TickPositions is passed to each put.
    ''' </summary>
    Public Sub PutBoxWhiskerBoxCenterValuesArray(ByVal p_Values() As Double, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ReDim Preserve m_BoxWhiskerBoxCenterValues(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_BoxWhiskerBoxCenterValues(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function BoxWhiskerBoxBottomValues(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_BoxWhiskerBoxBottomValues, p_Index, "BoxWhiskerBoxBottomValues"))
    End Function
    ''' <summary>
    ''' Box-bottom series; the values are stored as given, with no check of their order against the
    ''' centre or top values.
    ''' </summary>
    Public Sub PutBoxWhiskerBoxBottomValuesArray(ByVal p_Values() As Double, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ReDim Preserve m_BoxWhiskerBoxBottomValues(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_BoxWhiskerBoxBottomValues(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function BoxWhiskerBottomValues(ByVal p_Index As Integer) As Double
        Return (Risk_5_Utilities.ArrayDouble(m_BoxWhiskerBottomValues, p_Index, "BoxWhiskerBottomValues"))
    End Function
    ''' <summary>
    ''' Whisker-bottom series, placed by tick position like the other four.
    ''' </summary>
    Public Sub PutBoxWhiskerBottomValuesArray(ByVal p_Values() As Double, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ReDim Preserve m_BoxWhiskerBottomValues(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_BoxWhiskerBottomValues(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Function TickPosition(ByVal p_Index As Integer) As Integer
        Return (Risk_5_Utilities.ArrayLong(m_TickPosition, p_Index, "TickPosition"))
    End Function
    ''' <summary>
    ''' Both arguments are Integer arrays: p_Values holds what is stored and p_TickPositions says
    ''' where. On first use, values {10, 20} with ticks {1, 3} give {0, 10, 0, 20}.
    ''' </summary>
    Public Sub PutTickPositionArray(ByVal p_Values() As Integer, ByVal p_TickPositions() As Integer)
        Dim l_Index As Integer
        Dim l_NumberOfPoints As Integer
        Dim l_NumberOfElements As Integer
        Dim l_LowerBound As Integer

        l_NumberOfPoints = p_Values.Length
        l_LowerBound = LBound(p_Values)
        l_NumberOfElements = p_TickPositions(UBound(p_TickPositions))
        ReDim Preserve m_TickPosition(l_NumberOfElements)
        For l_Index = 0 To l_NumberOfPoints - 1
            m_TickPosition(p_TickPositions(l_Index)) = p_Values(l_LowerBound)
            l_LowerBound = l_LowerBound + 1
        Next
    End Sub
    Public Property NumberOfSimulations() As Integer
        Get
            Return (m_NumberOfSimulations)
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfSimulations = Value
        End Set
    End Property
    Public Property NumberOfPointsPerSimulations() As Integer
        Get
            Return (m_NumberOfPointsPerSimulations)
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfPointsPerSimulations = Value
        End Set
    End Property
    Public Property ScatterDisplayType() As PXGScatterDisplayType
        Get
            Return m_ScatterDisplayType
        End Get
        Set(ByVal Value As PXGScatterDisplayType)
            m_ScatterDisplayType = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored separately from NumberOfPoints; no put method in this class sets it.
    ''' </summary>
    Public Property ActualNumberOfPoints() As Integer
        Get
            Return (m_ActualNumberOfPoints)
        End Get
        Set(ByVal Value As Integer)
            m_ActualNumberOfPoints = Value
        End Set
    End Property
#End Region

#Region "New Class"
    ''' <summary>
    ''' Every array starts as Nothing and stays so until its put is called, so an accessor used
    ''' before that passes Nothing to Risk_5_Utilities.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region "Dispose & IDisposable Members"
    ''' <summary>
    ''' Only marks the object as disposed, since the curve holds just arrays, strings, colours and
    ''' enums; repeat calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Me.m_Disposed Then
            m_Disposed = True
        End If
    End Sub
#End Region


End Class
