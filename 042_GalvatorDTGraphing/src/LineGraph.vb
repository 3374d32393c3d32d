Option Explicit On
Option Strict On

''' <summary>
''' LineGraph is the GraphType in which:
''' 1. there is a single X-Axis and a single Y-Axis.
''' 2. multiple Lines can be plotted.
''' 3. there is no support for categorical or logarithmic scale for either axis.
''' 4. Lines is plotted in normal black with no marker symbols, displayed in order of plotting.
''' </summary>
''' <remarks>
''' Note that there is no specific LineGraph type expected for use;
''' this serves merely as documentation of features of the GraphType.
''' </remarks>
Public Class LineGraph
 Inherits Graph

#Region "Constants"

 Private Const MAGIC_NUMBER As Integer = 45581709

 ''' <summary>
 ''' Passed to the CurveCollection as the curve limit for this graph type.
 ''' </summary>
 Private Const MAX_NUM_CURVES As Integer = 10

#End Region 'Constants

#Region "Constructor"

 ''' <summary>
 ''' Constructor used to create an empty LineGraph to work with.
 ''' </summary>
 ''' <param name="p_GraphUsage"></param>
 ''' <param name="p_DeserializationString"></param>
 ''' <param name="p_AppContext"></param>
 ''' <remarks>
 ''' </remarks>
 Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As Core.ProductContext)

   MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)

 End Sub ' New


 ''' <summary>
 ''' Constructor used to create an empty LineGraph to work with.
 ''' </summary>
 ''' <param name="p_GraphUsage"></param>
 ''' <param name="p_Language">The language context in which this graph will be operating.</param>
 ''' <remarks>
 ''' </remarks>
 Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)

   MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)

 End Sub ' New

#End Region 'Constructor

#Region "Implementation of MustInherit members"

 ''' <summary>
 ''' Only analysis-results usage is accepted.
 ''' </summary>
 Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean

   Select Case p_GraphUsage
     Case GraphUsage.Normal
       Return True

     Case Else
       Return False

   End Select

 End Function 'GraphUsageIsCompatible

 Friend Overrides ReadOnly Property MagicNumber() As Integer
   Get
     Return MAGIC_NUMBER
   End Get
 End Property ' MagicNumber


 ''' <summary>
 ''' Both axes are numeric. Any other position gets Nothing, meaning this graph type has no such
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

 End Function ' CreateAxis


 Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection

   Return New CurveCollection(Me, MAX_NUM_CURVES, False, gr)

 End Function 'CreateCurveCollection


 Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection

   ' Returning Nothing means this graph type has no delimiters.
   Return Nothing

 End Function 'CreateDelimiters


 ''' <summary>
 ''' The legend holds a single info panel view, keyed by its InternalName. Collection.Add would
 ''' throw on a duplicate key, so the keys of any added views must differ.
 ''' </summary>
 Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
   Dim legendViews As New Collection
   Dim standardInfoPanelView As InfoPanelView = New LineDataInfoPanelView(Me, 0)
   legendViews.Add(standardInfoPanelView, standardInfoPanelView.InternalName)

   Return New StandardLegend(Me, Nothing, legendViews, gr, True)

 End Function 'CreateLegend

#End Region 'Implementation of MustInherit members


 Public Overrides ReadOnly Property GraphType() As GraphType
   Get
     Return Graphing.GraphType.LineGraph
   End Get
 End Property ' GraphType


 ''' <summary>
 ''' Only line curves can be plotted on this graph type.
 ''' </summary>
 Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
   Get
     Return (p_CurveType = CurveType.LineCurve)
   End Get
 End Property ' SupportsCurveType


End Class ' LineGraph
