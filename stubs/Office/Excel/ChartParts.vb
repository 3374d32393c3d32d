' Stand-in for the parts of Excel's charts (axes, titles, series, points, labels, legend, plot area): settings kept in memory.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel
    Public Interface ChartFormat
        ReadOnly Property Fill As FillFormat
        ReadOnly Property Line As LineFormat
        ReadOnly Property TextFrame2 As Core.TextFrame2
    End Interface
    Public Interface Gridlines
        ReadOnly Property Border As Border
        ReadOnly Property Format As ChartFormat
        Function Delete() As <Dynamic> Object
    End Interface
    Public Interface AxisTitle
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        Property Text As String
        Property Caption As String
        ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
        <Dynamic> Property AutoScaleFont As <Dynamic> Object
        <Dynamic> Property Orientation As <Dynamic> Object
        <Dynamic> Property HorizontalAlignment As <Dynamic> Object
        <Dynamic> Property VerticalAlignment As <Dynamic> Object
    End Interface
    Public Interface ChartTitle
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        Property Text As String
        Property Caption As String
        ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
        <Dynamic> Property AutoScaleFont As <Dynamic> Object
        <Dynamic> Property Orientation As <Dynamic> Object
        <Dynamic> Property HorizontalAlignment As <Dynamic> Object
        <Dynamic> Property VerticalAlignment As <Dynamic> Object
    End Interface
    Public Interface TickLabels
        ReadOnly Property Font As Font
        <Dynamic> Property Orientation As <Dynamic> Object
        Property NumberFormat As String
        Property NumberFormatLocal As String
        <Dynamic> Property AutoScaleFont As <Dynamic> Object
        Property ReadingOrder As Integer
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
    End Interface
    Public Interface Axis
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        ReadOnly Property AxisTitle As AxisTitle
        ReadOnly Property TickLabels As TickLabels
        ReadOnly Property MajorGridlines As Gridlines
        Property AxisBetweenCategories As Boolean
        <Dynamic> Property CategoryNames As <Dynamic> Object
        Property Crosses As XlAxisCrosses
        Property CrossesAt As Double
        Property DisplayUnit As XlDisplayUnit
        Property HasMajorGridlines As Boolean
        Property HasMinorGridlines As Boolean
        Property HasTitle As Boolean
        Property LogBase As Double
        Property MajorTickMark As XlTickMark
        Property MinorTickMark As XlTickMark
        Property MajorUnit As Double
        Property MajorUnitIsAuto As Boolean
        Property MinorUnitIsAuto As Boolean
        Property MaximumScale As Double
        Property MaximumScaleIsAuto As Boolean
        Property MinimumScale As Double
        Property MinimumScaleIsAuto As Boolean
        Property ReversePlotOrder As Boolean
        Property ScaleType As XlScaleType
        Property TickLabelPosition As XlTickLabelPosition
        Property TickLabelSpacing As Integer
        Property TickMarkSpacing As Integer
        <Dynamic> Property Type As <Dynamic> Object
        Property AxisGroup As XlAxisGroup
    End Interface
    Public Interface ChartGroup
        Property GapWidth As Integer
        Property Overlap As Integer
    End Interface
    Public Interface DataLabel
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        Property Text As String
        Property Caption As String
        ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
        Property AutoText As Boolean
        <Dynamic> Property AutoScaleFont As <Dynamic> Object
        <Dynamic> Property Position As <Dynamic> Object
        <Dynamic> Property Orientation As <Dynamic> Object
        <Dynamic> Property HorizontalAlignment As <Dynamic> Object
        <Dynamic> Property VerticalAlignment As <Dynamic> Object
        Property ReadingOrder As Integer
        Property NumberFormat As String
        Property ShowRange As Boolean
        Property ShowValue As Boolean
        Property ShowCategoryName As Boolean
        Property ShowSeriesName As Boolean
    End Interface
    Public Interface DataLabels
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As <Dynamic> Object
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        Property AutoText As Boolean
        <Dynamic> Property AutoScaleFont As <Dynamic> Object
        <Dynamic> Property Position As <Dynamic> Object
        <Dynamic> Property Orientation As <Dynamic> Object
        <Dynamic> Property HorizontalAlignment As <Dynamic> Object
        <Dynamic> Property VerticalAlignment As <Dynamic> Object
        Property ReadingOrder As Integer
        Property NumberFormat As String
        Property ShowRange As Boolean
        Property ShowValue As Boolean
        Property ShowCategoryName As Boolean
        Property ShowSeriesName As Boolean
        Function DataLabels(Optional Index As Object = Nothing) As <Dynamic> Object
    End Interface
    Public Interface ErrorBars
        ReadOnly Property Border As Border
        ReadOnly Property Format As ChartFormat
        Property EndStyle As XlEndStyleCap
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
    End Interface
    Public Interface LeaderLines
        ReadOnly Property Border As Border
        ReadOnly Property Format As ChartFormat
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
    End Interface
    Public Interface Legend
        <Dynamic> Property AutoScaleFont As <Dynamic> Object
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        <Dynamic> Property Position As <Dynamic> Object
        Property IncludeInLayout As Boolean
        Property Shadow As Boolean
        Function LegendEntries(Optional Index As Object = Nothing) As <Dynamic> Object
        ReadOnly Property Fill As FillFormat
        Property Visible As Boolean
    End Interface
    Public Interface LegendEntry
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
    End Interface
    Public Interface PlotArea
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        ReadOnly Property InsideLeft As Double
        Property InsideTop As Double
        ReadOnly Property InsideWidth As Double
        Property InsideHeight As Double
        Function ClearFormats() As <Dynamic> Object
    End Interface
    Public Interface ChartArea
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        Function ClearFormats() As <Dynamic> Object
    End Interface
    Public Interface Point
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        ReadOnly Property Fill As FillFormat
        ReadOnly Property DataLabel As DataLabel
        Property HasDataLabels As Boolean
        Sub ApplyDataLabels(Optional Type As XlDataLabelsType = XlDataLabelsType.xlDataLabelsShowValue, Optional LegendKey As Object = Nothing, Optional AutoText As Object = Nothing, Optional HasLeaderLines As Object = Nothing, Optional ShowSeriesName As Object = Nothing, Optional ShowCategoryName As Object = Nothing, Optional ShowValue As Object = Nothing, Optional ShowPercentage As Object = Nothing, Optional ShowBubbleSize As Object = Nothing, Optional Separator As Object = Nothing)
        Property MarkerStyle As XlMarkerStyle
        Property MarkerSize As Integer
        Property MarkerForegroundColor As Integer
        Property MarkerBackgroundColor As Integer
        Property MarkerForegroundColorIndex As XlColorIndex
        Property MarkerBackgroundColorIndex As XlColorIndex
    End Interface
    Public Interface Series
        ReadOnly Property Border As Border
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Format As ChartFormat
        Property Left As Double
        Property Top As Double
        Property Width As Double
        Property Height As Double
        Function Delete() As <Dynamic> Object
        Function [Select](Optional Replace As Object = Nothing) As <Dynamic> Object
        ReadOnly Property Fill As FillFormat
        Property Name As String
        <Dynamic> Property Values As <Dynamic> Object
        <Dynamic> Property XValues As <Dynamic> Object
        Property AxisGroup As XlAxisGroup
        <Dynamic> Property ChartType As <Dynamic> Object
        <Dynamic> Property Type As <Dynamic> Object
        Property Smooth As Boolean
        Function Points(Optional Index As Object = Nothing) As <Dynamic> Object
        Function DataLabels(Optional Index As Object = Nothing) As <Dynamic> Object
        Sub ApplyDataLabels(Optional Type As XlDataLabelsType = XlDataLabelsType.xlDataLabelsShowValue, Optional LegendKey As Object = Nothing, Optional AutoText As Object = Nothing, Optional HasLeaderLines As Object = Nothing, Optional ShowSeriesName As Object = Nothing, Optional ShowCategoryName As Object = Nothing, Optional ShowValue As Object = Nothing, Optional ShowPercentage As Object = Nothing, Optional ShowBubbleSize As Object = Nothing, Optional Separator As Object = Nothing)
        Function ErrorBar(Direction As XlErrorBarDirection, Include As XlErrorBarInclude, Type As XlErrorBarType, Optional Amount As Object = Nothing, Optional MinusValues As Object = Nothing) As <Dynamic> Object
        ReadOnly Property ErrorBars As ErrorBars
        ReadOnly Property LeaderLines As LeaderLines
        Property HasDataLabels As Boolean
        Property HasLeaderLines As Boolean
        Property MarkerStyle As XlMarkerStyle
        Property MarkerSize As Integer
        Property MarkerForegroundColor As Integer
        Property MarkerBackgroundColor As Integer
        Property MarkerForegroundColorIndex As XlColorIndex
        Property MarkerBackgroundColorIndex As XlColorIndex
    End Interface

    ''' <summary>One part of a chart. Every kind of part shares this class: what is set is kept and read back, sub-parts
    ''' are made on first use, and a series reads its values from the range or array it was given.</summary>
    Public Class ChartPart
        Implements ChartFormat, Gridlines, AxisTitle, ChartTitle, TickLabels, Axis, ChartGroup, DataLabel, DataLabels, ErrorBars, LeaderLines, Legend, LegendEntry, PlotArea, ChartArea, Point, Series
        Friend ReadOnly Chart As ChartClass
        Friend ReadOnly Kind As String
        Friend ReadOnly Parts As New Dictionary(Of String, Object)
        Friend Sub New(chart As ChartClass, kind As String)
            Me.Chart = chart : Me.Kind = kind
        End Sub
        Private Function Part(Of T)(key As String, make As Func(Of T)) As T
            Dim v As Object = Nothing
            If Not Parts.TryGetValue(key, v) Then v = make() : Parts(key) = v
            Return DirectCast(v, T)
        End Function
        Friend ReadOnly Bag As New Dictionary(Of String, Object)
        Public ReadOnly Property Fill As FillFormat Implements ChartFormat.Fill, Legend.Fill, Point.Fill, Series.Fill
            Get
                Return Part(Of ShapeFormat)("Fill", Function() New ShapeFormat())
            End Get
        End Property
        Public ReadOnly Property Line As LineFormat Implements ChartFormat.Line
            Get
                Return Part(Of ShapeFormat)("Line", Function() New ShapeFormat())
            End Get
        End Property
        Public ReadOnly Property TextFrame2 As Core.TextFrame2 Implements ChartFormat.TextFrame2
            Get
                Return Part(Of Core.TextFrame2Class)("TextFrame2", Function() New Core.TextFrame2Class())
            End Get
        End Property
        Public ReadOnly Property Border As Border Implements Gridlines.Border, AxisTitle.Border, ChartTitle.Border, Axis.Border, DataLabel.Border, DataLabels.Border, ErrorBars.Border, LeaderLines.Border, Legend.Border, PlotArea.Border, ChartArea.Border, Point.Border, Series.Border
            Get
                Return Part(Of FormatProxy)("Border", Function() New FormatProxy(Bag, "Border"))
            End Get
        End Property
        Public ReadOnly Property Format As ChartFormat Implements Gridlines.Format, AxisTitle.Format, ChartTitle.Format, Axis.Format, DataLabel.Format, DataLabels.Format, ErrorBars.Format, LeaderLines.Format, Legend.Format, LegendEntry.Format, PlotArea.Format, ChartArea.Format, Point.Format, Series.Format
            Get
                Return Part(Of ChartPart)("Format", Function() New ChartPart(Chart, "Format"))
            End Get
        End Property
        Public ReadOnly Property Interior As Interior Implements AxisTitle.Interior, ChartTitle.Interior, Axis.Interior, DataLabel.Interior, DataLabels.Interior, Legend.Interior, PlotArea.Interior, ChartArea.Interior, Point.Interior, Series.Interior
            Get
                Return New FormatProxy(Bag, "Interior")
            End Get
        End Property
        Public ReadOnly Property Font As Font Implements AxisTitle.Font, ChartTitle.Font, TickLabels.Font, Axis.Font, DataLabel.Font, DataLabels.Font, Legend.Font, LegendEntry.Font, PlotArea.Font, ChartArea.Font, Point.Font, Series.Font
            Get
                Return New FormatProxy(Bag, "Font")
            End Get
        End Property
        ''' <summary>
        ''' Positions and sizes are plain stored numbers here, starting at 0, so reading one before
        ''' setting it gives 0. Excel works them out from the chart's layout, so a part there has a
        ''' real place and moves or resizes as the chart changes.
        ''' </summary>
        Public Property Left As Double = 0 Implements AxisTitle.Left, ChartTitle.Left, Axis.Left, DataLabel.Left, DataLabels.Left, Legend.Left, LegendEntry.Left, PlotArea.Left, ChartArea.Left, Point.Left, Series.Left
        Public Property Top As Double = 0 Implements AxisTitle.Top, ChartTitle.Top, Axis.Top, DataLabel.Top, DataLabels.Top, Legend.Top, LegendEntry.Top, PlotArea.Top, ChartArea.Top, Point.Top, Series.Top
        Public Property Width As Double = 0 Implements AxisTitle.Width, ChartTitle.Width, Axis.Width, DataLabel.Width, DataLabels.Width, Legend.Width, LegendEntry.Width, PlotArea.Width, ChartArea.Width, Point.Width, Series.Width
        Public Property Height As Double = 0 Implements AxisTitle.Height, ChartTitle.Height, Axis.Height, DataLabel.Height, DataLabels.Height, Legend.Height, LegendEntry.Height, PlotArea.Height, ChartArea.Height, Point.Height, Series.Height
        ''' <summary>
        ''' Text and Caption are two separate fields in this stub, so setting one leaves the other
        ''' unchanged. In Excel both read and write the same title or label text.
        ''' </summary>
        Public Property Text As String = "" Implements AxisTitle.Text, ChartTitle.Text, DataLabel.Text
        Public Property Caption As String = "" Implements AxisTitle.Caption, ChartTitle.Caption, DataLabel.Caption
        Public Property AutoScaleFont As Object = True Implements AxisTitle.AutoScaleFont, Legend.AutoScaleFont, ChartTitle.AutoScaleFont, TickLabels.AutoScaleFont, DataLabel.AutoScaleFont, DataLabels.AutoScaleFont
        Public Property Orientation As Object Implements AxisTitle.Orientation, ChartTitle.Orientation, TickLabels.Orientation, DataLabel.Orientation, DataLabels.Orientation
        Public Property HorizontalAlignment As Object Implements AxisTitle.HorizontalAlignment, ChartTitle.HorizontalAlignment, DataLabel.HorizontalAlignment, DataLabels.HorizontalAlignment
        Public Property VerticalAlignment As Object Implements AxisTitle.VerticalAlignment, ChartTitle.VerticalAlignment, DataLabel.VerticalAlignment, DataLabels.VerticalAlignment
        Public Property NumberFormat As String = "General" Implements TickLabels.NumberFormat, DataLabel.NumberFormat, DataLabels.NumberFormat
        Public Property NumberFormatLocal As String = "General" Implements TickLabels.NumberFormatLocal
        Public Property ReadingOrder As Integer = -5002 Implements TickLabels.ReadingOrder, DataLabel.ReadingOrder, DataLabels.ReadingOrder
        Public ReadOnly Property AxisTitle As AxisTitle Implements Axis.AxisTitle
            Get
                Return Part(Of ChartPart)("AxisTitle", Function() New ChartPart(Chart, "AxisTitle") With {.OwnerPart = Me})
            End Get
        End Property
        Public ReadOnly Property TickLabels As TickLabels Implements Axis.TickLabels
            Get
                Return Part(Of ChartPart)("TickLabels", Function() New ChartPart(Chart, "TickLabels"))
            End Get
        End Property
        Public ReadOnly Property MajorGridlines As Gridlines Implements Axis.MajorGridlines
            Get
                Return Part(Of ChartPart)("MajorGridlines", Function() New ChartPart(Chart, "Gridlines"))
            End Get
        End Property
        Public Property AxisBetweenCategories As Boolean = True Implements Axis.AxisBetweenCategories
        Public Property CategoryNames As Object Implements Axis.CategoryNames
        Public Property Crosses As XlAxisCrosses = XlAxisCrosses.xlAxisCrossesAutomatic Implements Axis.Crosses
        Public Property CrossesAt As Double Implements Axis.CrossesAt
        Public Property DisplayUnit As XlDisplayUnit Implements Axis.DisplayUnit
        Public Property HasMajorGridlines As Boolean Implements Axis.HasMajorGridlines
        Public Property HasMinorGridlines As Boolean Implements Axis.HasMinorGridlines
        Public Property HasTitle As Boolean Implements Axis.HasTitle
        Public Property LogBase As Double = 10 Implements Axis.LogBase
        Public Property MajorTickMark As XlTickMark = XlTickMark.xlTickMarkOutside Implements Axis.MajorTickMark
        Public Property MinorTickMark As XlTickMark = XlTickMark.xlTickMarkNone Implements Axis.MinorTickMark
        Public Property MajorUnit As Double Implements Axis.MajorUnit
        Public Property MajorUnitIsAuto As Boolean = True Implements Axis.MajorUnitIsAuto
        Public Property MinorUnitIsAuto As Boolean = True Implements Axis.MinorUnitIsAuto
        Public Property MaximumScale As Double Implements Axis.MaximumScale
        Public Property MaximumScaleIsAuto As Boolean = True Implements Axis.MaximumScaleIsAuto
        Public Property MinimumScale As Double Implements Axis.MinimumScale
        Public Property MinimumScaleIsAuto As Boolean = True Implements Axis.MinimumScaleIsAuto
        Public Property ReversePlotOrder As Boolean Implements Axis.ReversePlotOrder
        Public Property ScaleType As XlScaleType = XlScaleType.xlScaleLinear Implements Axis.ScaleType
        Public Property TickLabelPosition As XlTickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis Implements Axis.TickLabelPosition
        Public Property TickLabelSpacing As Integer = 1 Implements Axis.TickLabelSpacing
        Public Property TickMarkSpacing As Integer = 1 Implements Axis.TickMarkSpacing
        Public Property Type As Object Implements Axis.Type, Series.Type
        ''' <summary>A series put on the secondary group gives the chart secondary axes, as in Excel.</summary>
        Public Property AxisGroup As XlAxisGroup Implements Axis.AxisGroup, Series.AxisGroup
            Get
                Return m_AxisGroup
            End Get
            Set(value As XlAxisGroup)
                m_AxisGroup = value
                If Kind = "Series" AndAlso value = XlAxisGroup.xlSecondary Then
                    Chart.HasAxis(XlAxisType.xlCategory, XlAxisGroup.xlSecondary) = True
                    Chart.HasAxis(XlAxisType.xlValue, XlAxisGroup.xlSecondary) = True
                End If
            End Set
        End Property
        Private m_AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary
        Public Property GapWidth As Integer = 150 Implements ChartGroup.GapWidth
        Public Property Overlap As Integer Implements ChartGroup.Overlap
        Public Property AutoText As Boolean = True Implements DataLabel.AutoText, DataLabels.AutoText
        Public Property Position As Object Implements DataLabel.Position, DataLabels.Position, Legend.Position
        Public Property ShowRange As Boolean Implements DataLabel.ShowRange, DataLabels.ShowRange
        Public Property ShowValue As Boolean = True Implements DataLabel.ShowValue, DataLabels.ShowValue
        Public Property ShowCategoryName As Boolean Implements DataLabel.ShowCategoryName, DataLabels.ShowCategoryName
        Public Property ShowSeriesName As Boolean Implements DataLabel.ShowSeriesName, DataLabels.ShowSeriesName
        Public Property EndStyle As XlEndStyleCap = XlEndStyleCap.xlCap Implements ErrorBars.EndStyle
        Public Property IncludeInLayout As Boolean = True Implements Legend.IncludeInLayout
        Public Property Shadow As Boolean Implements Legend.Shadow
        Public Property Visible As Boolean = True Implements Legend.Visible
        ''' <summary>
        ''' The inside area is the outer box inset by a fixed 7 points on each side: Left 100 and
        ''' Width 300 give InsideLeft 107 and InsideWidth 286. Excel derives the inside area from
        ''' the plotted layout instead, so its inset is not fixed.
        ''' </summary>
        Public ReadOnly Property InsideLeft As Double Implements PlotArea.InsideLeft
            Get
                Return Left + 7
            End Get
        End Property
        Public Property InsideTop As Double Implements PlotArea.InsideTop
            Get
                Return Top + 7
            End Get
            Set(value As Double)
                Top = value - 7
            End Set
        End Property
        Public ReadOnly Property InsideWidth As Double Implements PlotArea.InsideWidth
            Get
                Return Math.Max(0, Width - 14)
            End Get
        End Property
        Public Property InsideHeight As Double Implements PlotArea.InsideHeight
            Get
                Return Math.Max(0, Height - 14)
            End Get
            Set(value As Double)
                Height = value + 14
            End Set
        End Property
        Public ReadOnly Property DataLabel As DataLabel Implements Point.DataLabel
            Get
                Return Part(Of ChartPart)("DataLabel", Function() New ChartPart(Chart, "DataLabel"))
            End Get
        End Property
        Public Property HasDataLabels As Boolean Implements Point.HasDataLabels, Series.HasDataLabels
        Public Property MarkerStyle As XlMarkerStyle = XlMarkerStyle.xlMarkerStyleNone Implements Point.MarkerStyle, Series.MarkerStyle
        Public Property MarkerSize As Integer = 5 Implements Point.MarkerSize, Series.MarkerSize
        Public Property MarkerForegroundColor As Integer Implements Point.MarkerForegroundColor, Series.MarkerForegroundColor
        Public Property MarkerBackgroundColor As Integer Implements Point.MarkerBackgroundColor, Series.MarkerBackgroundColor
        Public Property MarkerForegroundColorIndex As XlColorIndex = XlColorIndex.xlColorIndexAutomatic Implements Point.MarkerForegroundColorIndex, Series.MarkerForegroundColorIndex
        Public Property MarkerBackgroundColorIndex As XlColorIndex = XlColorIndex.xlColorIndexAutomatic Implements Point.MarkerBackgroundColorIndex, Series.MarkerBackgroundColorIndex
        Public Property Name As String = "" Implements Series.Name
        ''' <summary>
        ''' Reading Values or XValues gives back whatever was assigned, such as a range, a formula
        ''' string or an array. Excel returns an array of the plotted values when these are read; in
        ''' this stub only ValueList resolves them.
        ''' </summary>
        Public Property Values As Object Implements Series.Values
        Public Property XValues As Object Implements Series.XValues
        Public Property ChartType As Object Implements Series.ChartType
        Public Property Smooth As Boolean Implements Series.Smooth
        Public ReadOnly Property ErrorBars As ErrorBars Implements Series.ErrorBars
            Get
                Return ErrorBarsPart()
            End Get
        End Property
        Public ReadOnly Property LeaderLines As LeaderLines Implements Series.LeaderLines
            Get
                Return Part(Of ChartPart)("LeaderLines", Function() New ChartPart(Chart, "LeaderLines"))
            End Get
        End Property
        Public Property HasLeaderLines As Boolean Implements Series.HasLeaderLines
        Friend OwnerSeries As ChartPart
        Friend OwnerPart As Object
        Public ReadOnly Property Parent As Object Implements AxisTitle.Parent
            Get
                Return If(OwnerPart, Chart)
            End Get
        End Property
        ''' <summary>A series' labels enumerate one per point; a series enumerates its points.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim series = If(OwnerSeries, Me)
            Dim pts = DirectCast(series.Points(), PartList).Cast(Of ChartPart)()
            Return If(Kind = "DataLabels", pts.Select(Function(p) p.DataLabel).GetEnumerator(), pts.GetEnumerator())
        End Function
        Public Function Item(Index As Object) As Object Implements DataLabels.Item
            Return DataLabels(Index)
        End Function
        Public ReadOnly Property Count As Integer Implements DataLabels.Count
            Get
                Return DirectCast(If(OwnerSeries, Me).Points(), PartList).Count
            End Get
        End Property
        Private m_Points As List(Of ChartPart)

        ''' <summary>
        ''' Only a series, the legend, the chart title and an axis are really removed. Any other
        ''' kind just gets Visible set to False, and its owner's flags stay as they were. Deleting
        ''' an axis title therefore leaves that axis's HasTitle True here, while in Excel it becomes
        ''' False.
        ''' </summary>
        Public Function Delete() As Object Implements Gridlines.Delete, AxisTitle.Delete, ChartTitle.Delete, TickLabels.Delete, Axis.Delete, DataLabel.Delete, DataLabels.Delete, ErrorBars.Delete, LeaderLines.Delete, Legend.Delete, LegendEntry.Delete, PlotArea.Delete, ChartArea.Delete, Point.Delete, Series.Delete
            Select Case Kind
                Case "Series" : Chart.SeriesList.Remove(Me)
                Case "Legend" : Chart.HasLegend = False
                Case "ChartTitle" : Chart.HasTitle = False
                Case "Axis" : Chart.AxisList.Remove(Me)
                Case Else : Visible = False
            End Select
            Return True
        End Function
        Public Function [Select](Optional Replace As Object = Nothing) As Object Implements AxisTitle.Select, ChartTitle.Select, TickLabels.Select, Axis.Select, DataLabel.Select, DataLabels.Select, ErrorBars.Select, LeaderLines.Select, Legend.Select, LegendEntry.Select, PlotArea.Select, ChartArea.Select, Point.Select, Series.Select
            Chart.Activate()
            Chart.Selection = Me
            Return True
        End Function
        Public ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters Implements AxisTitle.Characters, ChartTitle.Characters, DataLabel.Characters
            Get
                Return New TextCharacters(Function() Text, Sub(t) Text = t, Font, If(RefParser.Given(Start), CInt(Start), 1), If(RefParser.Given(Length), CInt(Length), -1))
            End Get
        End Property
        ''' <summary>A series' labels (all, or the label of point Index).</summary>
        Public Function DataLabels(Optional Index As Object = Nothing) As Object Implements DataLabels.DataLabels, Series.DataLabels
            Dim series = If(OwnerSeries, Me)
            If RefParser.Given(Index) Then Return DirectCast(series.Points(Index), ChartPart).DataLabel
            Return series.Part(Of ChartPart)("DataLabels", Function() New ChartPart(Chart, "DataLabels") With {.OwnerSeries = series})
        End Function
        Public Function LegendEntries(Optional Index As Object = Nothing) As Object Implements Legend.LegendEntries
            Dim entries = New PartList(Chart.SeriesList.Where(Function(x) x.Visible).Select(Function(x) x.Part(Of ChartPart)("LegendEntry", Function() New ChartPart(Chart, "LegendEntry") With {.OwnerSeries = x})).Where(Function(e) e.Visible).ToList())
            Return If(RefParser.Given(Index), entries.Item(Index), CObj(entries))
        End Function
        Public Function ClearFormats() As Object Implements PlotArea.ClearFormats, ChartArea.ClearFormats
            Bag.Clear()
            For Each k In {"Format", "Fill", "Line"}
                Parts.Remove(k)
            Next
            Return True
        End Function
        ''' <summary>
        ''' LegendKey, ShowPercentage, ShowBubbleSize and Separator are accepted but ignored in this
        ''' stub, while Excel applies them to the labels it creates.
        ''' </summary>
        Public Sub ApplyDataLabels(Optional Type As XlDataLabelsType = XlDataLabelsType.xlDataLabelsShowValue, Optional LegendKey As Object = Nothing, Optional AutoText As Object = Nothing, Optional HasLeaderLines As Object = Nothing, Optional ShowSeriesName As Object = Nothing, Optional ShowCategoryName As Object = Nothing, Optional ShowValue As Object = Nothing, Optional ShowPercentage As Object = Nothing, Optional ShowBubbleSize As Object = Nothing, Optional Separator As Object = Nothing) Implements Point.ApplyDataLabels, Series.ApplyDataLabels
            HasDataLabels = Type <> XlDataLabelsType.xlDataLabelsShowNone
            Dim labels = If(Kind = "Series", DirectCast(DataLabels(), ChartPart), DirectCast(DataLabel, ChartPart))
            labels.ShowValue = If(RefParser.Given(ShowValue), CBool(ShowValue), Type = XlDataLabelsType.xlDataLabelsShowValue)
            labels.ShowCategoryName = If(RefParser.Given(ShowCategoryName), CBool(ShowCategoryName), Type = XlDataLabelsType.xlDataLabelsShowLabel)
            If RefParser.Given(ShowSeriesName) Then labels.ShowSeriesName = CBool(ShowSeriesName)
            If RefParser.Given(AutoText) Then labels.AutoText = CBool(AutoText)
            If RefParser.Given(HasLeaderLines) Then Me.HasLeaderLines = CBool(HasLeaderLines)
        End Sub
        ''' <summary>The values a series plots: from a range, an array, or a formula naming a range or an array constant.</summary>
        Friend Function ValueList() As List(Of Object)
            Dim v = Values
            If TypeOf v Is String Then
                Dim text = CStr(v).TrimStart("="c)
                If text.StartsWith("{") Then
                    ' An array constant such as ={1,2;3,4} is split on both commas and semicolons
                    ' into four items, so rows are not kept apart. The items also stay strings
                    ' rather than becoming the numbers Excel would plot.
                    v = text.Trim("{"c, "}"c).Split(","c, ";"c).Select(Function(x) CObj(x.Trim())).ToArray()
                Else
                    Dim sheet = Chart.Owner.Sheet
                    v = RefParser.TryRange(sheet.Book.App, sheet, text, sheet.Book)
                End If
            End If
            If TypeOf v Is RangeClass Then Return DirectCast(v, RangeClass).Cast(Of RangeClass).Select(Function(c) c.Value2).ToList()
            If TypeOf v Is Array Then Return DirectCast(v, Array).Cast(Of Object).ToList()
            Return If(v Is Nothing, New List(Of Object), New List(Of Object) From {v})
        End Function
        Public Function Points(Optional Index As Object = Nothing) As Object Implements Series.Points
            Dim n = ValueList().Count
            If m_Points Is Nothing Then m_Points = New List(Of ChartPart)
            While m_Points.Count < n
                m_Points.Add(New ChartPart(Chart, "Point") With {.OwnerSeries = Me})
            End While
            Dim list = New PartList(m_Points.Take(n).ToList())
            Return If(RefParser.Given(Index), list.Item(Index), CObj(list))
        End Function
        Private Function ErrorBarsPart() As ChartPart
            Return Part(Of ChartPart)("ErrorBars", Function() New ChartPart(Chart, "ErrorBars"))
        End Function
        ''' <summary>
        ''' Only the arguments and a visibility flag are stored. No error amounts are worked out
        ''' from Type, Amount or MinusValues as Excel does when it draws the bars.
        ''' </summary>
        Public Function ErrorBar(Direction As XlErrorBarDirection, Include As XlErrorBarInclude, Type As XlErrorBarType, Optional Amount As Object = Nothing, Optional MinusValues As Object = Nothing) As Object Implements Series.ErrorBar
            Dim bars = ErrorBarsPart()
            bars.Bag("Direction") = Direction : bars.Bag("Include") = Include : bars.Bag("Type") = Type
            bars.Bag("Amount") = Amount : bars.Bag("MinusValues") = MinusValues
            bars.Visible = Include <> XlErrorBarInclude.xlErrorBarIncludeNone
            Return True
        End Function
    End Class
End Namespace

Namespace Global.Microsoft.Office.Interop.Excel
    ''' <summary>Points, legend entries and the like: a 1-based list found by index or name.</summary>
    <System.Reflection.DefaultMember("Item")>
    Public Interface LegendEntries
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As <System.Runtime.CompilerServices.Dynamic> Object
    End Interface

    <System.Reflection.DefaultMember("Item")>
    Public Class PartList
        Implements LegendEntries
        Private ReadOnly m_List As List(Of ChartPart)
        Friend Sub New(list As List(Of ChartPart))
            m_List = list
        End Sub
        Public ReadOnly Property Count As Integer Implements LegendEntries.Count
            Get
                Return m_List.Count
            End Get
        End Property
        Public Function Item(Index As Object) As Object Implements LegendEntries.Item
            Dim found = If(TypeOf Index Is String, m_List.FirstOrDefault(Function(p) p.Name = CStr(Index)), m_List.ElementAtOrDefault(CInt(Index) - 1))
            If found Is Nothing Then Throw New COMException("Invalid parameter", &H800A03EC)
            Return found
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

    ''' <summary>A run of characters of a text held elsewhere (a cell, a chart title or label).</summary>
    Public Class TextCharacters
        Implements Characters
        Private ReadOnly m_Get As Func(Of String), m_Set As Action(Of String), m_Font As Font, m_Start As Integer, m_Length As Integer
        Friend Sub New(getText As Func(Of String), setText As Action(Of String), font As Font, start As Integer, length As Integer)
            m_Get = getText : m_Set = setText : m_Font = font : m_Start = start : m_Length = length
        End Sub
        Public ReadOnly Property Font As Font Implements Characters.Font
            Get
                Return m_Font
            End Get
        End Property
        Public Property Text As String Implements Characters.Text
            Get
                Dim s = If(m_Get(), "")
                Dim i = Math.Min(Math.Max(m_Start - 1, 0), s.Length)
                Return s.Substring(i, If(m_Length < 0, s.Length - i, Math.Min(m_Length, s.Length - i)))
            End Get
            Set(value As String)
                Dim s = If(m_Get(), "")
                Dim i = Math.Min(Math.Max(m_Start - 1, 0), s.Length)
                Dim n = If(m_Length < 0, s.Length - i, Math.Min(m_Length, s.Length - i))
                m_Set(s.Substring(0, i) & value & s.Substring(i + n))
            End Set
        End Property
    End Class
End Namespace
