' Builds the standard graph legend, which shows one item per curve that has a data source and can
' also show a statistics table that is either automatic or hand-defined. Items are rebuilt by
' Calculate and then laid out in three phases that share m_Items, m_StatisticsVisible and
' m_SeparatorSize. BeginLayout measures the labels and then the item heights to request a size,
' PerformInternalLayout stacks the items inside the region it was given, and DrawLegend paints
' them. ResetLayoutState clears the per-layout values between runs. Persisted state is read in the
' constructor in the same order Serialize writes it: base data, a standard-properties block, a
' flag, then an optional definition string.
Option Explicit On
Option Strict On
Imports System
Imports System.Collections.Generic
Imports System.Text
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class StandardLegend
    Inherits Legend

    Private Const MAX_RIGHT_POSITION_LABEL_WIDTH As Integer = 140  'pixel size
    Private Const LEGEND_ITEM_EXPANDED_SEPARATION_SIZE As Integer = 15 'pixels
    Private Const LEGEND_ITEM_COLLAPSED_SEPARATION_SIZE As Integer = 10 'pixels

    ''' <summary>
    ''' Holds the selectable statistics shown in the table. It may be Nothing, in which case every
    ''' table feature reports itself as unsupported.
    ''' </summary>
    Dim m_Statistics As SelectableStatCollection
    Dim m_DisplayStatisticsTable As Boolean
    Dim m_StatisticsTableIsAutomatic As Boolean
    Dim m_SupportsStatisticsTable As Boolean

    Private m_Items As New List(Of StandardLegendItem) 'not serialized - layout helper variable

    Dim m_StatisticsVisible As Boolean  'not serialized - calculated at layout time
    Dim m_SeparatorSize As Integer 'pixels, same all around, not serialized - calculated at layout time

    ' ========================================================================
    Friend Sub New(ByVal p_Graph As Graph, _
                   ByVal p_Statistics As SelectableStatCollection, _
                    ByVal p_InfoPanelViews As Collection, _
                    ByVal gr As GraphReader, _
                   Optional ByVal p_SupportsStatisticsTable As Boolean = True)
        ' The base constructor reads its part of the stream first, so the reads that follow must
        ' keep the same order as Serialize.
        MyBase.New(p_Graph, p_InfoPanelViews, gr)
        m_Statistics = p_Statistics
        m_SupportsStatisticsTable = p_SupportsStatisticsTable

        'restore values from XML, but don't fire DirtyState events while doing it!
        InitializeStandardProperties(gr)

        If gr Is Nothing Then Exit Sub
        ' The flag matches the one written in Serialize: True means a hand-defined table
        ' definition string follows.
        If gr.ReadBoolean Then
            If m_Statistics Is Nothing Then Exit Sub
            m_Statistics.DefinitionString = gr.ReadString
        End If
    End Sub

    ' ========================================================================
    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        MyBase.Serialize(gw)
        SerializeStandardProperties(gw)
        ' The definition string is stored only for a manual, non-empty table. For example, an
        ' automatic table writes only False.
        If (Not SupportsStatisticsTable OrElse m_Statistics.Count = 0) Or _
           m_StatisticsTableIsAutomatic Then
            gw.Write(False)
        Else
            gw.Write(True)
            gw.Write(m_Statistics.DefinitionString)
        End If
    End Sub

    ' ========================================================================
    Friend Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing resets the two standard flags to their defaults without reading
        ' anything.
        InitializeStandardProperties(Nothing)
        If m_Statistics IsNot Nothing Then
            For Each aSelectableStatDefinition As SelectableStatDefinition In m_Statistics
                ' Each statistic's selection goes back to its own default, so hand-picked choices
                ' are lost.
                aSelectableStatDefinition.Selected = aSelectableStatDefinition.SelectedByDefault
            Next
        End If
    End Sub

    ' ========================================================================
    Friend Property Statistics() As SelectableStatCollection
        Get
            Return m_Statistics
        End Get
        Set(ByVal value As SelectableStatCollection)
            m_Statistics = value
            ' Replacing the collection changes what the legend measures, so a layout pass is
            ' requested.
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    ' ========================================================================
    Friend ReadOnly Property SupportsStatisticsTable() As Boolean
        Get
            ' Both a collection and the constructor's support flag are needed. Every statistics
            ' accessor below throws InvalidOperationException when this is False.
            Return m_Statistics IsNot Nothing AndAlso m_SupportsStatisticsTable
        End Get
    End Property

    ' ========================================================================
    ReadOnly Property StatisticCount() As Integer
        Get
            If Not SupportsStatisticsTable Then _
                Throw New System.InvalidOperationException("This legend does not support a statistics table.")
            Return m_Statistics.Count
        End Get
    End Property

    ' ========================================================================
    Public Sub AddCustomStatistic(ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DialogDisplayString As String)
        If Not SupportsStatisticsTable Then _
                Throw New System.InvalidOperationException("This legend does not support a statistics table.")
        ' A custom statistic starts with a NaN value and is formatted as dimensionless.
        Dim theCustomStat As New CustomStatistic(p_InternalName, p_DialogDisplayString, Double.NaN, NumberFormatUsage.StatisticDimensionless, -1)
        ' The enabled flag is passed for two arguments, so the statistic starts out both selected
        ' and selected by default.
        m_Statistics.Add(theCustomStat, p_EnabledByDefault, p_EnabledByDefault, True, p_InternalName)
    End Sub

    ''' <summary>
    '''  Indicates whether this legend contains a statistic matching
    '''  a provided definition string. If this legend doesn't support
    '''  a statistic table, and exception is thrown.
    ''' </summary>
    Public Function HasStatistic(ByVal p_DefinitionString As String) As Boolean
        If Not SupportsStatisticsTable Then _
            Throw New System.InvalidOperationException("This legend does not support a statistics table.")
        Return m_Statistics.HasItem(p_DefinitionString, True)
    End Function

    ' ========================================================================
    Default ReadOnly Property StatisticIndex(ByVal p_InternalName As String) As Integer
        Get
            If Not SupportsStatisticsTable Then _
                Throw New System.InvalidOperationException("This legend does not support a statistics table.")

            Dim i As Integer
            ' Returns the first statistic whose internal name matches while ignoring case, so
            ' "mean" finds "Mean". ArgumentException is thrown when nothing matches.
            For i = 0 To m_Statistics.Count - 1
                If UCase(m_Statistics(i).InternalName) = UCase(p_InternalName) Then
                    Return i
                End If
            Next

            Throw New ArgumentException("InternalName")
        End Get
    End Property

    ReadOnly Property StatisticInternalName(ByVal p_Index As Integer) As String
        Get
            If Not SupportsStatisticsTable Then _
                Throw New System.InvalidOperationException("This legend does not support a statistics table.")
            Return m_Statistics(p_Index).InternalName
        End Get
    End Property

    ' ========================================================================
    Property StatisticEnabled(ByVal p_Index As Integer) As Boolean
        Get
            If Not SupportsStatisticsTable Then _
                Throw New System.InvalidOperationException("This legend does not support a statistics table.")
            Return m_Statistics(p_Index).Selected
        End Get
        Set(ByVal value As Boolean)
            If Not SupportsStatisticsTable Then _
                Throw New System.InvalidOperationException("This legend does not support a statistics table.")
            m_Statistics(p_Index).Selected = value
        End Set
    End Property

    Sub StatisticRedefine(ByVal p_Index As Integer, ByVal p_Value As Double)
        If Not SupportsStatisticsTable Then _
            Throw New System.InvalidOperationException("This legend does not support a statistics table.")

        ' Only percentile statistics carry a parameter that can be changed. Here p_Value becomes
        ' their PValue, and any other statistic type throws.
        If Not (TypeOf (m_Statistics(p_Index).StatisticDefinition) Is DistributionPercentileStatistic) Then
            Throw New System.InvalidOperationException("Statistic can not be redefined.")
        Else
            DirectCast(m_Statistics(p_Index).StatisticDefinition, DistributionPercentileStatistic).PValue = p_Value
        End If
    End Sub

    '========================================================================
#Region "    Serialization of legend properties"

    Friend Sub InitializeStandardProperties(ByVal gr As GraphReader)
        m_DisplayStatisticsTable = SupportsStatisticsTable
        m_StatisticsTableIsAutomatic = True

        If gr Is Nothing Then Exit Sub

        ' The block offset read here is handed to AdvanceToBlockEnd. It pairs with
        ' ReserveBlockMarker and SetBlockMarker in SerializeStandardProperties, so the two
        ' booleans must stay in the same order on both sides.
        Dim version As Integer = gr.ReadBlockOffset(True)
        m_DisplayStatisticsTable = gr.ReadBoolean
        m_StatisticsTableIsAutomatic = gr.ReadBoolean
        gr.AdvanceToBlockEnd(version)
    End Sub

    Friend Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        ' A marker is reserved before the fields and filled in afterwards, which bounds the block
        ' that InitializeStandardProperties reads.
        Dim bm As Integer = gw.ReserveBlockMarker(True)
        gw.Write(m_DisplayStatisticsTable)
        gw.Write(m_StatisticsTableIsAutomatic)
        gw.SetBlockMarker(bm, True)
    End Sub

#End Region

    Property DisplayStatisticsTable() As Boolean
        Get
            Return m_DisplayStatisticsTable
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change dirties the layout, so setting the same value again costs
            ' nothing.
            If value <> m_DisplayStatisticsTable Then
                m_DisplayStatisticsTable = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Property StatisticsTableIsAutomatic() As Boolean
        Get
            Return m_StatisticsTableIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change does any work or dirties the layout.
            If value <> m_StatisticsTableIsAutomatic Then

                If value Then
                    'need to set up default stuff.
                    Dim oldstats As SelectableStatCollection = m_Statistics
                    ' Switching to automatic replaces the collection with the graph's default
                    ' statistics and keeps the old collection only to copy from it.
                    m_Statistics = Graph.ConstructDefaultLegendStatisticCollection

                    'Add in any custom statistics the user re-ordered that we haven't heard of -
                    'we need to know what order the user wanted to display things before we switch to an automatic
                    'table that will do its best to display everything
                    If oldstats IsNot Nothing Then
                        For Each ss As SelectableStatDefinition In oldstats

                            ' Only custom statistics are carried over, each keeping its selection
                            ' state and internal name, because the default collection would not
                            ' contain them.
                            If TypeOf (ss.StatisticDefinition) Is CustomStatistic Then
                                Dim t As New SelectableStatDefinition(Graph, ss.StatisticDefinition, ss.Selected, ss.SelectedByDefault, _
                                                                      DirectCast(ss.StatisticDefinition, CustomStatistic).InternalName)

                                m_Statistics.Add(t)
                            End If
                        Next
                    End If

                    'we leave the previous string in place until used again, so that if they toggle automagic on and off
                    'they don't lose any carefully constructed material
                End If
                m_StatisticsTableIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Expose a property for the test acceptance adapter to change the string describing the Statistics table.
    ''' </summary>
    Overrides Property TableDefinitionString() As String
        Get
            ' Returns "{}" when there is no collection or the table is hidden, and "{DEFAULT}" for
            ' an automatic table. Otherwise it returns the collection's own definition string.
            If m_Statistics Is Nothing Or Not m_DisplayStatisticsTable Then
                Return "{}"
            ElseIf m_StatisticsTableIsAutomatic Then
                Return "{DEFAULT}"
            Else
                Return m_Statistics.DefinitionString
            End If
        End Get
        Set(ByVal value As String)
            value = Trim(value)
            If m_Statistics IsNot Nothing Then
                ' The text is trimmed and compared without regard to case, so " {default} " turns
                ' the table automatic. The setter does nothing when there is no collection, and it
                ' never changes DisplayStatisticsTable.
                If StrComp(value, "{DEFAULT}", CompareMethod.Text) = 0 Then
                    StatisticsTableIsAutomatic = True
                Else
                    ' Automatic mode is turned off before the string is assigned, because turning
                    ' it on would replace the collection.
                    StatisticsTableIsAutomatic = False
                    m_Statistics.DefinitionString = value
                End If
            End If

        End Set
    End Property

    ' ========================================================================
    Friend Overrides Sub Calculate() 'the text of our items depends on the data
        MyBase.Calculate()

        ' Items are rebuilt from scratch on every calculation, so their text follows the current
        ' curve data. Curves without a data source get no item.
        m_Items.Clear()

        'standard curve legend items:
        For Each curve As GraphCurve In Me.Graph.Curves
            '  Anything that has a valid datasource will now be added to the legend list
            If curve.DataSource IsNot Nothing Then
                AddOneItem(New StandardLegendItem(Me, curve, curve.Description, False))
            End If
        Next

    End Sub

    ' ========================================================================
    Friend Sub ClearItems()
        m_Items.Clear()
    End Sub
    ' ========================================================================
    Friend Sub AddOneItem(ByVal p_Item As StandardLegendItem)
        m_Items.Add(p_Item)
    End Sub

    Friend Overrides Function DefaultMainFontSize() As Double
        ' The smaller size is used while the statistics table is visible. That flag is set in
        ' BeginLayout and cleared in ResetLayoutState, so the answer depends on where the layout
        ' cycle is.
        If m_StatisticsVisible Then
            Return 6.75
        Else
            Return 8.25
        End If
    End Function

    ' ========================================================================
    Friend Overrides Sub ResetLayoutState()
        MyBase.ResetLayoutState()
        For Each item As StandardLegendItem In m_Items
            item.ResetLayoutState()
        Next
        ' Clearing these keeps values from the previous layout from carrying into the next
        ' BeginLayout.
        m_StatisticsVisible = False
        m_SeparatorSize = 0
    End Sub

    ' ========================================================================
    Friend Overrides Function BeginLayout(ByVal g As System.Drawing.Graphics, ByVal p_AvailableSize As System.Drawing.Size, ByRef p_RequestedSize As System.Drawing.Size, ByRef p_Position As LegendPosition) As Boolean
        ' The table is visible only when it is both supported and switched on. Visibility also
        ' picks the font size in DefaultMainFontSize.
        m_StatisticsVisible = SupportsStatisticsTable And m_DisplayStatisticsTable

        'pick a position for them if necessary
        If m_StatisticsVisible Then
            ' A visible statistics table always forces the right-hand position. Without the table,
            ' only Automatic is turned into Right and any explicit position is kept.
            p_Position = LegendPosition.Right
        Else
            If p_Position = LegendPosition.Automatic Then p_Position = LegendPosition.Right
        End If

        '  Lay out Labels

        'first pass - labels
        Dim maxitemwidth As Integer
        Dim item As StandardLegendItem
        Dim height As Integer
        Dim maxLabelWidth As Integer
        If p_Position = LegendPosition.Right Then
            ' On the right, labels are capped at the base width times the graph's font scaling; a
            ' scaling of 1.5 gives CInt(140 * 1.5) = 210 pixels. Other positions are not capped.
            maxLabelWidth = CInt(MAX_RIGHT_POSITION_LABEL_WIDTH * Graph.FontScaling)
        Else
            maxLabelWidth = Integer.MaxValue
        End If
        For Each item In m_Items
            ' Phase one measures each label, and the widest result becomes the common width handed
            ' to phase two.
            maxitemwidth = Math.Max(maxitemwidth, item.Layout_PhaseOne(g, m_StatisticsVisible, maxLabelWidth))
        Next

        '      Lay out Statistics
        If m_StatisticsVisible Then
            'leave room for the statistics table
            m_SeparatorSize = LEGEND_ITEM_EXPANDED_SEPARATION_SIZE
        Else
            m_SeparatorSize = LEGEND_ITEM_COLLAPSED_SEPARATION_SIZE
        End If

        For Each item In m_Items
            ' Phase two returns each item's height at the shared width, and these heights are
            ' added up.
            height += item.Layout_PhaseTwo(g, maxitemwidth)
        Next

        'total up the space between items
        height += Math.Max(0, m_Items.Count - 1) * m_SeparatorSize

        ' Math.Max keeps zero or one item from adding separators. With three items 40 pixels tall
        ' and statistics visible, the height is 3 * 40 + 2 * 15 = 150, and no items give a height
        ' of 0.
        p_RequestedSize = New System.Drawing.Size(maxitemwidth, height)
        Return True
    End Function

    ' ========================================================================
    Friend Overrides Sub PerformInternalLayout(ByVal g As System.Drawing.Graphics, ByVal p_LayoutRegion As Galvator.DT.Graphing.Layout.LayoutRegion)
        'final pass - summary
        Dim r As System.Drawing.Rectangle
        Dim left As Integer = p_LayoutRegion.Bounds.Left
        Dim top As Integer = p_LayoutRegion.Bounds.Top
        For Each item As StandardLegendItem In m_Items
            r = item.Layout_PhaseThree(left, top)
            ' Items are stacked downward from the region's top-left corner, each starting one
            ' separator below the bottom of the previous one. This uses the same separator that
            ' BeginLayout counted.
            top = r.Bottom + m_SeparatorSize
        Next
    End Sub

    ' ========================================================================
    Friend Overrides Sub DrawLegend(ByVal g As System.Drawing.Graphics)
        For Each item As StandardLegendItem In m_Items
            item.Draw(g)
        Next
    End Sub

    ' ========================================================================
    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
        theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_Legend"), _
                               New Dialog.LegendOptionsControlTabular(Me))
    End Sub

End Class
