Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

' The fields, constants and view enums SummaryWindow.vb and its designer file work with.
Partial Class SummaryWindow

   ''' <summary>The six views; LetterValue is the last.</summary>
   Private Enum DataViewDisplayMode
   	''' <summary>
   	''' The members take the values 0 to 5 in declaration order.
   	''' </summary>
   	SummaryView
   	CorrelationView
   	OverlayView
   	TrendView
   	BoxplotView
   	LetterValue
   End Enum

   ''' <summary>
   ''' Only None and All are declared. All is -1, which sets every bit, so masking it with any flag
   ''' value gives a nonzero result.
   ''' </summary>
   <Flags()>
   Private Enum SummaryViewDirtyState
   	None = 0
   	''' <summary>
   	''' Assigning All marks every part of the summary view as needing a refresh.
   	''' </summary>
   	All = -1
   End Enum

   Private Const SUMMARYVIEW_IMAGE_CACHE_SIZE As Integer = 100
   Private Const CORRELATION_GRAPH_WIDTH As Integer = 260
   Private Const CORRELATION_GRAPH_HEIGHT As Integer = 200
   ''' <summary>Tukey's fence: outliers lie more than 1.5 interquartile ranges beyond the quartiles.</summary>
   Private Const OUTLIERS_FENCE_CONSTANT As Double = 1.5

   ''' <summary>
   ''' This is the designer's component container; it is declared here rather than in the designer
   ''' file.
   ''' </summary>
   Private components As System.ComponentModel.IContainer

   Private m_Settings As Settings
   Private m_DisplayMode As DataViewDisplayMode
   Private m_UseCumulativeDescendingPercentiles As Boolean
   Private m_PreventEvents As Boolean
   Private m_DefaultSerializationHistogram As String
   Private m_DefaultSerializationScatter As String

   ''' <summary>
   ''' This holds SummaryViewDirtyState bits, where None means nothing is marked and All means
   ''' everything is.
   ''' </summary>
   Private m_SummaryViewDirtyState As SummaryViewDirtyState
   Private m_SummaryViewImageCache As ImageCache
   Private m_CorrelationViewInitialized As Boolean

   ''' <summary>
   ''' Each graph field below is followed by a Boolean whose name ties it to that graph's variables:
   ''' overlay, trend, box plot and letter value.
   ''' </summary>
   Private m_OverlayGraph As DistributionGraph
   Private m_OverlayVariablesAreDirty As Boolean
   Private m_SummaryDataSource As SummaryDataSource
   Private m_TrendGraph As SummaryTrendGraph
   Private m_TrendVariablesAreDirty As Boolean
   Private m_BoxWhiskerGraph As SummaryBoxWhiskerGraph
   Private m_BoxPlotVariablesAreDirty As Boolean
   ''' <summary>
   ''' The letter-value view has its own data source, separate from m_SummaryDataSource.
   ''' </summary>
   Private m_SummaryLetterValueDataSource As SummaryLetterValueDataSource
   Private m_LetterValueGraph As SummaryLetterValueGraph
   Private m_LetterValueVariablesAreDirty As Boolean

   Private m_DragStartPosition As Point

End Class
