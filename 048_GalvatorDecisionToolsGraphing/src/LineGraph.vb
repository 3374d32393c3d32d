Option Explicit On
Option Strict On
Option Compare Binary

Imports Galvator.DecisionTools.Core

''' <summary>
''' A Line graph is a graph of an X-Y dataset, where each X-Y point is connected by lines.  There can be gaps in a Line graph.
''' </summary>
Public Class LineGraph
    Inherits Graph

    'constants:
    Private Const MAGIC_NUMBER As Integer = &H2B7858D '45,581,709 base 10
    ''' <summary>
    ''' This is the limit passed to the curve collection.
    ''' </summary>
    Private Const MAX_NUM_CURVES As Integer = 10

    ' private initialization and termination methods:
    ' Public constructors
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub


    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

    ''' <summary>
    ''' Only GraphUsage.Unspecified is accepted; every other usage returns False.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Unspecified
                ' ok
            Case Else
                Return False
        End Select

        'note that no check is done for specific compatibility (e.g., what GraphPanel it's being used with)

        Return True
    End Function

    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    ''' <summary>
    ''' X is the numeric domain axis and Y is the numeric range axis. Any other position gets no
    ''' axis.
    ''' </summary>
    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis

        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return New NumericAxis(Me, AxisType.Domain, AxisPosition.XAxis, True, True, gr)
            Case AxisPosition.YAxis
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.YAxis, True, True, gr)
            Case Else
                Return Nothing
        End Select
    End Function

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Return New CurveCollection(Me, MAX_NUM_CURVES, False, gr)
    End Function

    ''' <summary>
    ''' Line graphs have no delimiters.
    ''' </summary>
    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return Nothing
    End Function

    ''' <summary>
    ''' The legend has exactly one panel, the line data panel at index 0. It is keyed by
    ''' InternalName, so the Collection would reject a second panel with the same name.
    ''' </summary>
    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend

        'create the legend panels:
        Dim theLegendPanelList As New Collection
        Dim curPanel As InfoPanelView
        curPanel = New LineDataInfoPanelView(Me, 0)
        theLegendPanelList.Add(Item:=curPanel, Key:=curPanel.InternalName)
        Return New StandardLegend(Me, Nothing, theLegendPanelList, gr)
    End Function

    ' Public methods:
    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return DecisionTools.Graphing.GraphType.LineGraph
        End Get
    End Property

    ''' <summary>
    ''' Only line curves can be added to this graph.
    ''' </summary>
    Public Overrides Default ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            Return p_CurveType = CurveType.LineCurve
        End Get
    End Property

End Class
