' Defines three tornado-chart pieces: a layout region that offers a context menu command to hide
' one named bar, a marker definition that places one baseline marker per tornado curve, and a bar
' definition that holds a bar's limits and builds its end labels. The marker's Precalculate sets
' m_VerticalDrawing, and ConstructDisplayItems reads it to orient label text, so Precalculate has
' to run first for the orientation to reflect the current curves. The bar labels either show the
' formatted limit plus an optional extra label, or, when the extra label starts with a tab, that
' label alone.
Imports System
Imports System.Collections.Generic
Imports Galvator.DT.Graphing.Layout

Public Class TornadoBarLayoutRegion : Inherits LayoutRegion

    ''' <summary>
    ''' Kept as TornadoBaseGraph so the hide command can call SuppressTornadoBar, and cast to Graph
    ''' when the menu item is built.
    ''' </summary>
    Private m_Graph As TornadoBaseGraph
    Private m_BarName As String

    'Allow the user to suppress the bar.
    Public Sub New(ByVal p_Graph As TornadoBaseGraph, ByVal p_BarName As String)

        m_Graph = p_Graph
        m_BarName = p_BarName

    End Sub

    ''' <summary>
    ''' The hide item appears only when exactly one curve has a data source, and this region is
    ''' passed as the item's associated object; the base menu items are added in every case.
    ''' </summary>
    Friend Overrides Sub OnDisplayContextMenu(ByVal ea As DisplayContextMenuEventArgs)

        'Do not allow removal of bars if there are more than one curve represented in the tornado.
        If m_Graph.Curves.CountWithDataSource = 1 Then ea.Menu.AddMenuItem(CType(m_Graph, Graph), "HideTornadoBar", New ContextMenuCommand(AddressOf Command_RemoveBar), False, True, Me)

        MyBase.OnDisplayContextMenu(ea)

    End Sub
    ''' <summary>
    ''' Hides the bar by the name given to the constructor, so that name must match what
    ''' SuppressTornadoBar expects.
    ''' </summary>
    Private Sub Command_RemoveBar(ByVal sourceMenuItem As ContextMenuItem)

        m_Graph.SuppressTornadoBar(m_BarName)

    End Sub

End Class

Public Class TornadoBaselineMarkerDefinition : Inherits MarkerDefinition

    ''' <summary>
    ''' True when more than one curve has a baseline; for example, two curves with baselines 5 and 8
    ''' give vertical labels, while a single curve gives horizontal ones.
    ''' </summary>
    Private m_VerticalDrawing As Boolean

    Friend Sub New(ByVal p_Graph As Graph)

        MyBase.New(p_Graph, "TornadoBaseline", True)

    End Sub

    Public Overrides ReadOnly Property DialogDisplayText() As String
        Get
            Return Me.Graph.GetString("Marker_TornadoBaseline_DialogDisplayString")
        End Get
    End Property

    ''' <summary>
    ''' The marker is listed in the dialog as soon as one curve yields a non-NaN baseline.
    ''' </summary>
    Friend Overrides ReadOnly Property VisibleInDialog() As Boolean
        Get
            For Each curve As GraphCurve In Me.Graph.Curves
                'If any of the curves in the graph have a baseline value defined...
                If Not Double.IsNaN(GetBaselineValue(curve)) Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' NaN serves as the "no baseline" result for a null curve, a missing tornado data source, a
    ''' one-sided tornado, or any curve type other than the two tornado types.
    ''' </summary>
    Private Function GetBaselineValue(ByVal p_Curve As GraphCurve) As Double

        If p_Curve Is Nothing Then Return Double.NaN

        Select Case p_Curve.CurveType
            Case Graphing.CurveType.TornadoCurve

                Dim singleCurve As TornadoCurve = CType(p_Curve, TornadoCurve)

                If singleCurve.TornadoDataSource Is Nothing Then Return Double.NaN
                If singleCurve.TornadoDataSource.OneSidedTornado Then Return Double.NaN

                Return singleCurve.BaselineValue

            Case Graphing.CurveType.TornadoMultiCurve

                Dim multiCurve As TornadoMultiCurve = CType(p_Curve, TornadoMultiCurve)

                If multiCurve.TornadoDataSource Is Nothing Then Return Double.NaN
                If multiCurve.TornadoDataSource.OneSidedTornado Then Return Double.NaN

                Return multiCurve.BaselineValue

        End Select

        Return Double.NaN

    End Function

    ''' <summary>
    ''' Walks every curve and keeps the smallest and largest baselines; for example, baselines 3, 7
    ''' and 5 give an axis request of 3 to 7, and three baselines switch labels to vertical.
    ''' </summary>
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest

        Dim minBaseline As Double = Double.PositiveInfinity
        Dim maxBaseline As Double = Double.NegativeInfinity
        Dim numBaselines As Integer = 0

        For Each curve As GraphCurve In Me.Graph.Curves

            If Not (curve Is Nothing) Then

                'Don't neccessarily need to check if tornado is nothing or if it's a one-sided tornado
                'since we're calculating the current marker for each curve individually...
                Dim baselineValue As Double = GetBaselineValue(curve)

                If Not Double.IsNaN(baselineValue) Then

                    numBaselines += 1
                    If baselineValue < minBaseline Then minBaseline = baselineValue
                    If baselineValue > maxBaseline Then maxBaseline = baselineValue

                End If

            End If

        Next

        ' With no baselines, min stays +Infinity, so no axis request is made and m_VerticalDrawing
        ' keeps whatever the previous run set; an infinite baseline value also ends here.
        If Double.IsInfinity(minBaseline) Or Double.IsInfinity(maxBaseline) Then Return Nothing

        m_VerticalDrawing = numBaselines > 1

        'Always force the marker onto the graph.
        Return New AxisRequest(minBaseline, maxBaseline, True, True)

    End Function
    ''' <summary>
    ''' Adds one x-axis marker per tornado curve that has a baseline, with its orientation taken
    ''' from the last Precalculate.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer)

        For Each curve As GraphCurve In Me.Graph.Curves

            ' TryCast skips curves that are not tornado curves, and GetBaselineValue then applies
            ' the remaining checks.
            Dim baseCurve As TornadoBaseCurve = TryCast(curve, TornadoBaseCurve)

            If Not (baseCurve Is Nothing) Then

                'Don't neccessarily need to check if tornado is nothing or if it's a one-sided tornado
                'since we're calculating the current marker for each curve individually...
                Dim baselineValue As Double = GetBaselineValue(curve)

                If Not Double.IsNaN(baselineValue) Then
                    ' The label is scaled by the curve's own data source RangeScaleX, so curves
                    ' with different scales format their baselines differently.
                    p_DisplayItems.Add(New XAxisMarkerDisplayItem(Graph, curve, baselineValue, LabelText(baselineValue, curve.DataSource.RangeScaleX), IIf(m_VerticalDrawing, TextOrientation.VerticalUp, TextOrientation.Horizontal)))
                End If

            End If

        Next

    End Sub
    ''' <summary>
    ''' Formats the x value as a date when the x axis uses date scaling and as a dimensioned number
    ''' otherwise, then inserts it into the localized label template.
    ''' </summary>
    Private ReadOnly Property LabelText(ByVal xValue As Double, ByVal p_RangeScale As Double) As String

        Get

            Dim xText As String

            If Me.Graph.XAxis.DateScaling Then
                xText = Me.Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(xValue, p_RangeScale, "")
            Else
                xText = Me.Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(xValue, p_RangeScale, "")
            End If

            Return Me.Graph.GetString("Marker_TornadoBaseline_GraphLabelText", xText)

        End Get

    End Property

End Class

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class TornadoBarDefinition

    'Produced as a structure for use in the tornado chart
    Private m_Name As String
    ''' <summary>
    ''' The constructor keeps LowerLimit no greater than UpperLimit; equal limits are accepted.
    ''' </summary>
    Private m_LowerLimit As Double
    Private m_UpperLimit As Double
    Private m_LowerAdditionalLabel As String
    Private m_UpperAdditionalLabel As String
    Private m_ShadingStyle As TornadoBarShadingStyle

    Public Sub New(ByVal p_Name As String, ByVal p_LowerLimit As Double, ByVal p_UpperLimit As Double, ByVal p_LowerAdditionalLabel As String, ByVal p_UpperAdditionalLabel As String, Optional ByVal p_ShadingStyle As TornadoBarShadingStyle = TornadoBarShadingStyle.None)

        If p_LowerLimit > p_UpperLimit Then Throw New ArgumentException("LowerLimit must be less than UpperLimit")

        m_Name = Trim(p_Name)
        m_LowerLimit = p_LowerLimit
        m_UpperLimit = p_UpperLimit

        m_LowerAdditionalLabel = p_LowerAdditionalLabel
        ' Nothing is turned into an empty string so the label properties can call StartsWith and
        ' Length without null checks.
        If m_LowerAdditionalLabel Is Nothing Then m_LowerAdditionalLabel = ""
        m_UpperAdditionalLabel = p_UpperAdditionalLabel
        If m_UpperAdditionalLabel Is Nothing Then m_UpperAdditionalLabel = ""

        m_ShadingStyle = p_ShadingStyle

    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property LowerLimit() As Double
        Get
            Return m_LowerLimit
        End Get
    End Property

    Public ReadOnly Property UpperLimit() As Double
        Get
            Return m_UpperLimit
        End Get
    End Property

    ''' <summary>
    ''' As the default property, indexing a bar with a graph and a flag returns this lower label. A
    ''' tab-prefixed extra label such as vbTab &amp; "Low" returns just "Low"; a lone tab is not a
    ''' replacement and is appended after the number instead.
    ''' </summary>
    Friend Default ReadOnly Property LowerBarLabel(ByVal p_GraphContext As Graph, ByVal p_IsCoefficient As Boolean) As String
        Get
            If m_LowerAdditionalLabel.StartsWith(vbTab) And m_LowerAdditionalLabel.Length > 1 Then

                Return m_LowerAdditionalLabel.Substring(1)

            Else

                Dim tmp As String

                If Not p_IsCoefficient Then

                    If p_GraphContext.XAxis.DateScaling Then
                        ' Date formatting uses the bar width as its range scale, while the
                        ' dimensioned case uses the limit's own magnitude.
                        tmp = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(Me.LowerLimit, Me.UpperLimit - Me.LowerLimit, "")
                    Else
                        tmp = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(Me.LowerLimit, Math.Abs(Me.LowerLimit), "")
                    End If

                Else

                    ' Coefficient bars always print two decimals, whatever the axis scaling.
                    tmp = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue(Me.LowerLimit, -1, "F2")

                End If

                ' The lower label puts the extra text after the number, for example "12.50 min",
                ' while the upper label puts it before, for example "max 20.00".
                If m_LowerAdditionalLabel <> "" Then tmp += " " + m_LowerAdditionalLabel
                Return tmp

            End If

        End Get

    End Property

    Friend ReadOnly Property UpperBarLabel(ByVal p_GraphContext As Graph, ByVal p_IsCoefficient As Boolean) As String
        Get

            ' Same rule as the lower label: a tab prefix followed by more text replaces the
            ' formatted number completely.
            If m_UpperAdditionalLabel.StartsWith(vbTab) And m_UpperAdditionalLabel.Length > 1 Then

                Return m_UpperAdditionalLabel.Substring(1)

            Else

                Dim tmp As String

                If Not p_IsCoefficient Then

                    If p_GraphContext.XAxis.DateScaling Then
                        tmp = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(Me.UpperLimit, Me.UpperLimit - Me.LowerLimit, "")
                    Else
                        tmp = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(Me.UpperLimit, Math.Abs(Me.UpperLimit), "")
                    End If

                Else

                    tmp = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue(Me.UpperLimit, -1, "F2")

                End If

                If m_UpperAdditionalLabel <> "" Then tmp = m_UpperAdditionalLabel + " " + tmp
                Return tmp

            End If

        End Get

    End Property

    ''' <summary>
    ''' None unless the constructor's optional shading argument is given.
    ''' </summary>
    Public ReadOnly Property ShadingStyle() As TornadoBarShadingStyle
        Get
            Return m_ShadingStyle
        End Get
    End Property

    ''' <summary>
    ''' HitTestTag is used when defining hit regions encompassing this tornado bar.  This property
    ''' is not reserved for library code, so clients can use this property at will.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property HitTestTag() As Object

End Class
