' A tornado graph that can show several tornado curves side by side. Each graph calculation
' rebuilds a position map, which holds one integer array per curve index. Each bar gets a negative
' slot, and 0 marks a bar that is not drawn. Curves turn slots into plot positions through
' BarPosition and BarPositionRange, and IdentifyPosition maps a slot back to a curve and bar. With
' more than one data-sourced curve, bars interleave and are shifted by a small fractional offset
' per curve. The graph also sets up its axes, legend, baseline marker, a persisted bar-value
' display flag and context-menu commands.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Galvator.DT.CoreUI

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class TornadoMultiGraph
    Inherits TornadoBaseGraph

#Region " Construction "

    Private Const MAGIC_NUMBER As Integer = &H5F9752E1

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As Core.ProductContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub
    ''' <summary>
    ''' Only normal usage is supported.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Normal : Return True
            Case Else : Return False
        End Select
    End Function
    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property
    Friend Overrides Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter
        Return New GraphNumberFormatter(New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_MappedValues"), False), Nothing, New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Coefficients"), False), New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Dates"), True), gr)
    End Function
    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.XAxis, True, False, gr)
            Case AxisPosition.YAxis
                Return New TornadoYAxis(Me, AxisType.Domain, AxisPosition.YAxis, gr)
            Case Else
                Return Nothing
        End Select
    End Function
    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Return New CurveCollection(Me, 10, False, gr)
    End Function
    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return Nothing
    End Function
    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Return New TornadoLegend(Me, gr)
    End Function
    Friend Overrides Function CreateMarkers(ByVal gr As GraphReader) As MarkerCollection
        ' The marker collection is seeded with a baseline marker definition for this graph.
        Return New MarkerCollection(Me, gr) From {
            New TornadoBaselineMarkerDefinition(Me)
            }
    End Function

#End Region

#Region " Graph Protocol "

    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return Graphing.GraphType.TornadoMultiGraph
        End Get
    End Property
    Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            Return p_CurveType = Graphing.CurveType.TornadoMultiCurve
        End Get
    End Property
    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        InitializeStandardProperties(Nothing)
    End Sub
    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        ' Defaults to True. It is overwritten only when the stream has the derived-properties
        ' offset, so older streams keep the default.
        m_DisplayBarValues = True

        If gr IsNot Nothing AndAlso gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then
            m_DisplayBarValues = gr.ReadBoolean
        End If
    End Sub
    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)

        ' Records where the derived properties start, so InitializeStandardProperties can seek
        ' straight to them.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        gw.Write(m_DisplayBarValues)
    End Sub
    Private m_DisplayBarValues As Boolean

    Public Property DisplayBarValues As Boolean
        Set(ByVal value As Boolean)
            If value <> m_DisplayBarValues Then
                m_DisplayBarValues = value
                ' Showing or hiding bar values changes layout, not calculation.
                AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
        Get
            Return m_DisplayBarValues
        End Get
    End Property
    Friend Overrides Sub ConstructOptionsDialog(ByVal p_Dialog As Dialog.OptionsDialog)
        MyBase.ConstructOptionsDialog(p_Dialog)
    End Sub
    Friend Overrides Sub ConstructOptionsDialogMarkersTab(ByVal theDialog As Dialog.OptionsDialog)
        Dim ShowMarkersTab As Boolean = False
        ' The markers tab appears only when at least one curve has a two-sided tornado data
        ' source.
        For Each tornadoMulti As TornadoMultiCurve In Curves
            If tornadoMulti IsNot Nothing AndAlso tornadoMulti.TornadoDataSource IsNot Nothing AndAlso tornadoMulti.TornadoDataSource.OneSidedTornado = False Then
                ShowMarkersTab = True
            End If
        Next
        If ShowMarkersTab Then MyBase.ConstructOptionsDialogMarkersTab(theDialog)
    End Sub
    Protected Overrides Sub ConstructContextMenu_TopSection(ByVal parentMenu As ContextMenuItem, ByVal p_SpecificContextRegion As Layout.LayoutRegion)
        MyBase.ConstructContextMenu_TopSection(parentMenu, p_SpecificContextRegion)

        ' The restore command is offered only with exactly one data-sourced curve, because
        ' suppression is applied only in the single-curve map.
        If HasSuppressedBars() AndAlso Curves.CountWithDataSource = 1 Then
            parentMenu.AddMenuItem(Me, "RestoreTornadoBars", AddressOf Command_RestoreTornadoBars)
        End If
    End Sub
    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
        parentMenu.AddMenuItem(Me, "Display_BarValues", AddressOf Command_Display_BarValues, m_DisplayBarValues)
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub
    Private Sub Command_RestoreTornadoBars(ByVal sourceMenuItem As ContextMenuItem)
        RestoreAllTornadoBars()
    End Sub
    Private Sub Command_Display_BarValues(ByVal sourceMenuItem As ContextMenuItem)
        ' Inverts the menu item's checked state, which reflects the current value.
        DisplayBarValues = Not sourceMenuItem.Checked
    End Sub

#End Region

#Region " Bar Positions "

    Friend Function BarIntegerPosition(ByVal p_CurveIndex As Integer, ByVal p_BarIndex As Integer) As Integer
        If m_PositionMap Is Nothing Then
            ' Nothing converts to Integer 0 here, which is the same "not drawn" marker used in the
            ' map.
            Return Nothing
        ElseIf (p_CurveIndex < 0) Or (p_CurveIndex >= m_PositionMap.Count) Then
            Return Nothing
        Else
            ' The bar index is not range-checked, so it must lie within that curve's array.
            Return m_PositionMap(p_CurveIndex)(p_BarIndex)
        End If
    End Function
    Friend Function BarPositionRange(ByVal p_CurveIndex As Integer) As Tuple(Of Integer, Integer)
        If (m_PositionMap Is Nothing) OrElse (p_CurveIndex < 0) Or (p_CurveIndex >= m_PositionMap.Count) Then
            Return New Tuple(Of Integer, Integer)(0, 0)
        Else
            Dim barPositionMax As Integer = m_PositionMap(p_CurveIndex).Length - 1
            ' Positions of 0 are skipped. If every bar is 0, the sentinels fall back to (0, 0).
            ' For example, the map [-1, 0, -2] gives (-2, -1).
            Dim minPosition As Integer = Integer.MaxValue
            Dim maxPosition As Integer = Integer.MinValue
            For currentBar = 0 To barPositionMax
                Dim currentBarPosition As Integer = m_PositionMap(p_CurveIndex)(currentBar)
                If currentBarPosition <> 0 Then ' 0 is used to indicate that the bar will not be drawn.
                    If currentBarPosition < minPosition Then minPosition = currentBarPosition
                    If currentBarPosition > maxPosition Then maxPosition = currentBarPosition
                End If
            Next
            If minPosition = Integer.MaxValue Then minPosition = 0
            If maxPosition = Integer.MinValue Then maxPosition = 0
            Return New Tuple(Of Integer, Integer)(minPosition, maxPosition)
        End If
    End Function
    Friend Function BarPosition(ByVal p_CurveIndex As Integer, ByVal p_BarIndex As Integer) As Double
        ' Gets 0 for a missing curve entry as well as for a hidden bar, and both come back as NaN.
        Dim integerPosition As Double = BarIntegerPosition(p_CurveIndex, p_BarIndex)
        If integerPosition = 0 Then Return Double.NaN ' 0 is used to indicate that the bar will not be drawn.

        ' Counts every curve that has a data source, and separately those that come before this
        ' curve, to pick its offset slot.
        Dim dataSourcedCurveCount As Integer = 0
        Dim CurveDSCount As Integer = 0

        With Curves
            For iCurve As Integer = 0 To .Count - 1
                If .Item(iCurve).DataSource IsNot Nothing Then
                    dataSourcedCurveCount += 1
                    If iCurve < p_CurveIndex Then CurveDSCount += 1
                End If
            Next iCurve
        End With

        If dataSourcedCurveCount > 1 Then

            ' Provide some spacing between the curves.
            Const BAR_WIDTH As Double = 0.4
            Const EMPTY_SPACE = (1 - 2 * BAR_WIDTH)

            ' With BAR_WIDTH 0.4 the empty space is 0.2. For 2 curves the total spread is
            ' 0.25*0.2*1*2.0 = 0.1, giving offsets of -0.05 and +0.05. For 3 curves it is 0.1875,
            ' giving -0.09375, 0 and +0.09375.
            Dim totalDataSourceCurveDistance As Double = 0.25 * EMPTY_SPACE * (dataSourcedCurveCount - 1) * (2.25 - 0.125 * dataSourcedCurveCount)
            ' Spreads the curves evenly from minus half to plus half the total spread, in the
            ' order of their curve index.
            Dim curveStartingPosition As Double = (-totalDataSourceCurveDistance / 2) + totalDataSourceCurveDistance * CurveDSCount / (dataSourcedCurveCount - 1)

            integerPosition += curveStartingPosition

        End If

        Return integerPosition

    End Function
    Friend Function IdentifyPosition(ByVal p_Position As Integer, ByRef p_CurveIndex As Integer, ByRef p_BarIndex As Integer) As Boolean
        ' If found, returns True and sets the CurveIndex and BarIndex. Otherwise, returns False and CurveIndex and BarIndex are -1.

        p_CurveIndex = -1
        p_BarIndex = -1

        ' Slots are always negative, so 0 and positive values are rejected without a search.
        If p_Position >= 0 Then Return False
        For iCurve As Integer = 0 To m_PositionMap.Count - 1
            Dim thisCurvePosition As Integer() = m_PositionMap(iCurve)
            For iBar As Integer = 0 To thisCurvePosition.Length - 1
                If thisCurvePosition(iBar) = p_Position Then
                    p_CurveIndex = iCurve
                    p_BarIndex = iBar
                    Return True
                End If
            Next iBar
        Next iCurve
        Return False
    End Function

#End Region

#Region " Graph Calculation "

    ''' <summary>
    ''' The list index matches the curve index, so each curve finds its own array.
    ''' </summary>
    Private m_PositionMap As New List(Of Integer())
    Private Sub ConstructPositionMap()
        m_PositionMap.Clear()

        ' Left empty when no curve has a data source, so every position lookup then returns NaN.
        Select Case Curves.CountWithDataSource
            Case 0
                Return
            Case 1
                ConstructPositionMap_SingleCurve()
            Case Else
                ConstructPositionMap_MultipleCurves()
        End Select
    End Sub
    Private Sub ConstructPositionMap_SingleCurve()
        ' When there is only one DS curve, the position map for the DS
        '   curve is the same as the Barnames list.

        Dim dsCurveIndex As Integer = 0
        ' Finds the first curve that has a data source. The search stops at the last curve, which
        ' is reached only when the earlier curves all lack one.
        While dsCurveIndex < Curves.Count - 1 AndAlso Curves.Item(dsCurveIndex).DataSource Is Nothing
            dsCurveIndex += 1
        End While

        Dim theDataSource As TornadoDataSource = CType(Curves.Item(dsCurveIndex), TornadoMultiCurve).TornadoDataSource
        If theDataSource Is Nothing Then Return

        Dim numBars As Integer = theDataSource.NumBars
        If numBars <= 0 Then Return
        Dim myBarNames As String() = theDataSource.BarNames

        Dim dsCurveMap(numBars - 1) As Integer
        Dim barCount As Integer = 0

        ' Kept bars get -1, -2, ... in order, and suppressed bars get 0. For bars A, B, C with B
        ' suppressed, the map is [-1, 0, -2].
        For iBar As Integer = 0 To numBars - 1
            If Not BarIsSuppressed(myBarNames(iBar)) Then
                barCount -= 1
                dsCurveMap(iBar) = barCount
            Else
                dsCurveMap(iBar) = 0
            End If
        Next iBar

        ' Curves before the sourced one get an empty array, so list indexes stay aligned with
        ' curve indexes.
        For iCurve As Integer = 0 To dsCurveIndex - 1
            m_PositionMap.Add(New Integer() {})
        Next iCurve
        ' No entries are added after the sourced curve, so later curves fall outside the list and
        ' get 0 from BarIntegerPosition.
        m_PositionMap.Add(dsCurveMap)
    End Sub
    Private Sub ConstructPositionMap_MultipleCurves()

        Dim dataSourcedCurveCount As Integer = 0

        ' Every curve gets an array, empty when it has no data source, so list indexes stay
        ' aligned. Suppression is not applied in this mode.
        For Each tornadMultiCurve As TornadoMultiCurve In Curves
            Dim theDataSource As TornadoDataSource = tornadMultiCurve.TornadoDataSource
            Dim numBars As Integer = If(theDataSource Is Nothing, 0, theDataSource.NumBars)

            Dim dsCurveMap(numBars - 1) As Integer
            m_PositionMap.Add(dsCurveMap)

            If numBars > 0 Then dataSourcedCurveCount += 1
        Next tornadMultiCurve

        Dim counter As Integer = 0
        For iCurve As Integer = 0 To m_PositionMap.Count - 1
            If m_PositionMap.Item(iCurve).Length > 0 Then
                counter -= 1
                For iBar As Integer = 0 To m_PositionMap.Item(iCurve).Length - 1
                    ' Bars of different curves interleave. For two curves with 3 bars each, curve
                    ' 0 gets -1, -3, -5 and curve 1 gets -2, -4, -6.
                    m_PositionMap.Item(iCurve)(iBar) = counter - dataSourcedCurveCount * iBar
                Next iBar

            End If
        Next iCurve

    End Sub
    Protected Overrides Sub CalculateGraph_DerivedClass()
        ' The map is rebuilt on every graph calculation, so suppression and data-source changes
        ' take effect here.
        ConstructPositionMap()
    End Sub

#End Region

End Class
