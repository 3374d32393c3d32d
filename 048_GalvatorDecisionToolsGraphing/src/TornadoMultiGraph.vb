' Implements a tornado graph that draws several curves against one value axis and gives each bar
' an integer slot on a domain Y axis. Each graph calculation calls CalculateGraph_DerivedClass,
' which rebuilds the position map. The map holds one array of negative integer slots per curve,
' and zero means a bar has no slot. BarPosition turns a slot into a fractional position that is
' shifted per curve. IdentifyPosition maps a slot back to its curve and bar, which TornadoYAxis
' uses to label ticks. The single graph-specific setting, whether bar values are shown, is
' serialized right after the base graph's standard properties.
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Dialog

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class TornadoMultiGraph
    Inherits TornadoBaseGraph

#Region "Member Variables"
    Const MAGIC_NUMBER As Integer = 1603752673

    ''' <summary>
    ''' Defaults to True and is stored as a single Boolean at the DerivedGraphStandardProperties
    ''' offset.
    ''' </summary>
    Private m_DisplayBarValues As Boolean
    ''' <summary>
    ''' Indexed first by curve index, then by bar index. Each entry is a negative slot, or zero when
    ''' the bar has no slot. ConstructPositionMap rebuilds it in full on every calculation.
    ''' </summary>
    Private m_PositionMap As New List(Of Integer())
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

#End Region

#Region "Properties and Methods to Support Graph Base Class"
    ''' <summary>
    ''' Only the Unspecified usage is accepted. Every other GraphUsage value is rejected.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Unspecified
                Return True
            Case Else
                Return False
        End Select
    End Function

    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    Friend Overrides Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter
        Dim f_MappedFormat As New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_MappedValues"), False)
        Dim f_ScaleFactorFormat As NumberFormat = Nothing
        Dim f_CoefficientFormat As New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Coefficients"), False)
        Dim f_DomainFormat As New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Dates"), True)

        Return New GraphNumberFormatter(f_MappedFormat, f_ScaleFactorFormat, _
                                        f_CoefficientFormat, f_DomainFormat, gr)
    End Function

    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                ' X is the numeric range axis for bar values. Y is the domain axis whose integer
                ' ticks line up with the slots in m_PositionMap.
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
        ' This graph type has no delimiters.
        Return Nothing
    End Function

    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Return New StandardLegend(Me, Nothing, Nothing, gr)
    End Function

    Friend Overrides Function CreateMarkers(ByVal gr As GraphReader) As MarkerCollection
        Dim f_MarkerDefinitions As New MarkerCollection(Me, gr)
        ' The baseline marker definition is the only marker registered.
        f_MarkerDefinitions.Add(New TornadoBaselineMarkerDefinition(Me))
        Return f_MarkerDefinitions
    End Function

    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return Graphing.GraphType.TornadoMultiGraph
        End Get
    End Property

    Default Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            ' Only TornadoMultiCurve curves are accepted.
            Return p_CurveType = CurveType.TornadoMultiCurve
        End Get
    End Property

    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing resets m_DisplayBarValues to its default and skips all stream reading.
        InitializeStandardProperties(Nothing)
    End Sub

    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        ' we don't set initial values here so they can be set and serialized on the base graph

        ' initialize graph-specific properties (we always set these values to their defaults
        ' even if we can't read in stored values)
        m_DisplayBarValues = True

        ' With no reader, the default set above is kept.
        If (gr Is Nothing) Then
            Exit Sub
        End If

        ' If the stream has no derived-properties section, the default is also kept rather than
        ' reading from the wrong place.
        If (Not gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties)) Then
            Exit Sub
        End If

        ' The read order must match SerializeStandardProperties: exactly one Boolean at the
        ' recorded offset.
        m_DisplayBarValues = gr.ReadBoolean
    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)

        ' Recording the offset before writing is what lets InitializeStandardProperties seek
        ' straight to this value.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)

        ' always write the graph-specific properties 
        gw.Write(m_DisplayBarValues)
    End Sub


#End Region

#Region "Properties affecting Appearance"
    Public Property DisplayBarValues() As Boolean
        Get
            Return m_DisplayBarValues
        End Get
        Set(ByVal p_DisplayBarValues As Boolean)
            ' Only a real change adds layout dirt, so setting the same value again causes no
            ' relayout.
            If (p_DisplayBarValues <> m_DisplayBarValues) Then
                m_DisplayBarValues = p_DisplayBarValues
                AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
#End Region


#Region "Configuration"
    Friend Overrides Sub ConstructOptionsDialog(ByVal p_Dialog As OptionsDialog)
        MyBase.ConstructOptionsDialog(p_Dialog)
    End Sub


    Friend Overrides Sub ConstructOptionsDialogMarkersTab(ByVal theDialog As OptionsDialog)
        Dim f_Curve As TornadoMultiCurve
        Dim f_DerivedCurve As TornadoMultiCurve
        Dim f_ShowDerived As Boolean = False

        ' The markers tab is built only when at least one curve has a data source that is not
        ' one-sided. If every curve is one-sided or has no source, the tab is left out.
        For Each f_Curve In Me.Curves

            ' CType throws for a curve of another type instead of returning Nothing, so the IsNot
            ' Nothing test only catches null entries.
            f_DerivedCurve = CType(f_Curve, TornadoMultiCurve)
            If f_DerivedCurve IsNot Nothing AndAlso f_DerivedCurve.TornadoDataSource IsNot Nothing Then
                If Not f_DerivedCurve.TornadoDataSource.OneSidedTornado Then
                    f_ShowDerived = True
                End If
            End If

        Next

        If (f_ShowDerived) Then

            MyBase.ConstructOptionsDialogMarkersTab(theDialog)

        End If

    End Sub
#End Region

#Region "Configuration via Context Menu"
    Protected Overrides Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)
        MyBase.ConstructContextMenu_FormattingSection(parentMenu)
    End Sub

    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
        ' The item's checked state shows the current setting, and the bar-values toggle sits above
        ' the base graph's display items.
        parentMenu.AddMenuItem(Me, "Display_BarValues", AddressOf Command_Display_BarValues, m_DisplayBarValues)
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub

    Private Sub Command_Display_BarValues(ByVal sourceMenuItem As ContextMenuItem)
        ' The new value comes from the item's checked state. Assigning it through the property
        ' ensures layout dirt is added.
        DisplayBarValues = Not sourceMenuItem.Checked
    End Sub

#End Region

#Region "Void Values"
    ''' <summary>
    ''' Returns the integer position assigned to a particular bar in a curve.
    ''' </summary>
    Friend Function BarIntegerPosition(ByVal p_CurveIndex As Integer, ByVal p_BarIndex As Integer) As Integer
        ' With no map or an out-of-range curve, the result is 0, which BarPosition treats as "no
        ' slot".
        If (m_PositionMap Is Nothing) Then
            Return 0
        End If
        If ((p_CurveIndex < 0) Or (p_CurveIndex >= m_PositionMap.Count)) Then
            Return 0
        End If
        ' The bar index is used directly, so callers must pass one below that curve's array
        ' length.
        Return m_PositionMap(p_CurveIndex)(p_BarIndex)
    End Function

    ''' <summary>
    ''' Returns the min and max non-zero integer position values for the bars in a curve.
    ''' </summary>
    Friend Function BarPositionRange(ByVal p_CurveIndex As Integer) As Tuple(Of Integer, Integer)
        ' A missing map or invalid curve yields (0, 0).
        If (m_PositionMap Is Nothing OrElse ((p_CurveIndex < 0) Or (p_CurveIndex >= m_PositionMap.Count))) Then
            Return New Tuple(Of Integer, Integer)(0, 0)
        End If

        Dim f_MaxBarIndex As Integer = m_PositionMap(p_CurveIndex).Length - 1
        Dim f_Min As Integer
        Dim f_Max As Integer
        Dim f_Temp As Integer

        f_Min = System.Int32.MaxValue
        f_Max = System.Int32.MinValue

        ' Zero entries are skipped, so the result covers only bars that have slots. Because slots
        ' are negative, the minimum is the lowest bar on the axis.
        For i_BarIndex As Integer = 0 To f_MaxBarIndex
            f_Temp = m_PositionMap(p_CurveIndex)(i_BarIndex)
            If (f_Temp <> 0) Then
                If (f_Temp < f_Min) Then
                    f_Min = f_Temp
                End If
                If (f_Temp > f_Max) Then
                    f_Max = f_Temp
                End If
            End If
        Next

        ' If no entry was non-zero, for example when every bar is suppressed, the sentinels remain
        ' and both values fall back to 0.
        If (f_Min = System.Int32.MaxValue) Then
            f_Min = 0
        End If
        If (f_Max = System.Int32.MinValue) Then
            f_Max = 0
        End If

        Return New Tuple(Of Integer, Integer)(f_Min, f_Max)
    End Function

    ''' <summary>
    ''' Returns the double value position assigned to a particular bar in a curve.
    ''' Handles offseting bars to fill voids.
    ''' </summary>
    ''' <remarks>
    ''' Returns NaN when the offset position is deterimined to be a void.
    ''' </remarks>
    Friend Function BarPosition(ByVal p_CurveIndex As Integer, ByVal p_BarIndex As Integer) As Double
        ' calculate double value (integers plus subrange offset)
        Dim f_OriginalPosition As Double = BarIntegerPosition(p_CurveIndex, p_BarIndex)
        ' NaN lets drawing code skip the bar rather than place it at 0.
        If (f_OriginalPosition = 0) Then
            ' original position is zero so this item is not supposed to be visible
            ' (hidden row; derived bar; other reasons a bar may have no position)
            Return Double.NaN
        End If

        Dim f_NumCurves As Integer = Curves.Count
        If (f_NumCurves > 1) Then
            ' bar offset

            Dim f_PercentageReduction As Double = 0.4 ' 40% separation between sides of a cluster of bars separated by gaps

            Dim f_RangeBegin As Double
            Dim f_RangeSpan As Double

            ' Worked example: with 2 curves, span = 0.25*0.2*1*2.0 = 0.1. With 3 curves, span =
            ' 0.25*0.2*2*1.875 = 0.1875.
            f_RangeSpan = 0.25 * (1 - 2 * f_PercentageReduction) * (f_NumCurves - 1) * (2.25 - 0.125 * f_NumCurves)
            ' Offsets are spread evenly from -span/2 for curve 0 to +span/2 for the last curve.
            ' With 3 curves, that gives -0.09375, 0 and +0.09375.
            f_RangeBegin = (-f_RangeSpan / 2) + (f_RangeSpan * p_CurveIndex / (f_NumCurves - 1))

            f_OriginalPosition += f_RangeBegin
        End If

        Return f_OriginalPosition
    End Function

    ''' <summary>
    ''' Given a position, determine the corresponding curve and bar index 
    ''' with void adjustments 
    ''' </summary>
    ''' <remarks>Used in Marker construction</remarks>
    Friend Function IdentifyPosition(ByVal p_Position As Integer, ByRef p_CurveIndex As Integer, ByRef p_BarIndex As Integer) As Boolean
        ' Both outputs are set to -1 first, so callers see -1 whenever the lookup fails.
        p_CurveIndex = -1
        p_BarIndex = -1

        ' Slots are always negative, so a zero or positive tick value can never name a bar.
        If (p_Position >= 0) Then
            Return False
        End If

        For i_CurveIndex As Integer = 0 To Math.Min(Curves.Count, m_PositionMap.Count) - 1
            ' Only curves that have a map entry, as built by ConstructPositionMap, are searched.
            Dim f_Positions As Integer() = m_PositionMap(i_CurveIndex)
            For i_BarIndex As Integer = 0 To f_Positions.Length - 1
                ' Non-zero slots are unique across the whole map, so the first match is the only
                ' one.
                If (f_Positions(i_BarIndex) = p_Position) Then
                    p_CurveIndex = i_CurveIndex
                    p_BarIndex = i_BarIndex
                    Return True
                End If
            Next
        Next

        Return False
    End Function
#End Region

#Region "Calculate Derived Values"
    Private Sub ConstructPositionMap()
        ' Clearing first matters because, with no curves, the map stays empty and every lookup
        ' then returns 0 or False.
        m_PositionMap.Clear()

        Select Case Curves.Count
            Case 0
            Case 1
                ConstructPositionMap_SingleCurve()
            Case Else
                ConstructPositionMap_MultipleCurves()
        End Select
    End Sub

    Private Sub ConstructPositionMap_SingleCurve()
        Dim f_BarNames As String()
        Dim f_NumBars As Integer
        Dim f_Curve As TornadoMultiCurve = CType(Curves(0), TornadoMultiCurve)
        Dim f_Positions As Integer()
        Dim f_Position As Integer
        ' A single curve reads its source through the TornadoDataSource property. With no source
        ' or no bars, the map stays empty.
        Dim f_DataSource As TornadoDataSource = f_Curve.TornadoDataSource

        If (f_DataSource Is Nothing) Then
            Exit Sub
        End If

        f_NumBars = f_DataSource.NumBars
        If (f_NumBars <= 0) Then
            Exit Sub
        End If

        f_BarNames = f_DataSource.BarNames
        f_Positions = New Integer(f_NumBars - 1) {}
        f_Position = 0

        For i_BarIndex As Integer = 0 To f_NumBars - 1
            ' A suppressed bar gets 0 and uses no slot, so visible bars pack downward. For
            ' example, bars A, B (suppressed) and C map to -1, 0 and -2.
            If Not BarIsSuppressed(f_BarNames(i_BarIndex)) Then
                f_Position -= 1
                f_Positions(i_BarIndex) = f_Position
            Else
                f_Positions(i_BarIndex) = 0
            End If
        Next

        m_PositionMap.Add(f_Positions)
    End Sub

    ''' <summary>
    ''' Interleaves bars of every curve so that bar i of each curve sits next to bar i of the
    ''' others. Suppression is not applied in this mode.
    ''' </summary>
    Private Sub ConstructPositionMap_MultipleCurves()
        Dim f_NumNonEmptyCurves As Integer = 0
        Dim f_Position As Integer
        Dim f_NumBars As Integer
        Dim f_Curve As TornadoMultiCurve
        Dim f_Positions As Integer()
        Dim f_DataSource As TornadoDataSource
        Dim i_CurveIndex As Integer
        Dim i_BarIndex As Integer

        For Each f_Curve In Curves
            f_DataSource = CType(f_Curve.DataSource, TornadoDataSource)
            f_NumBars = If(f_DataSource IsNot Nothing, f_DataSource.NumBars, 0)
            ' A curve with no bars still gets a zero-length array, which keeps map index equal to
            ' curve index.
            f_Positions = New Integer(f_NumBars - 1) {}
            m_PositionMap.Add(f_Positions)
            If (f_NumBars > 0) Then
                f_NumNonEmptyCurves += 1
            End If
        Next

        f_Position = 0
        ' Each non-empty curve takes the next starting slot, and its bar i is placed N slots
        ' further down per index.
        For i_CurveIndex = 0 To m_PositionMap.Count - 1
            If (m_PositionMap(i_CurveIndex).Length > 0) Then
                f_Position -= 1
                For i_BarIndex = 0 To m_PositionMap(i_CurveIndex).Length - 1
                    ' Worked example: with curves of 2, 0 and 3 bars, N = 2. Curve 0 gets -1 and
                    ' -3, and curve 2 gets -2, -4 and -6.
                    m_PositionMap(i_CurveIndex)(i_BarIndex) = f_Position - f_NumNonEmptyCurves * i_BarIndex
                Next
            End If
        Next
    End Sub

    Protected Overrides Sub CalculateGraph_DerivedClass()
        ' The map is rebuilt on every calculation so slots follow the current curves, data sources
        ' and suppressed bars.
        ConstructPositionMap()
    End Sub
#End Region
End Class
