' Stand-in for Excel's embedded charts (ChartObjects, Chart and its parts): chart settings kept in memory, no drawing.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    Public Interface Chart
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property ChartArea As ChartArea
        ReadOnly Property PlotArea As PlotArea
        ReadOnly Property ChartTitle As ChartTitle
        ReadOnly Property Legend As Legend
        ReadOnly Property Shapes As Shapes
        Property ChartType As XlChartType
        Property HasLegend As Boolean
        Property HasTitle As Boolean
        <Dynamic> Property HasAxis(Optional Index1 As Object = Nothing, Optional Index2 As Object = Nothing) As <Dynamic> Object
        Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As <Dynamic> Object
        Function ChartGroups(Optional Index As Object = Nothing) As <Dynamic> Object
        Function SeriesCollection(Optional Index As Object = Nothing) As <Dynamic> Object
        Sub SetSourceData(Source As Range, Optional PlotBy As Object = Nothing)
        Sub Activate()
        Sub Refresh()
    End Interface

    <DefaultMember("Item")>
    Public Interface SeriesCollection
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As Series
        Function NewSeries() As Series
        Function Add(Source As Object, Optional Rowcol As XlRowCol = XlRowCol.xlColumns, Optional SeriesLabels As Object = Nothing, Optional CategoryLabels As Object = Nothing, Optional Replace As Object = Nothing) As Series
    End Interface

    <DefaultMember("Item")>
    Public Interface ChartObjects
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As <Dynamic> Object
    End Interface

    Public Interface ChartObject
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property Chart As Chart
        <Dynamic> Property Placement As <Dynamic> Object
        Property Name As String
        Function Activate() As <Dynamic> Object
        Function Cut() As <Dynamic> Object
    End Interface

    Public Class ChartClass
        Implements Chart, SeriesCollection
        Friend ReadOnly Owner As ShapeClass
        Friend ReadOnly SeriesList As New List(Of ChartPart)
        Friend ReadOnly AxisList As New List(Of ChartPart)
        Friend ReadOnly GroupList As New List(Of ChartPart)
        Friend ReadOnly ShapeList As New List(Of ShapeClass)
        Friend Selection As Object
        Private ReadOnly m_Area, m_Plot, m_Title, m_Legend As ChartPart
        Friend Sub New(owner As ShapeClass)
            Me.Owner = owner
            m_Area = New ChartPart(Me, "ChartArea") With {.Width = owner.Width, .Height = owner.Height}
            ' The plot area is a fixed 7-point inset of the chart area in this stub and never
            ' moves. Excel lays the plot area out itself around the title, legend and axis labels.
            m_Plot = New ChartPart(Me, "PlotArea") With {.Left = 7, .Top = 7, .Width = owner.Width - 14, .Height = owner.Height - 14}
            m_Title = New ChartPart(Me, "ChartTitle")
            m_Legend = New ChartPart(Me, "Legend") With {.Position = XlLegendPosition.xlLegendPositionRight}
        End Sub
        Public ReadOnly Property Parent As Object Implements Chart.Parent
            Get
                Return New ChartObjectClass(Owner)
            End Get
        End Property
        Public ReadOnly Property ChartArea As ChartArea Implements Chart.ChartArea
            Get
                Return m_Area
            End Get
        End Property
        Public ReadOnly Property PlotArea As PlotArea Implements Chart.PlotArea
            Get
                Return m_Plot
            End Get
        End Property
        ''' <summary>The title; like Excel, only there while HasTitle is set.</summary>
        Public ReadOnly Property ChartTitle As ChartTitle Implements Chart.ChartTitle
            Get
                If Not HasTitle Then Throw New COMException("Unable to get the ChartTitle property of the Chart class", &H800A03EC)
                Return m_Title
            End Get
        End Property
        Public ReadOnly Property Legend As Legend Implements Chart.Legend
            Get
                If Not HasLegend Then Throw New COMException("Unable to get the Legend property of the Chart class", &H800A03EC)
                Return m_Legend
            End Get
        End Property
        Public ReadOnly Property Shapes As Shapes Implements Chart.Shapes
            Get
                Return New ShapesCollection(Owner.Sheet, ShapeList)
            End Get
        End Property
        Public Property ChartType As XlChartType = XlChartType.xlColumnClustered Implements Chart.ChartType
        Public Property HasLegend As Boolean = True Implements Chart.HasLegend
        Public Property HasTitle As Boolean Implements Chart.HasTitle
        Private Function FindAxis(type As Integer, group As XlAxisGroup) As ChartPart
            Return PrimaryAxesAdded().FirstOrDefault(Function(a) CInt(a.Type) = type AndAlso a.AxisGroup = group)
        End Function
        ''' <summary>The axes, with the primary category and value axes a new chart has.</summary>
        Private Function PrimaryAxesAdded() As List(Of ChartPart)
            If AxisList.Count = 0 Then
                AxisList.Add(New ChartPart(Me, "Axis") With {.Type = CInt(XlAxisType.xlCategory)})
                AxisList.Add(New ChartPart(Me, "Axis") With {.Type = CInt(XlAxisType.xlValue)})
            End If
            Return AxisList
        End Function
        Public Property HasAxis(Optional Index1 As Object = Nothing, Optional Index2 As Object = Nothing) As Object Implements Chart.HasAxis
            Get
                Return FindAxis(CInt(Index1), If(RefParser.Given(Index2), CType(CInt(Index2), XlAxisGroup), XlAxisGroup.xlPrimary)) IsNot Nothing
            End Get
            Set(value As Object)
                Dim group = If(RefParser.Given(Index2), CType(CInt(Index2), XlAxisGroup), XlAxisGroup.xlPrimary)
                Dim axis = FindAxis(CInt(Index1), group)
                If CBool(value) AndAlso axis Is Nothing Then AxisList.Add(New ChartPart(Me, "Axis") With {.Type = CInt(Index1), .AxisGroup = group})
                If Not CBool(value) AndAlso axis IsNot Nothing Then AxisList.Remove(axis)
            End Set
        End Property
        ''' <summary>An axis by type and group (a new chart has primary category and value axes); all axes when no type is given.</summary>
        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Object Implements Chart.Axes
            If Not RefParser.Given(Type) Then Return New PartList(PrimaryAxesAdded().ToList())
            Dim axis = FindAxis(CInt(Type), AxisGroup)
            If axis Is Nothing Then Throw New COMException("Unable to get the Axes property of the Chart class", &H800A03EC)
            Return axis
        End Function
        Public Function ChartGroups(Optional Index As Object = Nothing) As Object Implements Chart.ChartGroups
            If GroupList.Count = 0 Then GroupList.Add(New ChartPart(Me, "ChartGroup"))
            Dim list = New PartList(GroupList)
            Return If(RefParser.Given(Index), list.Item(Index), CObj(list))
        End Function
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object Implements Chart.SeriesCollection
            Return If(RefParser.Given(Index), CObj(Item(Index)), Me)
        End Function
        ''' <summary>
        ''' This stub drops the old series and plots by columns unless PlotBy says otherwise, and it
        ''' treats no row or column as labels. Excel picks the orientation from the range's shape
        ''' and takes any headers it finds as series names and categories.
        ''' </summary>
        Public Sub SetSourceData(Source As Range, Optional PlotBy As Object = Nothing) Implements Chart.SetSourceData
            SeriesList.Clear()
            Add(Source, If(RefParser.Given(PlotBy), CType(CInt(PlotBy), XlRowCol), XlRowCol.xlColumns))
        End Sub
        Public Sub Activate() Implements Chart.Activate
            Owner.Sheet.Activate()
            Owner.Sheet.Book.App.ActiveChartValue = Me
        End Sub
        ''' <summary>
        ''' Refresh draws nothing in this stub and only clears the workbook's Saved flag. In Excel
        ''' it redraws the chart at once.
        ''' </summary>
        Public Sub Refresh() Implements Chart.Refresh
            Owner.Sheet.Book.Saved = False
        End Sub

        Public ReadOnly Property Count As Integer Implements SeriesCollection.Count
            Get
                Return SeriesList.Count
            End Get
        End Property
        Public Function Item(Index As Object) As Series Implements SeriesCollection.Item
            Dim s = If(TypeOf Index Is String, SeriesList.FirstOrDefault(Function(x) x.Name = CStr(Index)), SeriesList.ElementAtOrDefault(CInt(Index) - 1))
            If s Is Nothing Then Throw New COMException("Invalid parameter", &H800A03EC)
            Return s
        End Function
        Public Function NewSeries() As Series Implements SeriesCollection.NewSeries
            Dim s = New ChartPart(Me, "Series") With {.Name = "Series" & (SeriesList.Count + 1), .ChartType = ChartType}
            SeriesList.Add(s)
            Return s
        End Function
        ''' <summary>One series per column (or row) of the source; a first row/column of labels names the series or categories.</summary>
        Public Function Add(Source As Object, Optional Rowcol As XlRowCol = XlRowCol.xlColumns, Optional SeriesLabels As Object = Nothing, Optional CategoryLabels As Object = Nothing, Optional Replace As Object = Nothing) As Series Implements SeriesCollection.Add
            Dim r = If(TypeOf Source Is RangeClass, DirectCast(Source, RangeClass), RefParser.TryRange(Owner.Sheet.Book.App, Owner.Sheet, CStr(Source), Owner.Sheet.Book))
            If r Is Nothing Then Throw New COMException("Unable to get the Add property of the SeriesCollection class", &H800A03EC)
            Dim a = r.First
            Dim byCols = Rowcol <> XlRowCol.xlRows
            ' An omitted SeriesLabels or CategoryLabels counts as False in this stub. Excel
            ' instead looks at the first row and column of the source to decide whether they hold
            ' labels.
            Dim labels = RefParser.Given(SeriesLabels) AndAlso CBool(SeriesLabels), cats = RefParser.Given(CategoryLabels) AndAlso CBool(CategoryLabels)
            Dim first = If(byCols, a.C1, a.R1) + If(cats, 1, 0), last = If(byCols, a.C2, a.R2)
            Dim added As ChartPart = Nothing
            For i = first To last
                Dim s = DirectCast(NewSeries(), ChartPart)
                Dim start = If(byCols, a.R1, a.C1) + If(labels, 1, 0), finish = If(byCols, a.R2, a.C2)
                s.Values = New RangeClass(r.Sheet, If(byCols, New Rect(start, i, finish, i), New Rect(i, start, i, finish)))
                If labels Then s.Name = CStr(New RangeClass(r.Sheet, If(byCols, New Rect(a.R1, i, a.R1, i), New Rect(i, a.C1, i, a.C1))).Text)
                If cats Then s.XValues = New RangeClass(r.Sheet, If(byCols, New Rect(start, a.C1, finish, a.C1), New Rect(a.R1, start, a.R1, finish)))
                added = s
            Next
            Return added
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return SeriesList.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A chart shape seen as a ChartObject.</summary>
    Public Class ChartObjectClass
        Implements ChartObject
        Private ReadOnly m_Shape As ShapeClass
        Friend Sub New(shape As ShapeClass)
            m_Shape = shape
        End Sub
        Public ReadOnly Property Parent As Object Implements ChartObject.Parent
            Get
                Return m_Shape.Sheet
            End Get
        End Property
        Public ReadOnly Property Chart As Chart Implements ChartObject.Chart
            Get
                Return m_Shape.ChartValue
            End Get
        End Property
        Public Property Placement As Object Implements ChartObject.Placement
            Get
                Return m_Shape.Placement
            End Get
            Set(value As Object)
                m_Shape.Placement = CType(CInt(value), XlPlacement)
            End Set
        End Property
        Public Property Name As String Implements ChartObject.Name
            Get
                Return m_Shape.Name
            End Get
            Set(value As String)
                m_Shape.Name = value
            End Set
        End Property
        Public Function Activate() As Object Implements ChartObject.Activate
            m_Shape.ChartValue.Activate()
            Return True
        End Function
        ''' <summary>Cuts the chart to the clipboard: it leaves the sheet and can be pasted back by the host.</summary>
        Public Function Cut() As Object Implements ChartObject.Cut
            m_Shape.Sheet.Book.App.ClipboardShape = m_Shape
            m_Shape.Delete()
            Return True
        End Function
    End Class

    Public Class ChartObjectsCollection
        Implements ChartObjects
        Private ReadOnly m_Sheet As WorksheetClass
        Friend Sub New(sheet As WorksheetClass)
            m_Sheet = sheet
        End Sub
        Private ReadOnly Property List As List(Of ChartObjectClass)
            Get
                Return m_Sheet.ShapeList.Where(Function(s) s.Kind = ShapeKind.Chart).Select(Function(s) New ChartObjectClass(s)).ToList()
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements ChartObjects.Count
            Get
                Return List.Count
            End Get
        End Property
        Public Function Item(Index As Object) As Object Implements ChartObjects.Item
            Dim l = List
            Dim found = If(TypeOf Index Is String, l.FirstOrDefault(Function(c) String.Equals(c.Name, CStr(Index), StringComparison.OrdinalIgnoreCase)), l.ElementAtOrDefault(CInt(Index) - 1))
            If found Is Nothing Then Throw New COMException("Unable to get the ChartObjects property of the Worksheet class", &H800A03EC)
            Return found
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class
End Namespace
