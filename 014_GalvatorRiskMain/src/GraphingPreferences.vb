Imports Galvator.DT.Graphing

''' <summary>
''' This class holds the user's default chart settings. It loads them from the registry or from
''' built-in defaults, saves them back with PersistChanges, and copies them onto new graphs.
''' Values set through the properties only take effect in the registry once PersistChanges is
''' called.
''' </summary>
<Serializable()>
Public Class GraphingPreferences

    '''<summary>The text placed in the registry to denote "Automatic".</summary>
    Public Const AUTOMATIC_TEXT As String = "{DEFAULT}"
    '''<summary>The "magic number" for automatic histogram bin counts </summary>
    Public Const AUTO_NUM_HISTOGRAM_BINS As Integer = -1
    '''<summary>The smallest possible value for the number of histogram bins</summary>
    Public Const MIN_NUM_HISTOGRAM_BINS As Integer = 2
    '''<summary>The largest possible value for the number of histogram bins.</summary>
    Public Const MAX_NUM_HISTOGRAM_BINS As Integer = 200
    '''<summary>The number of curves explicitly displayed on a delimited distribution graph.</summary>
    Public Const MAX_NUM_DELIMITED_CURVES As Integer = 10
    '''<summary>The number of curves potentially displayed for Object Output Trending.</summary>
    Public Const MAX_NUM_SUMMARY_CURVES As Integer = 500
    '''<summary>The maximum number of simulations that can be displayed on a summary output object.</summary>
    Public Const MAX_NUM_SUMMARY_SIMULATIONS As Integer = 10


    '''<summary>The parent registry key where this container's values are stored.  Any subkeys are appended to the end of this path.</summary>
    Private m_RegistryPersistencePath As String

    '''<summary>Used to store all of the default colors not explicitly defined in this class (TM and Box Plot colors, mostly).
    ''' This dictionary's collection of colors is re-read every time that the class's values are refreshed.</summary>
    Private m_StandardColors As Dictionary(Of AutomaticGraphColor, System.Drawing.Color)

    '''<summary>Used to store the context that owns this preference container.</summary>
    <NonSerialized()> Private m_Context As RiskContext


#Region "Registry Keys And Property Default Values"
    ''' DISTRIBUTION OPTIONS --------------------------------------
    Private Const DISTRIBUTION_CATEGORY As String = "Distribution"
    Private m_DistPreferredFormat As DistDisplayFormat
    Private m_DistSecondaryAxisOverlay As DistSecondaryAxisOverlay
    Private m_DistNumHistogramBins As Integer
    Private m_DistDisplayDelimiters As Boolean
    Private m_DistLeftDelimiter As Double
    Private m_DistRightDelimiter As Double
    Private m_DistNumDelimitedCurves As Integer
    Private m_DistLegendView As GraphLegendView
    Private m_DistLegendTableDefinition As String
    Private m_DistMarkersEnabled As Boolean
    Private m_DistMarkerDefinition As String
    Private m_DistSuppressNonCumulativeYAxis As Boolean

    ''' SCATTER OPTIONS -------------------------------------------
    Private Const SCATTER_CATEGORY As String = "Scatter"
    Private m_ScatterDisplayDelimiters As Boolean
    Private m_ScatterLegendView As GraphLegendView

    ''' TREND OPTIONS --------------------------------------------
    Private Const TREND_CATEGORY As String = "Trend"
    Private m_TrendCenterline As SummaryGraphCenterlineStatistic
    Private m_TrendInnerRange As SummaryGraphRange
    Private m_TrendOuterRange As SummaryGraphRange
    Private m_TrendDisplayLegend As Boolean

    ''' BOXPLOT OPTIONS -------------------------------------------
    Private Const BOXPLOT_CATEGORY As String = "Boxplot"
    Private m_BoxPlotCenterline As SummaryGraphCenterlineStatistic
    Private m_BoxPlotInnerRange As SummaryGraphRange
    Private m_BoxPlotOuterRange As SummaryGraphRange
    Private m_BoxPlotDisplayLegend As Boolean
    Private m_BoxPlotDisplayCenterlineLabels As Boolean
    Private m_BoxPlotDisplayOutliers As Boolean
    Private m_BoxPlotLegendView As GraphLegendView


    ''' LETTER VALUE DISPLAY PREFERENCES ----------------------------------------
    Private Const LETTER_VALUE_CATEGORY As String = "LetterValue"
    Private m_LetterValueDisplayLegend As Boolean
    Private m_LetterValueDisplayCenterlineLabels As Boolean
    Private m_LetterValueLegendView As GraphLegendView


    ''' GANTT OPTIONS ---------------------------------------------
    Private Const GANTT_CATEGORY As String = "Gantt"
    Private m_GanttCriticalPathOriginalTasksPattern As DT.CoreUI.FillPattern
    Private m_GanttCriticalPathIterationTasksPattern As DT.CoreUI.FillPattern
    Private m_GanttCriticalPathOriginalTasksColor As System.Drawing.Color
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this default exists before
    ''' ReadProperties uses it as the fallback colour.
    ''' </summary>
    Private m_GanttCriticalPathOriginalTasksColorInternalDefault As System.Drawing.Color = System.Drawing.Color.FromArgb(220, 20, 60)
    Private m_GanttCriticalPathIterationTasksColor As System.Drawing.Color
    Private m_GanttCriticalPathIterationTasksColorInternalDefault As System.Drawing.Color = System.Drawing.Color.FromArgb(112, 48, 160)
    Private m_GanttMiddlePointMarker As DT.Core.DistributionStatistic
    Private m_GanttLowerPTail As Double
    Private m_GanttUpperPTail As Double
    Private m_GanttSemiTransparentColors As Boolean
    Private m_GanttDisplayTaskNames As Boolean
    Private m_GanttDisplayCriticalPath As Boolean


    ''' COMMON TO MULTIPLE GRAPH TYPES  ----------------------------------------
    Private Const COMMON_CATEGORY As String = "Common"
    Private m_XAxisTickLabelOrientation As TextOrientation
#End Region
    ''' <summary>
    ''' Used as a unique identifier for changes to the object - when the object changes, it takes a new GUID.
    ''' </summary>
    Private m_GUID As Guid
#Region "Constructor and Public Methods"


    '''<summary>Builds this <see cref="Galvator.Risk.Main.GraphingPreferences"/> object from the parent preference container.</summary>
    '''<param name="p_Preferences">The application's system <see cref="Galvator.Risk.Main.Preferences"/> container.</param>
    '''<param name="p_UseInternalDefaults">If True, the internal defaults are used instead of the object's persisted set of values.</param>
    Friend Sub New(ByVal p_Preferences As Galvator.Risk.Main.Preferences, Optional ByVal p_UseInternalDefaults As Boolean = False)
        MyBase.New()

        ' The context is kept so ApplyPreferencesToGraph can read
        ' CumulativeDescendingPercentiles from the application-wide preferences, which this
        ' class does not store.
        m_Context = p_Preferences.Context
        ' All graphing values live in a Graphing subkey appended to the path returned by the
        ' parent container.
        m_RegistryPersistencePath = p_Preferences(False) & "\Graphing"

        Dim pStore As DT.Core.PersistenceStore

        If p_UseInternalDefaults Then
            ' The path is Nothing for this store. The default arguments passed in
            ' ReadProperties therefore act as the application's initial values, and changing
            ' one changes what a reset to internal defaults produces.
            pStore = New DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            pStore = New DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.REGISTRY, m_RegistryPersistencePath)
        End If
        ' A new GUID is created on every construction, so two instances built from the same
        ' stored values still have different InternalID values.
        m_GUID = Guid.NewGuid() 'Sets a new guid
        ReadProperties(pStore)
    End Sub

    ''' <summary>Saves the properties to the registry upon changes.</summary>
    Public Sub PersistChanges()
        Dim pStore As DT.Core.PersistenceStore

        ' This always writes to the registry path, even for an instance built with
        ' p_UseInternalDefaults. Persisting such an instance replaces the user's stored values
        ' with the internal defaults.
        pStore = New DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.REGISTRY, m_RegistryPersistencePath)
        WriteProperties(pStore)
        ' The GUID changes only after a successful write. Property setters leave it alone, so
        ' InternalID does not reflect unsaved edits.
        m_GUID = Guid.NewGuid() 'Sets a new guid
    End Sub

#End Region
#Region "Read and Write Routines"
    Private Sub ReadProperties(ByVal p_Store As DT.Core.PersistenceStore)
        ' This rebuilds the colour dictionary before the other values. AutomaticColor,
        ' GraphInputColor and GraphOutputColor all depend on it being populated.
        ReadAutomaticColors(p_Store)
        'DISTRIBUTION PREFERENCES ----------------------------------------
        m_DistPreferredFormat = p_Store.ReadEnum(Of DistDisplayFormat)("PreferredFormat", DISTRIBUTION_CATEGORY, DistDisplayFormat.Automatic)
        m_DistSecondaryAxisOverlay = p_Store.ReadEnum(Of DistSecondaryAxisOverlay)("SecondaryAxisOverlay", DISTRIBUTION_CATEGORY, DistSecondaryAxisOverlay.None)
        ' The stored value -1 means automatic bin counting. Any other value is passed to the
        ' graph as a fixed count.
        m_DistNumHistogramBins = p_Store.ReadValue("NumHistogramBins", DISTRIBUTION_CATEGORY, AUTO_NUM_HISTOGRAM_BINS)
        m_DistDisplayDelimiters = p_Store.ReadValue("DisplayDelimiters", DISTRIBUTION_CATEGORY, True)
        m_DistLeftDelimiter = p_Store.ReadValue("LeftDelimiter", DISTRIBUTION_CATEGORY, 0.05)
        m_DistRightDelimiter = p_Store.ReadValue("RightDelimiter", DISTRIBUTION_CATEGORY, 0.95)
        ' The registry name is "MaxNumDelimitedCurves", not the field name. The value names
        ' and category strings are the stored format, so renaming one drops the user's saved
        ' setting.
        m_DistNumDelimitedCurves = p_Store.ReadValue("MaxNumDelimitedCurves", DISTRIBUTION_CATEGORY, 3)
        m_DistLegendView = p_Store.ReadEnum(Of GraphLegendView)("LegendView", DISTRIBUTION_CATEGORY, GraphLegendView.StatisticsGrid)
        ' AUTOMATIC_TEXT is stored and applied as ordinary text. The graph receives it
        ' unchanged through TableDefinitionString and DefinitionString.
        m_DistLegendTableDefinition = p_Store.ReadValue("LegendTableDefinition", DISTRIBUTION_CATEGORY, AUTOMATIC_TEXT)
        m_DistMarkersEnabled = p_Store.ReadValue("MarkersEnabled", DISTRIBUTION_CATEGORY, True)
        m_DistMarkerDefinition = p_Store.ReadValue("MarkerDefinition", DISTRIBUTION_CATEGORY, AUTOMATIC_TEXT)
        m_DistSuppressNonCumulativeYAxis = p_Store.ReadValue("SuppressNonCumulativeYAxis", DISTRIBUTION_CATEGORY, False)


        'SCATTER PREFERENCES ---------------------------------------------
        m_ScatterDisplayDelimiters = p_Store.ReadValue("DisplayDelimiters", SCATTER_CATEGORY, True)
        m_ScatterLegendView = p_Store.ReadEnum(Of GraphLegendView)("LegendView", SCATTER_CATEGORY, GraphLegendView.StatisticsGrid)

        'TREND PREFERENCES -----------------------------------------------
        m_TrendCenterline = p_Store.ReadEnum(Of SummaryGraphCenterlineStatistic)("Centerline", TREND_CATEGORY, SummaryGraphCenterlineStatistic.Mean)
        m_TrendInnerRange = p_Store.ReadEnum(Of SummaryGraphRange)("InnerRange", TREND_CATEGORY, SummaryGraphRange.P25P75)
        m_TrendOuterRange = p_Store.ReadEnum(Of SummaryGraphRange)("OuterRange", TREND_CATEGORY, SummaryGraphRange.P5P95)
        m_TrendDisplayLegend = p_Store.ReadValue("DisplayLegend", TREND_CATEGORY, True)

        'BOXPLOT PREFERENCES --------------------------------------------
        m_BoxPlotCenterline = p_Store.ReadEnum(Of SummaryGraphCenterlineStatistic)("Centerline", BOXPLOT_CATEGORY, SummaryGraphCenterlineStatistic.Mean)
        m_BoxPlotInnerRange = p_Store.ReadEnum(Of SummaryGraphRange)("InnerRange", BOXPLOT_CATEGORY, SummaryGraphRange.P25P75)
        m_BoxPlotOuterRange = p_Store.ReadEnum(Of SummaryGraphRange)("OuterRange", BOXPLOT_CATEGORY, SummaryGraphRange.P5P95)
        m_BoxPlotDisplayLegend = p_Store.ReadValue("DisplayLegend", BOXPLOT_CATEGORY, True)
        m_BoxPlotDisplayCenterlineLabels = p_Store.ReadValue("DisplayCenterlineLabels", BOXPLOT_CATEGORY, False)
        m_BoxPlotDisplayOutliers = p_Store.ReadValue("DisplayOutliers", BOXPLOT_CATEGORY, True)
        m_BoxPlotLegendView = p_Store.ReadEnum(Of GraphLegendView)("LegendView", BOXPLOT_CATEGORY, GraphLegendView.Simple)

        'LETTER VALUE PREFERENCES ---------------------------------------
        m_LetterValueDisplayLegend = p_Store.ReadValue("DisplayLegend", LETTER_VALUE_CATEGORY, True)
        m_LetterValueDisplayCenterlineLabels = p_Store.ReadValue("DisplayCenterlineLabels", LETTER_VALUE_CATEGORY, False)
        m_LetterValueLegendView = p_Store.ReadEnum(Of GraphLegendView)("LegendView", LETTER_VALUE_CATEGORY, GraphLegendView.Simple)

        'GANTT PREFERENCES -----------------------------------------------
        m_GanttCriticalPathOriginalTasksPattern = p_Store.ReadEnum(Of DT.CoreUI.FillPattern)("OriginalTasksPattern", GANTT_CATEGORY, DT.CoreUI.FillPattern.Transparent)
        m_GanttCriticalPathIterationTasksPattern = p_Store.ReadEnum(Of DT.CoreUI.FillPattern)("IterationTasksPattern", GANTT_CATEGORY, DT.CoreUI.FillPattern.Transparent)
        ' The Gantt outline colours pass False where the automatic colours pass True. Keep
        ' each value's read and write flags the same.
        m_GanttCriticalPathOriginalTasksColor = p_Store.ReadValue("OriginalTasksColor", GANTT_CATEGORY, m_GanttCriticalPathOriginalTasksColorInternalDefault, False)
        m_GanttCriticalPathIterationTasksColor = p_Store.ReadValue("IterationTasksColor", GANTT_CATEGORY, m_GanttCriticalPathIterationTasksColorInternalDefault, False)
        m_GanttMiddlePointMarker = p_Store.ReadEnum(Of DT.Core.DistributionStatistic)("MiddlePointMarker", GANTT_CATEGORY, DT.Core.DistributionStatistic.Median)
        m_GanttLowerPTail = p_Store.ReadValue("LowerPTail", GANTT_CATEGORY, 0.05)
        m_GanttUpperPTail = p_Store.ReadValue("UpperPTail", GANTT_CATEGORY, 0.95)
        m_GanttSemiTransparentColors = p_Store.ReadValue("SemiTransparentColors", GANTT_CATEGORY, True)
        m_GanttDisplayTaskNames = p_Store.ReadValue("DisplayTaskNames", GANTT_CATEGORY, True)
        m_GanttDisplayCriticalPath = p_Store.ReadValue("DisplayCriticalPath", GANTT_CATEGORY, True)

        '-----------------------------------------------------------------   
        m_XAxisTickLabelOrientation = p_Store.ReadEnum(Of TextOrientation)("XAxisTickLabelOrientation", COMMON_CATEGORY, TextOrientation.Vertical)


    End Sub

    Private Sub WriteProperties(ByVal p_Store As DT.Core.PersistenceStore)
        WriteAutomaticColors(p_Store)
        'DISTRIBUTION PREFERENCES ----------------------------------------
        p_Store.WriteValue("PreferredFormat", DISTRIBUTION_CATEGORY, CInt(m_DistPreferredFormat))
        p_Store.WriteValue("SecondaryAxisOverlay", DISTRIBUTION_CATEGORY, CInt(m_DistSecondaryAxisOverlay))
        p_Store.WriteValue("NumHistogramBins", DISTRIBUTION_CATEGORY, m_DistNumHistogramBins)
        p_Store.WriteValue("DisplayDelimiters", DISTRIBUTION_CATEGORY, m_DistDisplayDelimiters)
        p_Store.WriteValue("LeftDelimiter", DISTRIBUTION_CATEGORY, m_DistLeftDelimiter)
        p_Store.WriteValue("RightDelimiter", DISTRIBUTION_CATEGORY, m_DistRightDelimiter)
        p_Store.WriteValue("MaxNumDelimitedCurves", DISTRIBUTION_CATEGORY, m_DistNumDelimitedCurves)
        p_Store.WriteValue("LegendView", DISTRIBUTION_CATEGORY, CInt(m_DistLegendView))
        p_Store.WriteValue("LegendTableDefinition", DISTRIBUTION_CATEGORY, m_DistLegendTableDefinition)
        p_Store.WriteValue("MarkersEnabled", DISTRIBUTION_CATEGORY, m_DistMarkersEnabled)
        p_Store.WriteValue("MarkerDefinition", DISTRIBUTION_CATEGORY, m_DistMarkerDefinition)
        p_Store.WriteValue("SuppressNonCumulativeYAxis", DISTRIBUTION_CATEGORY, m_DistSuppressNonCumulativeYAxis)


        'SCATTER PREFERENCES ---------------------------------------------
        p_Store.WriteValue("DisplayDelimiters", SCATTER_CATEGORY, m_ScatterDisplayDelimiters)
        p_Store.WriteValue("LegendView", SCATTER_CATEGORY, CInt(m_ScatterLegendView))

        'TREND PREFERENCES -----------------------------------------------
        p_Store.WriteValue("Centerline", TREND_CATEGORY, CInt(m_TrendCenterline))
        p_Store.WriteValue("InnerRange", TREND_CATEGORY, CInt(m_TrendInnerRange))
        p_Store.WriteValue("OuterRange", TREND_CATEGORY, CInt(m_TrendOuterRange))
        p_Store.WriteValue("DisplayLegend", TREND_CATEGORY, m_TrendDisplayLegend)


        'BOXPLOT PREFERENCES --------------------------------------------
        p_Store.WriteValue("Centerline", BOXPLOT_CATEGORY, CInt(m_BoxPlotCenterline))
        p_Store.WriteValue("InnerRange", BOXPLOT_CATEGORY, CInt(m_BoxPlotInnerRange))
        p_Store.WriteValue("OuterRange", BOXPLOT_CATEGORY, CInt(m_BoxPlotOuterRange))
        p_Store.WriteValue("DisplayLegend", BOXPLOT_CATEGORY, m_BoxPlotDisplayLegend)
        p_Store.WriteValue("DisplayCenterlineLabels", BOXPLOT_CATEGORY, m_BoxPlotDisplayCenterlineLabels)
        p_Store.WriteValue("DisplayOutliers", BOXPLOT_CATEGORY, m_BoxPlotDisplayOutliers)
        p_Store.WriteValue("LegendView", BOXPLOT_CATEGORY, CInt(m_BoxPlotLegendView))

        'LETTER VALUE PREFERENCES ----------------------------------------
        p_Store.WriteValue("DisplayLegend", LETTER_VALUE_CATEGORY, m_LetterValueDisplayLegend)
        p_Store.WriteValue("DisplayCenterlineLabels", LETTER_VALUE_CATEGORY, m_LetterValueDisplayCenterlineLabels)
        p_Store.WriteValue("LegendView", LETTER_VALUE_CATEGORY, CInt(m_LetterValueLegendView))

        'GANTT PREFERENCES -----------------------------------------------
        p_Store.WriteEnum(Of DT.CoreUI.FillPattern)("OriginalTasksPattern", GANTT_CATEGORY, m_GanttCriticalPathOriginalTasksPattern)
        p_Store.WriteEnum(Of DT.CoreUI.FillPattern)("IterationTasksPattern", GANTT_CATEGORY, m_GanttCriticalPathIterationTasksPattern)
        p_Store.WriteValue("OriginalTasksColor", GANTT_CATEGORY, m_GanttCriticalPathOriginalTasksColor, False)
        p_Store.WriteValue("IterationTasksColor", GANTT_CATEGORY, m_GanttCriticalPathIterationTasksColor, False)
        p_Store.WriteValue("MiddlePointMarker", GANTT_CATEGORY, CInt(m_GanttMiddlePointMarker))
        p_Store.WriteValue("LowerPTail", GANTT_CATEGORY, m_GanttLowerPTail)
        p_Store.WriteValue("UpperPTail", GANTT_CATEGORY, m_GanttUpperPTail)
        p_Store.WriteValue("SemiTransparentColors", GANTT_CATEGORY, m_GanttSemiTransparentColors)
        p_Store.WriteValue("DisplayTaskNames", GANTT_CATEGORY, m_GanttDisplayTaskNames)
        p_Store.WriteValue("DisplayCriticalPath", GANTT_CATEGORY, m_GanttDisplayCriticalPath)

        '-----------------------------------------------------------------
        p_Store.WriteValue("XAxisTickLabelOrientation", COMMON_CATEGORY, CInt(m_XAxisTickLabelOrientation))

    End Sub
#End Region

#Region "Automatic Graph Color Routines"

    '''<summary>Gets or sets an automatic or "standard" color setting based on the <see cref="AutomaticGraphColor"/> enumeration.</summary>
    '''<param name="p_Item">Represents a color that is utilized in a generic context (for instance, the color for simulated output).</param>
    '''<param name="p_GetInternalDefault">If <b>True</b>, the application's initial color setting is returned.</param>
    '''<remarks>Initial colors will never be saved - they are always read-only.</remarks>
    Default Public Property AutomaticColor(ByVal p_Item As AutomaticGraphColor, Optional ByVal p_GetInternalDefault As Boolean = False) As System.Drawing.Color
        Get
            If p_GetInternalDefault Then
                Return Me.AutomaticColorInternalDefault(p_Item)
            Else
                ' A value that is not a defined AutomaticGraphColor member has no entry, so
                ' the dictionary indexer throws KeyNotFoundException.
                Return m_StandardColors(p_Item)
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Only the current colours can be changed. Asking to set the internal default
            ' throws, because those values come from the fixed table in
            ' AutomaticColorInternalDefault.
            If p_GetInternalDefault Then Throw New InvalidOperationException("You can't set the standard color internal defaults.")
            ' The indexer assignment adds the key if it is missing and otherwise replaces its
            ' value. The change reaches the registry only through PersistChanges.
            m_StandardColors(p_Item) = Value
        End Set
    End Property

    '''<summary>Returns the initial default <see cref="System.Drawing.Color"/> for an item on a graph or other application context.</summary>
    '''<param name="p_Item">Represents a color that is utilized in a generic context (for instance, the color for simulated output.</param>
    Private ReadOnly Property AutomaticColorInternalDefault(ByVal p_Item As AutomaticGraphColor) As System.Drawing.Color
        Get
            Select Case p_Item
                Case AutomaticGraphColor.DistSimulatedOutput
                    Return System.Drawing.Color.FromArgb(220, 20, 60)
                Case AutomaticGraphColor.DistSimulatedInput
                    Return System.Drawing.Color.FromArgb(0, 0, 255)
                Case AutomaticGraphColor.DistInputOverlay
                    Return System.Drawing.Color.Black
                Case AutomaticGraphColor.DistTheoreticalDistribution
                    Return System.Drawing.Color.FromArgb(0, 0, 255)
                Case AutomaticGraphColor.DistRISKOptimizerOriginal
                    Return System.Drawing.Color.FromArgb(89, 89, 89)
                Case AutomaticGraphColor.TornadoSensitivityBarPrimary
                    Return System.Drawing.Color.FromArgb(220, 20, 60)
                Case AutomaticGraphColor.TornadoSensitivityBarComplementary
                    Return System.Drawing.Color.FromArgb(0, 0, 255)
                Case AutomaticGraphColor.TornadoScenarioBar
                    Return System.Drawing.Color.FromArgb(220, 20, 60)
                Case AutomaticGraphColor.ScatterNormal
                    Return System.Drawing.Color.FromArgb(220, 20, 60)
                Case AutomaticGraphColor.ScatterHighlightPrimary
                    Return System.Drawing.Color.FromArgb(15, 36, 62)
                Case AutomaticGraphColor.ScatterHighlightSecondary
                    Return System.Drawing.Color.FromArgb(79, 97, 40)
                Case AutomaticGraphColor.TrendCenterline
                    Return System.Drawing.Color.Black
                Case AutomaticGraphColor.TrendInnerBand
                    Return System.Drawing.Color.FromArgb(165, 165, 165)
                Case AutomaticGraphColor.TrendOuterBand
                    Return System.Drawing.Color.FromArgb(216, 216, 216)
                Case AutomaticGraphColor.TrendSamplePath
                    Return System.Drawing.Color.FromArgb(220, 20, 60)
                Case AutomaticGraphColor.TrendHistoricalData
                    Return System.Drawing.Color.FromArgb(0, 0, 255)
                Case AutomaticGraphColor.Boxplot
                    Return System.Drawing.Color.FromArgb(220, 20, 60)
                Case AutomaticGraphColor.LetterValue
                    Return System.Drawing.Color.FromArgb(220, 20, 60)


                ' An alpha of 195 out of 255 makes these Gantt fills about 76% opaque (195 /
                ' 255 ≈ 0.76). The dependency lines below use the three-argument form and are
                ' fully opaque.
                Case AutomaticGraphColor.GanttSummaryTaskStandardOriginal       'Alpha 195
                    Return System.Drawing.Color.FromArgb(195, 147, 147, 147)
                Case AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal    'Alpha 195
                    Return System.Drawing.Color.FromArgb(195, 78, 138, 200)
                ' Standard and probabilistic members share one colour wherever they appear
                ' together in a single Case.
                Case AutomaticGraphColor.GanttSummaryTaskStandardIteration, AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration
                    Return System.Drawing.Color.FromArgb(195, 117, 192, 117)  'Alpha 195
                Case AutomaticGraphColor.GanttTaskStandardOriginal, AutomaticGraphColor.GanttTaskProbabilisticOriginal
                    Return System.Drawing.Color.FromArgb(195, 179, 198, 224) 'Alpha 195
                Case AutomaticGraphColor.GanttTaskStandardIteration, AutomaticGraphColor.GanttTaskProbabilisticIteration
                    Return System.Drawing.Color.FromArgb(195, 130, 182, 162)  'Alpha 195
                Case AutomaticGraphColor.GanttTaskBaselineOriginal
                    Return System.Drawing.Color.FromArgb(195, 179, 198, 224)  'Alpha 195
                Case AutomaticGraphColor.GanttTaskProbabilisticBar
                    Return System.Drawing.Color.FromArgb(195, 105, 105, 105) 'Alpha 195
                Case AutomaticGraphColor.GanttTaskProbabilisticTails
                    Return System.Drawing.Color.FromArgb(195, 237, 91, 95)
                Case AutomaticGraphColor.GanttTaskProbabilisticMarkers
                    Return System.Drawing.Color.FromArgb(195, 237, 91, 95)
                Case AutomaticGraphColor.GanttDependencyLineOriginal
                    Return System.Drawing.Color.FromArgb(154, 154, 166)
                Case AutomaticGraphColor.GanttDependencyLineIteration
                    Return System.Drawing.Color.FromArgb(154, 154, 166)

                ' Any member not listed above starts as black.
                Case Else
                    Return System.Drawing.Color.Black
            End Select
        End Get
    End Property

    '''<summary>Opens the registry path to read the automatic graph colors and their values.</summary>
    Private Sub ReadAutomaticColors(ByVal p_Store As DT.Core.PersistenceStore)
        'This re-sets the collection of colors to the standard items shown in the user interface.
        m_StandardColors = New Dictionary(Of AutomaticGraphColor, System.Drawing.Color)
        ' Every member of AutomaticGraphColor gets an entry, so the indexer read on the
        ' current colours never misses for a defined member. Members must have distinct
        ' numeric values, because GetValues returns aliases twice and Add would then throw on
        ' the duplicate key.
        For Each pItem As AutomaticGraphColor In System.Enum.GetValues(GetType(AutomaticGraphColor))
            Dim pDefault As System.Drawing.Color = Me.AutomaticColorInternalDefault(pItem)
            ' The registry value name is the enum member name under the "Colors" category.
            ' Renaming a member loses the user's saved colour, and that item falls back to
            ' AutomaticColorInternalDefault.
            Dim pColor As System.Drawing.Color = p_Store.ReadValue(pItem.ToString, "Colors", pDefault, True)
            m_StandardColors.Add(pItem, pColor)
        Next

    End Sub

    '''<summary>Opens the registry path to write the automatic graph colors and their values.</summary>
    Private Sub WriteAutomaticColors(ByVal p_Store As DT.Core.PersistenceStore)
        For Each pColorPair As KeyValuePair(Of AutomaticGraphColor, System.Drawing.Color) In m_StandardColors
            ' The trailing True flag matches the one used in ReadAutomaticColors. Read and
            ' write must pass the same flag for these colours.
            p_Store.WriteValue(pColorPair.Key.ToString, "Colors", pColorPair.Value, True)
        Next
    End Sub

#End Region

#Region "Property Routines"

#Region "Shared Properties"

    '''<summary>Gets the color used by simulation outputs.</summary>
    '''<remarks>Generally used for non-ranging graph types and the assignment of automatic colors.</remarks>
    Public ReadOnly Property GraphOutputColor() As System.Drawing.Color
        Get
            ' This is the same entry as the DistSimulatedOutput automatic colour, so changing
            ' that entry changes this value too.
            Return Me.AutomaticColor(AutomaticGraphColor.DistSimulatedOutput)
        End Get
    End Property

    '''<summary>Gets the color used by simulation inputs.</summary>
    '''<remarks>Generally used for non-ranging graph types and the assignment of automatic colors.</remarks>
    Public ReadOnly Property GraphInputColor() As System.Drawing.Color
        Get
            Return Me.AutomaticColor(AutomaticGraphColor.DistSimulatedInput)
        End Get
    End Property

#End Region

#Region "Distribution Properties"

    '''<summary>Gets or sets the preferred format for optimal display of a distribution graph.  This property overrides any other automatic display mechanisms.</summary>
    Public Property DistPreferredFormat() As DistDisplayFormat
        Get
            Return m_DistPreferredFormat
        End Get
        Set(ByVal Value As DistDisplayFormat)
            ' IsDefined rejects numeric values that are not declared members, which can reach
            ' an enum-typed parameter through a cast.
            If System.Enum.IsDefined(GetType(DistDisplayFormat), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphPreferredDistributionFormat")
            End If
            m_DistPreferredFormat = Value
        End Set
    End Property

    '''<summary>Gets or sets the desired secondary axis overlay for distribution graphs.</summary>
    Public Property DistSecondaryAxisOverlay() As DistSecondaryAxisOverlay
        Get
            Return m_DistSecondaryAxisOverlay
        End Get
        Set(ByVal Value As DistSecondaryAxisOverlay)
            If System.Enum.IsDefined(GetType(DistSecondaryAxisOverlay), Value) = False Then
                Throw New ArgumentOutOfRangeException("DistributionSecondaryAxisOverlay")
            End If
            m_DistSecondaryAxisOverlay = Value
        End Set
    End Property


    '''<summary>Gets or sets the number of histogram bins used for non-delimited Distribution if automatic bin counting is not designated.</summary>
    Public Property DistNumHistogramBins() As Integer
        Get
            Return m_DistNumHistogramBins
        End Get
        Set(ByVal Value As Integer)
            ' Accepts either AUTO_NUM_HISTOGRAM_BINS or a count from 2 to 200 inclusive. For
            ' example, -1 and 200 are accepted, while 0, 1 and 201 throw. ReadProperties
            ' assigns the field directly, so this check covers only values set through the
            ' property.
            If Not (Value = AUTO_NUM_HISTOGRAM_BINS) And (Value < MIN_NUM_HISTOGRAM_BINS Or Value > MAX_NUM_HISTOGRAM_BINS) Then
                Throw New ArgumentOutOfRangeException("GraphNumHistogramBins")
            End If
            m_DistNumHistogramBins = Value

        End Set
    End Property

    '''<summary>Gets or sets whether probability delimiters are automatically displayed.</summary>
    Public Property DistDisplayDelimiters() As Boolean
        Get
            Return m_DistDisplayDelimiters
        End Get
        Set(ByVal Value As Boolean)
            m_DistDisplayDelimiters = Value

        End Set
    End Property

    '''<summary>Gets or sets the left delimiter probability automatically set when a distribution delimiter is activated.</summary>
    Public Property DistLeftDelimiter() As Double
        Get
            Return m_DistLeftDelimiter
        End Get
        Set(ByVal Value As Double)
            ' The bounds are inclusive, so 0 and 1 are both accepted. The left delimiter is
            ' not compared with the right one here.
            If Value < 0 Or Value > 1 Then
                Throw New ArgumentOutOfRangeException("GraphLeftDelimiter")
            End If
            m_DistLeftDelimiter = Value

        End Set
    End Property

    '''<summary>Gets or sets the right delimiter probability automatically set when a distribution delimiter is activated.</summary>
    Public Property DistRightDelimiter() As Double
        Get
            Return m_DistRightDelimiter
        End Get
        Set(ByVal Value As Double)
            If Value < 0 Or Value > 1 Then
                Throw New ArgumentOutOfRangeException("GraphRightDelimiter")
            End If
            m_DistRightDelimiter = Value

        End Set
    End Property

    '''<summary>Gets or sets the maximum number of displayed curves in a Distribution graph.</summary>
    '''<remarks>Curves are arranged in descending order from the highest-ranked curve.</remarks>
    Public Property DistNumDelimitedCurves() As Integer
        Get
            Return m_DistNumDelimitedCurves
        End Get
        Set(ByVal Value As Integer)
            ' Zero is accepted. The upper limit is MAX_NUM_DELIMITED_CURVES (10).
            If Value < 0 Or Value > MAX_NUM_DELIMITED_CURVES Then
                Throw New ArgumentOutOfRangeException("GraphNumDelimitedCurves")
            End If
            m_DistNumDelimitedCurves = Value

        End Set
    End Property

    '''<summary>Gets or sets the active information panel for a Distribution graph's legend.</summary>
    Public Property DistLegendView() As GraphLegendView
        Get
            Return m_DistLegendView
        End Get
        Set(ByVal Value As GraphLegendView)
            If System.Enum.IsDefined(GetType(GraphLegendView), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphLegendView")
            End If
            m_DistLegendView = Value

        End Set
    End Property

    '''<summary>Gets the distribution legend view as the string expected by the .NET interface.</summary>
    Public ReadOnly Property DistLegendViewString() As String
        Get
            ' OutliersGrid has no case here and falls into Case Else, which returns "None".
            Select Case m_DistLegendView
                Case GraphLegendView.Simple
                    Return "Legend"
                Case GraphLegendView.StatisticsTable
                    Return "StatsLegend"
                Case GraphLegendView.StatisticsGrid
                    Return "Statistics"
                Case GraphLegendView.DataGrid
                    Return "Data"
                Case GraphLegendView.None
                    Return "None"
                Case Else
                    Return "None"
            End Select

        End Get
    End Property

    '''<summary>Gets or sets the custom table string for Distribution legend.</summary>
    Public Property DistLegendTableDefinition() As String
        Get
            Return m_DistLegendTableDefinition
        End Get
        Set(ByVal Value As String)
            m_DistLegendTableDefinition = Value

        End Set
    End Property

    '''<summary>Gets or sets whether legend markers can be displayed on Distribution graphs.</summary>
    Public Property DistMarkersEnabled() As Boolean
        Get
            Return m_DistMarkersEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_DistMarkersEnabled = Value

        End Set
    End Property

    '''<summary>Gets or sets the distribution interval marker definition string (CSV format) that can be displayed in the legend.</summary>
    Public Property DistMarkerDefinition() As String
        Get
            Return m_DistMarkerDefinition
        End Get
        Set(ByVal Value As String)
            m_DistMarkerDefinition = Value

        End Set
    End Property

    '''<summary>Gets or sets whether non-cumulative y-axes should be suppressed by default.</summary>
    Public Property DistSuppressNonCumulativeYAxis() As Boolean
        Get
            Return m_DistSuppressNonCumulativeYAxis
        End Get
        Set(ByVal Value As Boolean)
            m_DistSuppressNonCumulativeYAxis = Value

        End Set
    End Property

    ''' <summary>
    ''' Value used as a unique identifier for changes to the object - when the object changes, it takes a new GUID.
    ''' Can be used to identify that the value has actually changed and to take action only when necessary.
    ''' </summary>
    Public ReadOnly Property InternalID As Guid
        Get
            ' Callers can compare this value with one they saved earlier and redo work only
            ' when it differs. It changes on construction and after each PersistChanges.
            Return m_GUID
        End Get

    End Property
#End Region

#Region "Scatter Gram Preferences"
    '''<summary>Gets or sets whether scatter graphs show delimiter markers.</summary>
    Public Property ScatterDisplayDelimiters() As Boolean
        Get
            Return m_ScatterDisplayDelimiters
        End Get
        Set(ByVal Value As Boolean)
            m_ScatterDisplayDelimiters = Value

        End Set
    End Property

    '''<summary>Gets or sets the active information panel for a Scatter graph's legend.</summary>
    Public Property ScatterLegendView() As GraphLegendView
        Get
            Return m_ScatterLegendView
        End Get
        Set(ByVal Value As GraphLegendView)
            If System.Enum.IsDefined(GetType(GraphLegendView), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphLegendView")
            End If
            m_ScatterLegendView = Value

        End Set
    End Property

    '''<summary>Gets the Scatter legend view as the string expected by the .NET interface.</summary>
    Public ReadOnly Property ScatterLegendViewString() As String
        Get
            Select Case m_ScatterLegendView
                Case GraphLegendView.Simple
                    Return "Legend"
                Case GraphLegendView.StatisticsTable
                    Return "StatsLegend"
                Case GraphLegendView.StatisticsGrid
                    Return "Statistics"
                Case GraphLegendView.DataGrid
                    Return "Data"
                Case GraphLegendView.None
                    Return "None"
                Case Else
                    Return "None"
            End Select

        End Get
    End Property

#End Region

#Region "Trend Preferences"
    '''<summary>Gets or sets the centerline statistic for trend graphs.</summary>
    Public Property TrendCenterline() As SummaryGraphCenterlineStatistic
        Get
            Return m_TrendCenterline
        End Get
        Set(ByVal Value As SummaryGraphCenterlineStatistic)
            If System.Enum.IsDefined(GetType(SummaryGraphCenterlineStatistic), Value) = False Then
                Throw New ArgumentOutOfRangeException("TrendCenterline")
            End If
            m_TrendCenterline = Value

        End Set
    End Property

    '''<summary>Gets or sets the inner percentile range for trend graphs.</summary>
    Public Property TrendInnerRange() As SummaryGraphRange
        Get
            Return m_TrendInnerRange
        End Get
        Set(ByVal Value As SummaryGraphRange)
            If System.Enum.IsDefined(GetType(SummaryGraphRange), Value) = False Then
                Throw New ArgumentOutOfRangeException("TrendInnerRange")
            End If
            m_TrendInnerRange = Value

        End Set
    End Property

    '''<summary>Gets or sets the outer percentile range for trend graphs.</summary>
    Public Property TrendOuterRange() As SummaryGraphRange
        Get
            Return m_TrendOuterRange
        End Get
        Set(ByVal Value As SummaryGraphRange)
            If System.Enum.IsDefined(GetType(SummaryGraphRange), Value) = False Then
                Throw New ArgumentOutOfRangeException("TrendOuterRange")
            End If
            m_TrendOuterRange = Value

        End Set
    End Property

    '''<summary>Gets or sets whether a Trend graph's legend should be shown by default.</summary>
    Public Property TrendDisplayLegend() As Boolean
        Get
            Return m_TrendDisplayLegend
        End Get
        Set(ByVal Value As Boolean)
            m_TrendDisplayLegend = Value

        End Set
    End Property

#End Region

#Region "Box Plot Preferences"
    '''<summary>Gets or sets the default centerline statistic for the Boxplot graph type.</summary>
    Public Property BoxPlotCenterline() As SummaryGraphCenterlineStatistic
        Get
            Return m_BoxPlotCenterline
        End Get
        Set(ByVal Value As SummaryGraphCenterlineStatistic)
            If System.Enum.IsDefined(GetType(SummaryGraphCenterlineStatistic), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphBoxPlotCenterline")
            End If
            m_BoxPlotCenterline = Value

        End Set
    End Property

    '''<summary>Gets or sets the inner (box) percentile range for a Boxplot graph.</summary>
    Public Property BoxPlotInnerRange() As SummaryGraphRange
        Get
            Return m_BoxPlotInnerRange
        End Get
        Set(ByVal Value As SummaryGraphRange)
            If System.Enum.IsDefined(GetType(SummaryGraphRange), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphBoxPlotInnerRange")
            End If
            ' SD1, SD2 and SD3 are rejected here, even though the Trend ranges accept them.
            ' Only the percentile members get through to the cast into SummaryPercentileRange
            ' when the preferences are applied.
            If Value = SummaryGraphRange.SD1 Or Value = SummaryGraphRange.SD2 Or Value = SummaryGraphRange.SD3 Then
                Throw New ArgumentOutOfRangeException("GraphBoxPlotInnerRange")
            End If

            m_BoxPlotInnerRange = Value

        End Set
    End Property

    '''<summary>Gets or sets the outer (whisker) percentile range for a Boxplot graph.</summary>
    Public Property BoxPlotOuterRange() As SummaryGraphRange
        Get
            Return m_BoxPlotOuterRange
        End Get
        Set(ByVal Value As SummaryGraphRange)
            If System.Enum.IsDefined(GetType(SummaryGraphRange), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphBoxPlotOuterRange")
            End If
            If Value = SummaryGraphRange.SD1 Or Value = SummaryGraphRange.SD2 Or Value = SummaryGraphRange.SD3 Then
                Throw New ArgumentOutOfRangeException("GraphBoxPlotOuterRange")
            End If

            m_BoxPlotOuterRange = Value

        End Set
    End Property

    '''<summary>Gets or sets whether a Boxplot graph's legend should be shown by default.</summary>
    Public Property BoxPlotDisplayLegend() As Boolean
        Get
            Return m_BoxPlotDisplayLegend
        End Get
        Set(ByVal Value As Boolean)
            m_BoxPlotDisplayLegend = Value

        End Set
    End Property

    '''<summary>Gets or sets whether centerline values for Boxplot graphs are displayed.</summary>
    Public Property BoxPlotDisplayCenterlineLabels() As Boolean
        Get
            Return m_BoxPlotDisplayCenterlineLabels
        End Get
        Set(ByVal Value As Boolean)
            m_BoxPlotDisplayCenterlineLabels = Value

        End Set
    End Property

    '''<summary>Gets or sets whether Boxplot outliers are displayed.</summary>
    Public Property BoxPlotDisplayOutliers() As Boolean
        Get
            Return m_BoxPlotDisplayOutliers
        End Get
        Set(ByVal Value As Boolean)
            m_BoxPlotDisplayOutliers = Value

        End Set
    End Property

    '''<summary>Gets or sets the active information panel for a Box Plot graph's legend.</summary>
    Public Property BoxPlotLegendView() As GraphLegendView
        Get
            Return m_BoxPlotLegendView
        End Get
        Set(ByVal Value As GraphLegendView)
            If System.Enum.IsDefined(GetType(GraphLegendView), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphLegendView")
            End If
            m_BoxPlotLegendView = Value

        End Set
    End Property

    '''<summary>Gets the box plot legend view as the string expected by the .NET interface.</summary>
    Public ReadOnly Property BoxPlotLegendViewString() As String
        Get
            ' Box plots map OutliersGrid to "Outliers". StatisticsTable and DataGrid have no
            ' case and become "None".
            Select Case m_BoxPlotLegendView
                Case GraphLegendView.Simple
                    Return "Legend"
                Case GraphLegendView.StatisticsGrid
                    Return "Statistics"
                Case GraphLegendView.OutliersGrid
                    Return "Outliers"
                Case GraphLegendView.None
                    Return "None"
                Case Else
                    Return "None"
            End Select
        End Get
    End Property
#End Region

#Region "Letter Value Preferences"
    '''<summary>Gets or sets whether a Letter Value graph's legend should be shown by default.</summary>
    Public Property LetterValueDisplayLegend() As Boolean
        Get
            Return m_LetterValueDisplayLegend
        End Get
        Set(ByVal Value As Boolean)
            m_LetterValueDisplayLegend = Value

        End Set
    End Property
    '''<summary>Gets or sets whether centerline values for Letter Value graphs are displayed.</summary>
    Public Property LetterValueDisplayCenterlineLabels() As Boolean
        Get
            Return m_LetterValueDisplayCenterlineLabels
        End Get
        Set(ByVal Value As Boolean)
            m_LetterValueDisplayCenterlineLabels = Value

        End Set
    End Property

    '''<summary>Gets or sets the active information panel for a Letter Value graph's legend.</summary>
    Public Property LetterValueLegendView() As GraphLegendView
        Get
            Return m_LetterValueLegendView
        End Get
        Set(ByVal Value As GraphLegendView)
            If System.Enum.IsDefined(GetType(GraphLegendView), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphLegendView")
            End If
            m_LetterValueLegendView = Value

        End Set
    End Property

    '''<summary>Gets the letter value legend view as the string expected by the .NET interface.</summary>
    Public ReadOnly Property LetterValueLegendViewString() As String
        Get
            ' This mapping matches BoxPlotLegendViewString, so StatisticsTable and DataGrid
            ' also become "None" here.
            Select Case m_LetterValueLegendView
                Case GraphLegendView.Simple
                    Return "Legend"
                Case GraphLegendView.StatisticsGrid
                    Return "Statistics"
                Case GraphLegendView.OutliersGrid
                    Return "Outliers"
                Case GraphLegendView.None
                    Return "None"
                Case Else
                    Return "None"
            End Select
        End Get
    End Property
#End Region

#Region "Gantt Graph Properties"

    '''<summary>Gets or sets the default pattern assigned to critical tasks in the completion plan (when selected).</summary>
    Public Property GanttCriticalPathOriginalTasksPattern() As DT.CoreUI.FillPattern
        Get
            Return m_GanttCriticalPathOriginalTasksPattern
        End Get
        Set(ByVal Value As DT.CoreUI.FillPattern)
            ' The pattern is stored without validation and persisted through WriteEnum.
            m_GanttCriticalPathOriginalTasksPattern = Value

        End Set
    End Property


    '''<summary>Gets or sets the default pattern assigned to critical tasks in an iteration (when selected).</summary>
    Public Property GanttCriticalPathIterationTasksPattern() As DT.CoreUI.FillPattern
        Get
            Return m_GanttCriticalPathIterationTasksPattern
        End Get
        Set(ByVal Value As DT.CoreUI.FillPattern)
            m_GanttCriticalPathIterationTasksPattern = Value

        End Set
    End Property

    '''<summary>Gets or sets the default color assigned to the completion plan critical tasks outline in a Gantt plan.</summary>
    Public Property GanttCriticalPathOriginalTasksColor(Optional ByVal p_InternalDefault As Boolean = False) As System.Drawing.Color
        Get
            ' The getter can return the fixed internal default. The setter ignores
            ' p_InternalDefault and always changes the current colour, unlike the indexer,
            ' which throws in that case.
            If p_InternalDefault Then
                Return m_GanttCriticalPathOriginalTasksColorInternalDefault
            Else
                Return m_GanttCriticalPathOriginalTasksColor
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_GanttCriticalPathOriginalTasksColor = Value

        End Set
    End Property

    '''<summary>Gets or sets the default color assigned to the iteration critical tasks outlines in a Gantt plan.</summary>
    Public Property GanttCriticalPathIterationTasksColor(Optional ByVal p_InternalDefault As Boolean = False) As System.Drawing.Color
        Get
            ' This works the same way as the original-tasks colour. True returns the fixed
            ' default, and the setter ignores the flag.
            If p_InternalDefault Then
                Return m_GanttCriticalPathIterationTasksColorInternalDefault
            Else
                Return m_GanttCriticalPathIterationTasksColor
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_GanttCriticalPathIterationTasksColor = Value

        End Set
    End Property

    '''<summary>Gets or sets the statistic used as the middle point marker in Gantt graphs by default.</summary>
    Public Property GanttMiddlePointMarker() As DT.Core.DistributionStatistic
        Get
            Return m_GanttMiddlePointMarker
        End Get
        Set(ByVal Value As DT.Core.DistributionStatistic)
            ' No IsDefined check is made here, so any numeric DistributionStatistic value is
            ' stored.
            m_GanttMiddlePointMarker = Value

        End Set
    End Property

    '''<summary>Gets or sets the lower P-tail value used by a Gantt Graph.</summary>
    Public Property GanttLowerPTail() As Double
        Get
            Return m_GanttLowerPTail
        End Get
        Set(ByVal Value As Double)
            ' No range check is applied, unlike the distribution delimiters. Any Double is
            ' stored and written back as given.
            m_GanttLowerPTail = Value

        End Set
    End Property

    '''<summary>Gets or sets the upper P-tail value used by a Gantt Graph.</summary>
    Public Property GanttUpperPTail() As Double
        Get
            Return m_GanttUpperPTail
        End Get
        Set(ByVal Value As Double)
            m_GanttUpperPTail = Value

        End Set
    End Property

    '''<summary>Gets or sets whether Gantt tasks and summary tasks display transparent background colors by default.</summary>
    Public Property GanttSemiTransparentColors() As Boolean
        Get
            Return m_GanttSemiTransparentColors
        End Get
        Set(ByVal Value As Boolean)
            m_GanttSemiTransparentColors = Value

        End Set
    End Property

    '''<summary>Gets or sets whether Gantt tasks and summary tasks display the task names within the chart area.</summary>
    Public Property GanttDisplayTaskNames() As Boolean
        Get
            Return m_GanttDisplayTaskNames
        End Get
        Set(ByVal Value As Boolean)
            m_GanttDisplayTaskNames = Value

        End Set
    End Property

    '''<summary>Gets or sets whether Gantt tasks and summary tasks display the critical path by default.</summary>
    Public Property GanttDisplayCriticalPath() As Boolean
        Get
            Return m_GanttDisplayCriticalPath
        End Get
        Set(ByVal Value As Boolean)
            m_GanttDisplayCriticalPath = Value

        End Set
    End Property

#End Region

#Region "Common to Multiple Graph Types"

    '''<summary>Gets or sets the default orientation of the Tick Labels on the category (X) axis.</summary>
    Public Property XAxisTickLabelOrientation() As TextOrientation
        Get
            Return m_XAxisTickLabelOrientation
        End Get
        Set(ByVal Value As TextOrientation)
            If System.Enum.IsDefined(GetType(TextOrientation), Value) = False Then
                Throw New ArgumentOutOfRangeException("GraphXAxisTickLabelOrientation")
            End If
            m_XAxisTickLabelOrientation = Value

        End Set
    End Property

#End Region

#End Region

#Region " App Preference Routines"

    '''<summary>Applies the object's preferences to a <see cref="DT.Graphing.Graph"/>.</summary>
    Public Sub ApplyPreferencesToGraph(ByVal p_Graph As DT.Graphing.Graph)
        '-----------------------------------------------------------------
        ' Applies Options dialog defaults to this graph, overriding 
        ' any stored settings saved in the control when it was
        ' exported to this environment/application.  
        '-----------------------------------------------------------------

        'Set properties shared between graph types
        p_Graph.CumulativeDescendingPercentiles = m_Context.Preferences.CumulativeDescendingPercentiles
        ' This is one assignment, not two. The right-hand "=" is a comparison, so
        ' ForceHorizontalTickLabels is True only for TextOrientation.Horizontal and False for
        ' every other orientation.
        p_Graph.XAxis.ForceHorizontalTickLabels = m_XAxisTickLabelOrientation = TextOrientation.Horizontal

        ' Only the first matching branch runs, so a graph type that derives from two of these
        ' classes receives only the earlier type's preferences. Other graph types get only the
        ' shared settings set above.
        If TypeOf p_Graph Is DT.Graphing.DistributionGraph Then
            Me.ApplyApplicationDefaultsToGraph_Distribution(DirectCast(p_Graph, DT.Graphing.DistributionGraph))
        ElseIf TypeOf p_Graph Is DT.Graphing.ScatterGraph Then
            Me.ApplyGraphPreferences_Scatter(DirectCast(p_Graph, DT.Graphing.ScatterGraph))
        ElseIf TypeOf p_Graph Is DT.Graphing.SummaryTrendGraph Then
            Me.ApplyGraphPreferences_SummaryTrend(DirectCast(p_Graph, DT.Graphing.SummaryTrendGraph))
        ElseIf TypeOf p_Graph Is DT.Graphing.SummaryBoxWhiskerGraph Then
            Me.ApplyGraphPreferences_SummaryBoxPlot(DirectCast(p_Graph, DT.Graphing.SummaryBoxWhiskerGraph))
        ElseIf TypeOf p_Graph Is DT.Graphing.SummaryLetterValueGraph Then
            Me.ApplyGraphPreferences_SummaryLetterValue(DirectCast(p_Graph, DT.Graphing.SummaryLetterValueGraph))
        End If
    End Sub

    '''<summary>Applies the Distribution-specific preferences to a distribution graph.</summary>
    '''<param name="p_Graph">The specific <see cref="DT.Graphing.DistributionGraph"/> to modify.</param>
    Private Sub ApplyApplicationDefaultsToGraph_Distribution(ByVal p_Graph As DT.Graphing.DistributionGraph)
        Dim pGraph As DistributionGraph
        Dim pCurve As GraphCurve

        pGraph = p_Graph

        ' Only simulated input and output curves are recoloured. Curves with any other
        ' classification keep their existing automatic colour.
        For Each thisCurve As DT.Graphing.GraphCurve In CType(p_Graph, DT.Graphing.Graph).Curves
            pCurve = CType(thisCurve, GraphCurve)

            Select Case pCurve.Classification

                Case CurveClassification.Input
                    ' Input and output curves take their colours from the automatic colour
                    ' table, not from anything stored with the graph.
                    pCurve.AutomaticColor = Me.GraphInputColor
                Case CurveClassification.Output
                    pCurve.AutomaticColor = Me.GraphOutputColor
            End Select
        Next

        pGraph.SuppressNonCumulativeYAxis = m_DistSuppressNonCumulativeYAxis
        ' DistDisplayFormat is converted to DistributionDisplayFormat by numeric value, not by
        ' name. Both enums must keep matching values for every member, or the graph gets a
        ' different format from the one the user picked. CByte also needs each value to be
        ' between 0 and 255.
        pGraph.DistributionDisplayFormat = CType(CByte(m_DistPreferredFormat), DistributionDisplayFormat)
        ' This converts by number in the same way, so every DistSecondaryAxisOverlay value
        ' must equal the matching DistributionSecondaryAxisDisplay value.
        pGraph.SecondaryAxisDisplay = CType(CByte(m_DistSecondaryAxisOverlay), DistributionSecondaryAxisDisplay)

        'how many bins?
        Dim pNumBins As Int16
        ' CShort converts the stored count to Int16. The setter's range of -1 or 2 to 200 fits
        ' easily.
        pNumBins = CShort(m_DistNumHistogramBins)
        ' When automatic, only NumBinsIsAutomatic is set and NumBins is left as the graph
        ' already had it.
        If pNumBins = AUTO_NUM_HISTOGRAM_BINS Then
            pGraph.HistogramOptions.NumBinsIsAutomatic = True
        Else
            pGraph.HistogramOptions.NumBins = pNumBins
        End If

        'markers
        pGraph.Markers.Visible = m_DistMarkersEnabled
        ' Markers are made visible or hidden first, and then the definition string is
        ' replaced, even when markers are hidden.
        pGraph.Markers.DefinitionString = m_DistMarkerDefinition

        'Delimiters
        Dim pDelimiters As DistributionDelimiterCollection = CType(pGraph.Delimiters, DistributionDelimiterCollection)
        ' CByte needs a value from 0 to 255, and the setter keeps this count between 0 and
        ' MAX_NUM_DELIMITED_CURVES.
        pDelimiters.NumDelimitedCurves = CByte(m_DistNumDelimitedCurves)
        ' The left and right probabilities are applied as stored. Each setter checks only that
        ' its own value is between 0 and 1 inclusive.
        pDelimiters.SetPValues(m_DistLeftDelimiter, m_DistRightDelimiter, Nothing)
        ' Visibility is set after the counts and probabilities, so the delimiters shown
        ' already carry the preferred values.
        pDelimiters.Visible = m_DistDisplayDelimiters

        ' The legend view is passed to the graph as text. GraphLegendView members without a
        ' mapping in DistLegendViewString arrive as "None".
        pGraph.Legend.InfoPanelActiveView = Me.DistLegendViewString
        pGraph.Legend.TableDefinitionString = m_DistLegendTableDefinition

    End Sub

    '''<summary>Applies the scatter-specific preferences to a scatter graph.</summary>
    '''<param name="p_Graph">The specific <see cref="DT.Graphing.ScatterGraph"/> to modify.</param>
    Private Sub ApplyGraphPreferences_Scatter(ByVal p_Graph As DT.Graphing.ScatterGraph)
        For Each thisCurve As DT.Graphing.GraphCurve In CType(p_Graph, DT.Graphing.Graph).Curves
            Select Case thisCurve.Classification
                Case CurveClassification.Input
                    thisCurve.AutomaticColor = Me.GraphInputColor
                Case CurveClassification.Output
                    thisCurve.AutomaticColor = Me.GraphOutputColor
            End Select
        Next
    End Sub

    '''<summary>Applies the Summary Trend graph-specific preferences to a Summary Trend graph.</summary>
    '''<param name="p_Graph">The specific <see cref="DT.Graphing.SummaryTrendGraph"/> to modify.</param>
    Private Sub ApplyGraphPreferences_SummaryTrend(ByVal p_Graph As DT.Graphing.SummaryTrendGraph)
        ' SummaryGraphCenterlineStatistic and SummaryGraphRange are cast by integer value into
        ' the graph library's SummaryCenterlineStatistic and SummaryBandRange. Adding or
        ' reordering members on either side changes what is applied.
        p_Graph.CenterlineStatistic = CType(CInt(m_TrendCenterline), DT.Graphing.SummaryCenterlineStatistic)
        p_Graph.InnerBandRange = CType(CInt(m_TrendInnerRange), DT.Graphing.SummaryBandRange)
        p_Graph.OuterBandRange = CType(CInt(m_TrendOuterRange), DT.Graphing.SummaryBandRange)

        'Getting an old graph from a version of Risk without as many default colors points
        'For the moment, can't set individual default item colors
        p_Graph.Curves(GraphingConstants.SummaryTrendGraphTypeCurveIndex_Centerline).AutomaticColor = Me.AutomaticColor(AutomaticGraphColor.TrendCenterline)
        p_Graph.Curves(GraphingConstants.SummaryTrendGraphTypeCurveIndex_BandRanges).AutomaticColor = Me.AutomaticColor(AutomaticGraphColor.TrendInnerBand)
        p_Graph.Curves(GraphingConstants.SummaryTrendGraphTypeCurveIndex_BandEndCaps).AutomaticColor = Me.AutomaticColor(AutomaticGraphColor.TrendOuterBand)

    End Sub

    '''<summary>Applies the Summary Box Whisker (BoxPlot) graph-specific preferences to a Boxplot graph.</summary>
    '''<param name="p_Graph">The specific <see cref="DT.Graphing.SummaryBoxWhiskerGraph"/> to modify.</param>
    Private Sub ApplyGraphPreferences_SummaryBoxPlot(ByVal p_Graph As DT.Graphing.SummaryBoxWhiskerGraph)


        'Getting an old graph from a version of Risk without as many default colors points
        'For the moment, can't set individual default item colors
        p_Graph.Curves(GraphingConstants.SummaryBoxWhiskerGraphTypeCurveIndex).AutomaticColor = Me.AutomaticColor(AutomaticGraphColor.Boxplot)
        p_Graph.CenterlineStatistic = CType(CInt(m_BoxPlotCenterline), DT.Graphing.SummaryCenterlineStatistic)
        ' The box and whisker ranges are cast by number into SummaryPercentileRange. This is
        ' why the BoxPlot range setters accept only the non-SD members of SummaryGraphRange.
        p_Graph.BoxRange = CType(CInt(m_BoxPlotInnerRange), DT.Graphing.SummaryPercentileRange)
        p_Graph.WhiskerRange = CType(CInt(m_BoxPlotOuterRange), DT.Graphing.SummaryPercentileRange)
        p_Graph.DisplayCenterlineValues = m_BoxPlotDisplayCenterlineLabels
        ' Legend visibility and the legend panel are set separately. A hidden legend still
        ' receives the preferred view.
        p_Graph.Legend.Visible = m_BoxPlotDisplayLegend
        p_Graph.DisplayOutliers = m_BoxPlotDisplayOutliers

        p_Graph.Legend.InfoPanelActiveView = Me.BoxPlotLegendViewString
    End Sub
    '''<summary>Applies the Summary Letter Value graph-specific preferences to a Letter Value graph.</summary>
    '''<param name="p_Graph">The specific <see cref="DT.Graphing.SummaryLetterValueGraph"/> to modify.</param>
    Private Sub ApplyGraphPreferences_SummaryLetterValue(ByVal p_Graph As DT.Graphing.SummaryLetterValueGraph)


        'Getting an old graph from a version of Risk without as many default colors points
        'For the moment, can't set individual default item colors
        p_Graph.Curves(GraphingConstants.SummaryLetterValueGraphTypeCurveIndex).AutomaticColor = Me.AutomaticColor(AutomaticGraphColor.LetterValue)

        ' Letter-value graphs take the centerline label, legend visibility and legend view
        ' from these settings. No range or centerline statistic is applied to them here.
        p_Graph.DisplayCenterlineLabel = m_LetterValueDisplayCenterlineLabels
        p_Graph.Legend.Visible = m_LetterValueDisplayLegend

        p_Graph.Legend.InfoPanelActiveView = Me.LetterValueLegendViewString
    End Sub

#End Region

End Class
