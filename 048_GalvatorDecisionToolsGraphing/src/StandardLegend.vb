' Implements a legend that lists one item per curve, where each item can carry a per-curve
' statistics table built from one shared SelectableStatCollection. That collection either is
' rebuilt from the graph's defaults (automatic mode) or follows a user definition string;
' TableDefinitionString and StatisticsTableIsAutomatic switch between the two, and changes mark
' the graph layout dirty. Calculate rebuilds the items from Graph.Curves, and
' PerformInternalLayout stacks them top to bottom for DrawLegend. The public members that index or
' edit statistics throw InvalidOperationException when the legend has no collection.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Graphing.Dialog
Imports Galvator.DecisionTools.Graphing.Layout
Imports Galvator.DecisionTools.Core

<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class StandardLegend
    Inherits Legend
    '
    Private Const MAX_RIGHT_POSITION_LABEL_WIDTH As Integer = 140
    Private Const LEGEND_ITEM_EXPANDED_SEPARATION_SIZE As Integer = 15
    Private Const LEGEND_ITEM_COLLAPSED_SEPARATION_SIZE As Integer = 10
    '
    'Regarding the statistics table: we always generate a table (including a
    'possibly empty one).  We store the Statistics collection as the collection
    'to be used for generating the statistics, which may or may not be the same
    'collection as is actually used (given the AutomaticTable property).
    '
    Private m_Statistics As SelectableStatCollection
    ''' <summary>
    ''' Defaults to True only when a statistics collection exists.
    ''' </summary>
    Private m_DisplayStatisticsTable As Boolean
    ''' <summary>
    ''' While True, TableDefinitionString reports "{DEFAULT}" and Serialize omits the definition
    ''' string.
    ''' </summary>
    Private m_StatisticsTableIsAutomatic As Boolean
    Private m_Items As List(Of StandardLegendItem)
    ''' <summary>
    ''' Selects the smaller default main font in DefaultMainFontSize; ResetLayoutState clears it.
    ''' </summary>
    Private m_StatisticsVisible As Boolean
    ''' <summary>
    ''' Vertical gap added below each item when PerformInternalLayout stacks the items.
    ''' </summary>
    Private m_SeparatorSize As Integer
    '
    ' RESTORE STATE HANDLING
    '
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_Statistics As SelectableStatCollection, _
      ByVal p_InfoPanelViews As Collection, ByVal gr As GraphReader)
        '
        MyBase.New(p_Graph, p_InfoPanelViews, gr)
        '
        m_Items = New List(Of StandardLegendItem)
        ' Must be assigned before InitializeStandardProperties, which derives the default display
        ' flag from whether a collection exists.
        m_Statistics = p_Statistics
        InitializeStandardProperties(gr)
        'The custom definition string is serialized if ... guess what, there is
        'one!  Note that nothing in this class
        'precludes the definition string being replaced or modified later.
        '
        If Not gr Is Nothing Then
            ' The Boolean written by Serialize records whether a custom definition string follows
            ' it.
            If gr.ReadBoolean Then
                If Not m_Statistics Is Nothing Then m_Statistics.DefinitionString = gr.ReadString
            End If
        End If
        '
    End Sub
    '
    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        With gw
            ' The write order must match the constructor's read order: base data, then the
            ' standard-properties block, then the flag and the optional string.
            MyBase.Serialize(gw)
            SerializeStandardProperties(gw)
            ' An automatic or empty table writes only False, so a restored legend keeps the
            ' collection it was constructed with.
            If Not m_Statistics Is Nothing AndAlso m_Statistics.Count <> 0 AndAlso Not m_StatisticsTableIsAutomatic Then
                .Write(True)
                .Write(m_Statistics.DefinitionString)
            Else
                .Write(False)
            End If
        End With
    End Sub
    '
    Friend Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing resets the display flag and automatic mode to their defaults without
        ' reading a stream.
        InitializeStandardProperties(Nothing)
        'Change all statistics visible to default value
        If Not m_Statistics Is Nothing Then
            Dim selectableStat As SelectableStatDefinition
            For Each selectableStat In m_Statistics
                ' Puts each statistic's selection back to its own default.
                selectableStat.Selected = selectableStat.SelectedByDefault
            Next
        End If
    End Sub
    '
    ' PROPERTIES
    '
    ' Statistics/statistic table
    '
    Friend Property Statistics() As SelectableStatCollection
        Get
            Return m_Statistics
        End Get
        Set(ByVal Value As SelectableStatCollection)
            m_Statistics = Value
            ' Replacing the collection changes how much room the tables take, so layout is marked
            ' dirty.
            Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Friend ReadOnly Property SupportsStatisticsTable() As Boolean
        Get
            Return Not m_Statistics Is Nothing
        End Get
    End Property
    Public ReadOnly Property StatisticCount() As Integer
        Get
            If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
            Return m_Statistics.Count
        End Get
    End Property
    Public Sub AddCustomStatistic(ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DialogDisplayString As String)
        If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
        ' The new custom statistic starts with a NaN value. ConstructTable later looks up each
        ' curve's actual value by this same internal name.
        m_Statistics.Add(New CustomStatistic(p_InternalName, p_DialogDisplayString, Double.NaN, NumberFormatUsage.StatisticDimensionless, -1), p_EnabledByDefault, p_EnabledByDefault, True, p_InternalName)
    End Sub
    Public Function HasStatistic(ByVal p_DefinitionString As String) As Boolean
        If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
        Return m_Statistics.HasItem(p_DefinitionString, True)
    End Function
    Default Public ReadOnly Property StatisticIndex(ByVal p_InternalName As String) As Integer
        Get
            If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
            Dim i As Integer
            Dim statDef As SelectableStatDefinition
            ' Linear, case-insensitive search that compares both names uppercased; the first match
            ' wins, and if nothing matches it throws ArgumentException.
            For i = 0 To m_Statistics.Count - 1
                statDef = m_Statistics.Item(i)
                If UCase(statDef.InternalName) = UCase(p_InternalName) Then Return i
            Next i
            Throw New ArgumentException("InternalName")
        End Get
    End Property
    '
    Public ReadOnly Property StatisticInternalName(ByVal p_Index As Integer) As String
        Get
            If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
            ' The index goes straight to the collection, so range checking is left to that
            ' collection.
            Return m_Statistics.Item(p_Index).InternalName
        End Get
    End Property
    Public Property StatisticEnabled(ByVal p_Index As Integer) As Boolean
        Get
            If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
            Return m_Statistics.Item(p_Index).Selected
        End Get
        Set(ByVal Value As Boolean)
            If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
            m_Statistics.Item(p_Index).Selected = Value
        End Set
    End Property
    Public Sub StatisticRedefine(ByVal p_Index As Integer, ByVal p_Value As Double)
        If Not SupportsStatisticsTable Then Throw New InvalidOperationException("This legend does not support a statistics table.")
        ' Only percentile statistics can be redefined; the new value replaces their PValue.
        If Not TypeOf m_Statistics.Item(p_Index).StatisticDefinition Is DistributionPercentileStatistic Then Throw New InvalidOperationException("Statistic can not be redefined.")
        Dim pc As DistributionPercentileStatistic = CType(m_Statistics.Item(p_Index).StatisticDefinition, DistributionPercentileStatistic)
        pc.PValue = p_Value
    End Sub
    '
    ' Legend state
    '
    Friend Sub InitializeStandardProperties(ByVal gr As GraphReader)
        ' These defaults stand when no reader is given.
        m_DisplayStatisticsTable = Not m_Statistics Is Nothing
        m_StatisticsTableIsAutomatic = True
        If Not gr Is Nothing Then
            ' SerializeStandardProperties writes these two Booleans inside a reserved block
            ' marker; both sides must keep the same fields in the same order.
            Dim startBlock As Integer = gr.ReadBlockOffset(True)
            '
            m_DisplayStatisticsTable = gr.ReadBoolean
            m_StatisticsTableIsAutomatic = gr.ReadBoolean
            '
            gr.AdvanceToBlockEnd(startBlock)
        End If
    End Sub
    '
    Friend Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        '
        With gw
            Dim startBlock As Integer = .ReserveBlockMarker(True)
            '
            .Write(m_DisplayStatisticsTable)
            .Write(m_StatisticsTableIsAutomatic)
            '
            .SetBlockMarker(startBlock, True)
        End With
    End Sub
    '
    Public Property DisplayStatisticsTable() As Boolean
        Get
            Return m_DisplayStatisticsTable
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_DisplayStatisticsTable Then
                m_DisplayStatisticsTable = Value
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Public Property StatisticsTableIsAutomatic() As Boolean
        Get
            Return m_StatisticsTableIsAutomatic
        End Get
        Set(ByVal Value As Boolean)
            Dim newStatistic As SelectableStatDefinition
            ' An unchanged value returns early, so no layout dirt is added.
            If Value <> m_StatisticsTableIsAutomatic Then
                If Value Then

                    Dim oldStatistics As SelectableStatCollection = m_Statistics
                    ' Turning automatic mode on discards the current collection in favour of the
                    ' graph's default one. Turning it off keeps the current collection as it is.
                    m_Statistics = Graph.ConstructDefaultLegendStatisticCollection()

                    If Not oldStatistics Is Nothing Then
                        ' preserve user added custom statistics 
                        Dim selectedStatistics As SelectableStatDefinition
                        For Each selectedStatistics In oldStatistics
                            ' Only custom statistics are carried over, each keeping its current
                            ' and default selection.
                            If TypeOf selectedStatistics.StatisticDefinition Is CustomStatistic Then
                                newStatistic = New SelectableStatDefinition(Graph, selectedStatistics.StatisticDefinition, selectedStatistics.Selected, selectedStatistics.SelectedByDefault, CType(selectedStatistics.StatisticDefinition, CustomStatistic).InternalName)
                                m_Statistics.Add(newStatistic)
                            End If
                        Next
                    End If
                End If

                m_StatisticsTableIsAutomatic = Value
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Public Overrides Property TableDefinitionString() As String
        Get
            ' "{}" means no table is shown, "{DEFAULT}" means automatic mode, and anything else is
            ' the collection's own definition string.
            If m_Statistics Is Nothing Or Not m_DisplayStatisticsTable Then
                Return "{}"
            ElseIf m_StatisticsTableIsAutomatic Then
                Return "{DEFAULT}"
            Else
                Return m_Statistics.DefinitionString
            End If
        End Get
        Set(ByVal Value As String)
            ' Trimmed and compared case-insensitively, so " {default} " switches to automatic
            ' mode. Any other value first turns automatic mode off and then replaces the
            ' definition. Without a collection the value is ignored.
            Value = Trim(Value)
            If m_Statistics Is Nothing Then Return
            If StrComp(Value, "{DEFAULT}", CompareMethod.Text) = 0 Then
                StatisticsTableIsAutomatic = True
            Else
                StatisticsTableIsAutomatic = False
                m_Statistics.DefinitionString = Value
            End If
        End Set
    End Property
    '
    ' LEGEND ALGORITHMS
    '
    Friend Overrides Sub Calculate()
        '
        Dim curve As GraphCurve
        '
        MyBase.Calculate()
        '
        m_Items.Clear()
        ' Only curves with a data source get items, in curve order; whether the data is valid is
        ' checked later in each item's first layout phase.
        For Each curve In Graph.Curves
            If Not curve.DataSource Is Nothing Then
                Me.AddOneItem(New StandardLegendItem(Me, curve, curve.Description, False))
            End If
        Next
        '
    End Sub
    Friend Sub ClearItems()
        m_Items.Clear()
    End Sub
    Friend Sub AddOneItem(ByVal p_Item As StandardLegendItem)
        m_Items.Add(p_Item)
    End Sub
    Friend Overrides Function DefaultMainFontSize() As Double
        ' A smaller default size is used while statistics tables are visible.
        If m_StatisticsVisible Then Return 6.75
        Return 8.25
    End Function
    Friend Overrides Sub ResetLayoutState()
        MyBase.ResetLayoutState()
        Dim item As StandardLegendItem
        For Each item In m_Items
            item.ResetLayoutState()
        Next
        ' This flag and the separator start cleared for every layout pass.
        m_StatisticsVisible = False
        m_SeparatorSize = 0
    End Sub
    Friend Overrides Sub PerformInternalLayout(ByVal g As Graphics, ByVal p_LayoutRegion As LayoutRegion)
        '
        Dim itemBounds As Rectangle
        Dim item As StandardLegendItem
        Dim x As Integer
        Dim y As Integer
        '
        x = p_LayoutRegion.Bounds.Left
        ' Each item moves its regions to (x, y) and returns its bounds; the next item starts at
        ' the bottom plus the separator. For example, heights 40 and 30 at top 100 with no
        ' separator place the items at 100 and 140.
        y = p_LayoutRegion.Bounds.Top
        For Each item In m_Items
            itemBounds = item.Layout_PhaseThree(x, y)
            y = itemBounds.Bottom + m_SeparatorSize
        Next
        '
    End Sub
    Friend Overrides Sub DrawLegend(ByVal g As Graphics)
        Dim item As StandardLegendItem
        For Each item In m_Items
            item.Draw(g)
        Next
    End Sub
    '
    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
        ' Adds the legend page to the shared options dialog under a localized tab name.
        theDialog.AddDialogTab(Me.Graph.GetString("OptionsDialog_TabName_Legend"), New LegendOptionsControlTabular(Me))
    End Sub
    '
End Class
'
