' Defines the settings objects used around simulations: convergence-test defaults, six-sigma
' capability bounds, cell-formatting colours, function-swap options and the general user
' preferences. Preferences is the root object. Its constructor checks a reset flag, then Reset
' loads the general values from either the registry or internal defaults and rebuilds
' CellFormattingPreferences and GraphingPreferences with the same choice.
' CellFormattingPreferences takes its registry key from the Preferences path.
' FunctionSwapOutSettings builds its own child settings before reading its keys, because several
' of its Boolean properties forward straight into those children. In every class, the read and
' write routines use matching key names, so a key renamed in one must be renamed in the other.
Imports Galvator.DT.Core.OrderedNonOverlappingRange
Imports Galvator.DT.Simulation
Imports Galvator.DT.Core.ColorUtil
Imports Galvator.DT.Core.StringUtil
Imports Galvator.DT.Core.XmlUtil
Imports Galvator.DT.Core.PersistenceStore
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

#Region "RiskConvergenceDefinition Class"
Partial Public Class RiskConvergenceDefinition
    ''' <summary>
    ''' ToleranceAbsolute is the only one of these four that the constructor never sets, so it stays
    ''' Nothing until a caller assigns it.
    ''' </summary>
    Private _ToleranceAbsolute, _TolerancePercentage, _ConfidenceLevel, _PercentileToTest As Galvator.DT.XLUtil.FlexibleValue

    Public Property UseConvergenceSettings As Boolean
        Get
            Return Me._UseConvergenceSettings
        End Get
        Set(value As Boolean)
            Me._UseConvergenceSettings = value
        End Set
    End Property
    Private _UseConvergenceSettings As Boolean

    Public Property ToleranceType As ConvergenceToleranceType
        Get
            Return Me._ToleranceType
        End Get
        Set(value As ConvergenceToleranceType)
            Me._ToleranceType = value
        End Set
    End Property
    Private _ToleranceType As ConvergenceToleranceType

    Public Property ToleranceAbsolute As Galvator.DT.XLUtil.FlexibleValue
        Get
            Return Me._ToleranceAbsolute
        End Get
        Set(value As Galvator.DT.XLUtil.FlexibleValue)
            Me._ToleranceAbsolute = value
        End Set
    End Property

    Public Property TolerancePercentage As Galvator.DT.XLUtil.FlexibleValue
        Get
            Return Me._TolerancePercentage
        End Get
        Set(value As Galvator.DT.XLUtil.FlexibleValue)
            Me._TolerancePercentage = value
        End Set
    End Property

    Public Property ConfidenceLevel As Galvator.DT.XLUtil.FlexibleValue
        Get
            Return Me._ConfidenceLevel
        End Get
        Set(value As Galvator.DT.XLUtil.FlexibleValue)
            Me._ConfidenceLevel = value
        End Set
    End Property


    Public Property TestMean As Boolean
        Get
            Return Me._TestMean
        End Get
        Set(value As Boolean)
            Me._TestMean = value
        End Set
    End Property
    Private _TestMean As Boolean

    Public Property TestStdDeviation As Boolean
        Get
            Return Me._TestStdDeviation
        End Get
        Set(value As Boolean)
            Me._TestStdDeviation = value
        End Set
    End Property
    Private _TestStdDeviation As Boolean

    Public Property TestPercentile As Boolean
        Get
            Return Me._TestPercentile
        End Get
        Set(value As Boolean)
            Me._TestPercentile = value
        End Set
    End Property
    Private _TestPercentile As Boolean


    Public Property PercentileToTest As Galvator.DT.XLUtil.FlexibleValue
        Get
            Return Me._PercentileToTest
        End Get
        Set(value As Galvator.DT.XLUtil.FlexibleValue)
            Me._PercentileToTest = value
        End Set
    End Property

    ''' <summary>
    ''' Sets percentage tolerance 0.03, confidence 0.95, percentile 0.9 and mean testing on.
    ''' UseConvergenceSettings, TestStdDeviation and TestPercentile keep their Boolean default of
    ''' False.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)
        Me.ToleranceType = ConvergenceToleranceType.Percentage
        Me.TolerancePercentage = New Galvator.DT.XLUtil.FlexibleValue(p_Context, 0.03, True, Nothing)
        Me.ConfidenceLevel = New Galvator.DT.XLUtil.FlexibleValue(p_Context, 0.95, True, Nothing)
        Me.TestMean = True
        Me.PercentileToTest = New Galvator.DT.XLUtil.FlexibleValue(p_Context, 0.9, True, Nothing)
    End Sub
End Class
#End Region   ' RiskConvergenceDefinition Class

#Region "RiskSixSigmaDefinition Class"
Public Class RiskSixSigmaDefinition

    Public Property CalculateCapabilityMetrics As Boolean
        Get
            Return Me._CalculateCapabilityMetrics
        End Get
        Set(value As Boolean)
            Me._CalculateCapabilityMetrics = value
        End Set
    End Property
    Private _CalculateCapabilityMetrics As Boolean

    Public Property LSL As Galvator.DT.XLUtil.FlexibleValue

    Public Property USL As Galvator.DT.XLUtil.FlexibleValue

    Public Property Target As Galvator.DT.XLUtil.FlexibleValue

    Public Property UseLongTermShift As Boolean
        Get
            Return Me._UseLongTermShift
        End Get
        Set(value As Boolean)
            Me._UseLongTermShift = value
        End Set
    End Property
    Private _UseLongTermShift As Boolean

    Public Property LongTermShift As Galvator.DT.XLUtil.FlexibleValue

    Public Property UpperLowerXBound As Galvator.DT.XLUtil.FlexibleValue

    ''' <summary>
    ''' Only the shift (1.5) and the x-axis bound (6.0) get starting values here; LSL, USL and
    ''' Target stay Nothing until assigned.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)
        Me.LongTermShift = New Galvator.DT.XLUtil.FlexibleValue(p_Context, 1.5, False, Nothing)
        Me.UpperLowerXBound = New Galvator.DT.XLUtil.FlexibleValue(p_Context, 6.0, False, Nothing)
    End Sub
End Class
#End Region  ' RiskSixSigmaDefinition Class

#Region "CellFormattingPreferences Class"
Partial Public Class CellFormattingPreferences

    ''' <summary>
    ''' Only the MaxCount setter enforces this limit; ReadProperties stores the loaded value
    ''' straight into the field.
    ''' </summary>
    Public Const MAX_COLOR_CELL_MAX_COUNT As Integer = 100000
    Private m_Context As RiskContext
    Private m_RegistryPersistencePath As String

    ''' <summary>
    ''' The registry path is computed even when internal defaults are loaded, because PersistChanges
    ''' later writes to it whatever the source was.
    ''' </summary>
    Public Sub New(ByVal p_Preferences As Preferences, Optional ByVal p_UseInternalDefaults As Boolean = False)

        Me.m_Context = p_Preferences.Context
        ' p_Preferences(False) calls the default indexed property RegistryPersistencePath, giving
        ' the full Preferences key rather than the relative name. The result is that key plus
        ' "\Cell Formatting".
        Me.m_RegistryPersistencePath = p_Preferences(False) & "\" & "Cell Formatting"

        Dim l_Store As PersistenceStore
        If p_UseInternalDefaults = True Then

            l_Store = New PersistenceStore(StorageLocation.InternalDefaults, Nothing)
        Else

            l_Store = New PersistenceStore(StorageLocation.Registry, m_RegistryPersistencePath)
        End If

        ReadProperties(l_Store)

    End Sub

    ''' <summary>
    ''' Always writes to the registry key, including for an object that was loaded from internal
    ''' defaults.
    ''' </summary>
    Public Sub PersistChanges()

        Dim l_Store As New PersistenceStore(StorageLocation.Registry, m_RegistryPersistencePath)
        WriteProperties(l_Store)

    End Sub

    ''' <summary>
    ''' Each call supplies the value to use when the key is absent. Assigning the fields directly
    ''' bypasses the range checks in the Style and MaxCount setters.
    ''' </summary>
    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
        Me.m_Enabled = p_Store.ReadValue("Enabled", Nothing, False)
        Me.m_Style = p_Store.ReadEnum(Of CellFormattingStyle)("Style", Nothing, CellFormattingStyle.BackgroundColor)
        Me.m_StyleToggledOff = p_Store.ReadEnum(Of CellFormattingStyle)("StyleToggledOff", Nothing, CellFormattingStyle.BackgroundColor)
        Me.m_InputColor = p_Store.ReadValue("InputColor", Nothing, System.Drawing.Color.Blue, False)
        Me.m_OutputColor = p_Store.ReadValue("OutputColor", Nothing, System.Drawing.Color.FromArgb(220, 20, 60), False)
        ' The hex literal &H8000 equals 32768. The trailing False is passed identically to both
        ' the colour reads and the colour writes.
        Me.m_StatisticColor = p_Store.ReadValue("StatisticsColor", Nothing, COMRGBIntegerToColor(&H8000, False), False)
        ' The expression evaluates to 0*65536 + 215*256 + 255 = 55295, which places 255 in the low
        ' byte, 215 in the middle byte and 0 in the high byte.
        Me.m_OptimizerVariableColor = p_Store.ReadValue("OptimizerVariableColor", Nothing, COMRGBIntegerToColor(0 * 256 * 256 + 215 * 256 + 255, False), False)
        ' The default of 10000 lies inside the 0 to 100000 range that the setter allows.
        Me.m_MaxCount = p_Store.ReadValue("MaxCount", Nothing, 10000)

    End Sub

    ''' <summary>
    ''' Enums are written as integers, which are the values ReadEnum reads back. Colours use the
    ''' same trailing False flag that ReadProperties uses.
    ''' </summary>
    Private Sub WriteProperties(ByVal p_store As PersistenceStore)

        p_store.WriteValue("Enabled", Nothing, Me.m_Enabled)
        p_store.WriteValue("Style", Nothing, CInt(Me.m_Style))
        p_store.WriteValue("StyleToggledOff", Nothing, CInt(Me.m_StyleToggledOff))
        p_store.WriteValue("OutputColor", Nothing, Me.m_OutputColor, False)
        p_store.WriteValue("InputColor", Nothing, Me.m_InputColor, False)
        p_store.WriteValue("StatisticsColor", Nothing, Me.m_StatisticColor, False)
        p_store.WriteValue("OptimizerVariableColor", Nothing, Me.m_OptimizerVariableColor, False)
        p_store.WriteValue("MaxCount", Nothing, Me.m_MaxCount)

    End Sub


    Public Property Enabled() As Boolean
        Get
            Return Me.m_Enabled
        End Get
        Set(ByVal p_Value As Boolean)
            Me.m_Enabled = p_Value
        End Set
    End Property
    Private m_Enabled As Boolean

    Public Property Style() As CellFormattingStyle
        Get
            Return Me.m_Style
        End Get
        Set(ByVal p_Value As CellFormattingStyle)
            ' Rejects integer values cast to the enum that name no member.
            If Not System.Enum.IsDefined(GetType(Galvator.Risk.Main.CellFormattingStyle), p_Value) Then
                Throw New ArgumentOutOfRangeException("CellFormattingStyle")
            End If
            Me.m_Style = p_Value
        End Set
    End Property
    Private m_Style As CellFormattingStyle
    ''' <summary>
    ''' No property exposes this field; it only round-trips through ReadProperties and
    ''' WriteProperties.
    ''' </summary>
    Private m_StyleToggledOff As CellFormattingStyle


    Public Property OutputColor() As System.Drawing.Color
        Get
            Return Me.m_OutputColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            Me.m_OutputColor = p_Value
        End Set
    End Property
    Private m_OutputColor As System.Drawing.Color

    Public Property InputColor() As System.Drawing.Color
        Get
            Return Me.m_InputColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            Me.m_InputColor = p_Value
        End Set
    End Property
    Private m_InputColor As System.Drawing.Color

    Public Property StatisticColor() As System.Drawing.Color
        Get
            Return Me.m_StatisticColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            Me.m_StatisticColor = p_Value
        End Set
    End Property
    Private m_StatisticColor As System.Drawing.Color

    Public Property OptimizerVariableColor() As System.Drawing.Color
        Get
            Return Me.m_OptimizerVariableColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            Me.m_OptimizerVariableColor = p_Value
        End Set
    End Property
    Private m_OptimizerVariableColor As System.Drawing.Color


    Public Property MaxCount() As Integer
        Get
            Return Me.m_MaxCount
        End Get
        Set(ByVal p_Value As Integer)
            ' The range is inclusive: 0 and 100000 are accepted, while -1 and 100001 throw.
            If (p_Value < 0) Or (p_Value > MAX_COLOR_CELL_MAX_COUNT) Then
                Throw New ArgumentOutOfRangeException("CellFormattingMaxCount")
            End If
            Me.m_MaxCount = p_Value
        End Set
    End Property
    Private m_MaxCount As Integer


End Class
#End Region   ' CellFormattingPreferences Class


#Region "FunctionSwapOutSettings Class"
Partial Public Class FunctionSwapOutSettings
    Private m_Context As RiskContext

    Private m_DefaultsRegistryPath As String
    ''' <summary>
    ''' Holds the same text as the literal that the constructor uses in its path, so the two must be
    ''' kept in step.
    ''' </summary>
    Public Const REGISTRY_KEY As String = "Function Swap"


    ''' <summary>
    ''' The path sits under the setting-defaults root, not under Preferences. The child objects must
    ''' be built before ReadProperties runs, because ReadProperties sets IncludeColorCells, which
    ''' writes into m_CellFormattingPreferences.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)

        Me.m_Context = p_Context
        Me.m_DefaultsRegistryPath = p_Context.SettingDefaults(False) & "\" & "Function Swap"
        Dim l_Store As PersistenceStore

        If p_UseInternalDefaults = True Then
            l_Store = New PersistenceStore(StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(StorageLocation.Registry, m_DefaultsRegistryPath)
        End If

        ' This instance is separate from the one owned by Preferences, although it reads the same
        ' Cell Formatting key. Its Enabled value is then overwritten by the
        ' SwapOutIncludeColorCells value.
        Me.m_CellFormattingPreferences = New CellFormattingPreferences(p_Context.Preferences, p_UseInternalDefaults)
        Me.m_ThumbnailSettings = New FunctionSwapThumbnailSettings(p_Context, p_UseInternalDefaults)
        Me.m_SummaryReportSettings = New FunctionSwapSummaryReportSettings(p_Context, p_UseInternalDefaults)

        ReadProperties(l_Store)

    End Sub


    ''' <summary>
    ''' The cell-formatting child is not persisted here. Its Enabled flag is saved only as
    ''' SwapOutIncludeColorCells, through WriteProperties.
    ''' </summary>
    Public Sub SaveAsDefaults()

        Dim l_Store As New PersistenceStore(StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(l_Store)

        Me.ThumbnailSettings.SaveAsDefaults()
        Me.SummaryReportSettings.SaveAsDefaults()

    End Sub

    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)

        ' When a replacement key is absent, it takes the simulation settings' current values at
        ' construction time.
        Dim l_StdRecalcWithoutRiskStatic As StaticValueType = m_Context.SimulationSettings.StdRecalcWithoutRiskStatic
        Dim l_StdRecalcWithoutRiskStaticPercentile As Double = m_Context.SimulationSettings.StdRecalcWithoutRiskStaticPercentile

        Me.m_RiskStaticReplacement = p_Store.ReadEnum(Of StaticValueType)("SwapOutRiskStaticReplacement", Nothing, l_StdRecalcWithoutRiskStatic)
        ' Stored directly into the field, so the setter's 0 to 1 exclusive check is skipped for
        ' loaded values.
        Me.m_RiskStaticReplacementPercentile = p_Store.ReadValue("SwapOutRiskStaticReplacementPercentile", Nothing, l_StdRecalcWithoutRiskStaticPercentile)
        ' Goes through the property, so the loaded value lands in
        ' CellFormattingPreferences.Enabled.
        Me.IncludeColorCells = p_Store.ReadValue("SwapOutIncludeColorCells", Nothing, False)
        Me.m_SaveSimulationData = p_Store.ReadValue("SwapOutSaveSimulationData", Nothing, False)

    End Sub


    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)

        p_Store.WriteValue("SwapOutRiskStaticReplacement", Nothing, CInt(Me.m_RiskStaticReplacement))
        p_Store.WriteValue("SwapOutRiskStaticReplacementPercentile", Nothing, Me.m_RiskStaticReplacementPercentile)
        p_Store.WriteValue("SwapOutIncludeColorCells", Nothing, Me.IncludeColorCells)
        p_Store.WriteValue("SwapOutSaveSimulationData", Nothing, Me.m_SaveSimulationData)

    End Sub

    Public Property RiskStaticReplacement() As StaticValueType
        Get
            Return Me.m_RiskStaticReplacement
        End Get
        Set(ByVal p_Value As StaticValueType)
            ' Rejects integer values cast to the enum that name no member.
            If Not System.Enum.IsDefined(GetType(StaticValueType), p_Value) Then
                Throw New ArgumentOutOfRangeException("SwapWithoutRiskStatic")
            End If
            Me.m_RiskStaticReplacement = p_Value
        End Set
    End Property
    Private m_RiskStaticReplacement As StaticValueType

    Public Property RiskStaticReplacementPercentile() As Double
        Get
            Return Me.m_RiskStaticReplacementPercentile
        End Get
        Set(ByVal p_Value As Double)
            ' The bounds are exclusive: 0.5 is accepted, while 0 and 1 both throw.
            If (p_Value <= 0) Or (p_Value >= 1) Then
                Throw New ArgumentOutOfRangeException("SwapWithoutRiskStaticPercentile")
            End If
            Me.m_RiskStaticReplacementPercentile = p_Value
        End Set
    End Property
    Private m_RiskStaticReplacementPercentile As Double

    ''' <summary>
    ''' Stores nothing in this object. The value lives in the thumbnail settings and is saved by
    ''' their SaveAsDefaults, not by WriteProperties.
    ''' </summary>
    Public Property IncludeThumbnails As Boolean
        Get
            Return Me.m_ThumbnailSettings.Visible
        End Get
        Set(ByVal p_Value As Boolean)
            Me.m_ThumbnailSettings.Visible = p_Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the Enabled flag of this object's own cell-formatting instance, not the one
    ''' held by Preferences.
    ''' </summary>
    Public Property IncludeColorCells As Boolean
        Get
            Return Me.m_CellFormattingPreferences.Enabled
        End Get
        Set(ByVal p_Value As Boolean)
            Me.m_CellFormattingPreferences.Enabled = p_Value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the summary report settings, which persist the value themselves.
    ''' </summary>
    Public Property IncludeSummaryReport As Boolean
        Get
            Return Me.m_SummaryReportSettings.Enabled
        End Get
        Set(ByVal p_Value As Boolean)
            Me.m_SummaryReportSettings.Enabled = p_Value
        End Set
    End Property

    Public Property SaveSimulationData() As Boolean
        Get
            Return Me.m_SaveSimulationData
        End Get
        Set(ByVal p_Value As Boolean)
            Me.m_SaveSimulationData = p_Value
        End Set
    End Property
    Private m_SaveSimulationData As Boolean

    Public ReadOnly Property CellFormattingPreferences As CellFormattingPreferences
        Get
            Return Me.m_CellFormattingPreferences
        End Get
    End Property
    Private m_CellFormattingPreferences As CellFormattingPreferences

    Public ReadOnly Property ThumbnailSettings As FunctionSwapThumbnailSettings
        Get
            Return Me.m_ThumbnailSettings
        End Get
    End Property
    Private m_ThumbnailSettings As FunctionSwapThumbnailSettings

    Public ReadOnly Property SummaryReportSettings As FunctionSwapSummaryReportSettings
        Get
            Return Me.m_SummaryReportSettings
        End Get
    End Property
    Private m_SummaryReportSettings As FunctionSwapSummaryReportSettings

End Class
#End Region   ' FunctionSwapOutSettings Class


#Region "Preferences Class"
Partial Public Class Preferences
    Private m_Context As RiskContext

    ''' <summary>
    ''' The Percentiles setter accepts between 3 and 25 values inclusive.
    ''' </summary>
    Public Const MIN_NUM_PERCENTILES As Integer = 3
    Public Const MAX_NUM_PERCENTILES As Integer = 25

    Private Const RELATIVE_REGISTRY_PATH As String = "Preferences"
    ''' <summary>
    ''' A stored "Reset Flag" below this value forces Reset(True) at construction. For example, a
    ''' stored 0 gives 0 &lt; 1, so a reset happens. A missing flag reads as 1, so no reset happens.
    ''' </summary>
    Private Const CURRENT_RESET_VALUE As Integer = 1

    Private m_RegistryPersistencePath As String

    ''' <summary>
    ''' The language is copied from the context first; nothing in this class loads or saves it.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        Me.m_Context = p_Context

        ' Initialize LanguageOnNextBootup to current language. This value may be stored in 
        ' the registry if it has been changed and not restored to defaults.
        Me.m_LanguageOnNextBootup = Me.m_Context.Language
        Me.m_RegistryPersistencePath = Me.m_Context.RootRegistryKey(RegistryBranch.CurrentUser) & "\" & "Preferences"

        ' Perform an internal Reset if reset flag indicates registry values are out-of-date.
        Dim l_ResetFlag As Integer = RegistryUtil.ReadValue(m_RegistryPersistencePath, "Reset Flag", CURRENT_RESET_VALUE)
        Dim l_NeedsReset As Boolean = (l_ResetFlag < CURRENT_RESET_VALUE)

        Me.Reset(l_NeedsReset)
        ' The active value is fixed for this session from the next-bootup value just read. Later
        ' changes to CumulativeDescendingPercentilesOnNextBootup take effect only when a new
        ' Preferences is constructed.
        Me.m_CumulativeDescendingPercentiles = Me.m_CumulativeDescendingPercentilesOnNextBootup
    End Sub


    ''' <summary>
    ''' With True, deletes the "Preferences" subkey first, under which the Cell Formatting key also
    ''' sits, then loads internal defaults. Nothing is written back until PersistChanges. Both child
    ''' objects are replaced with new instances, so references taken earlier keep the old values.
    ''' The active CumulativeDescendingPercentiles and LanguageOnNextBootup are left unchanged.
    ''' </summary>
    Public Sub Reset(ByVal p_UseInternalDefaults As Boolean)

        If p_UseInternalDefaults = True Then
            Me.m_Context.DeleteHKCURegistrySubKey(RELATIVE_REGISTRY_PATH)
        End If

        Dim l_Store As PersistenceStore
        If p_UseInternalDefaults = True Then
            l_Store = New PersistenceStore(StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(StorageLocation.Registry, Me.m_RegistryPersistencePath)
        End If

        Me.ReadGeneralProperties(l_Store)

        ' Now initialize the child objects
        Me.m_CellFormattingPreferences = New CellFormattingPreferences(Me, p_UseInternalDefaults)
        Me.m_GraphingPreferences = New GraphingPreferences(Me, p_UseInternalDefaults)

    End Sub

    ''' <summary>
    ''' Always writes the general properties to the registry. The child objects are saved only when
    ''' asked, and each writes to its own key.
    ''' </summary>
    Public Sub PersistChanges(ByVal p_IncludeChildObjects As Boolean)

        ' First write out the general properties in this object
        Dim l_Store As New PersistenceStore(StorageLocation.Registry, Me.m_RegistryPersistencePath)
        Me.WriteGeneralProperties(l_Store)

        ' Now write out the child objects if so requested
        If p_IncludeChildObjects = True Then
            Me.m_CellFormattingPreferences.PersistChanges()
            Me.m_GraphingPreferences.PersistChanges()
        End If

    End Sub

    Private Sub ReadGeneralProperties(ByVal p_Store As PersistenceStore)

        ' Registry Entries
        Me.m_SaveLocation = p_Store.ReadEnum(Of ResultsStorage)("ResultsStorage", Nothing, Galvator.Risk.Main.ResultsStorage.PromptOnSave)
        ' Loaded into the next-bootup field, never into the active one.
        Me.m_CumulativeDescendingPercentilesOnNextBootup = p_Store.ReadValue("CumulativeDescendingPercentiles", Nothing, False)
        ' Defaults to the 21 internal values. The loaded array goes straight into the field,
        ' bypassing the count and range checks in the setter.
        Me.m_Percentiles = p_Store.ReadValue("Percentiles", Nothing, Me.PercentilesInternalDefaults)
        Me.m_WindowDefaultSize = p_Store.ReadEnum(Of WindowSize)("WindowDefaultSize", Nothing, WindowSize.Medium)
        Me.m_InsertRiskStaticValues = p_Store.ReadValue("InsertRiskStaticValues", Nothing, True)
        Me.m_ShowWelcomeScreenAtStartup = p_Store.ReadValue("ShowWelcomeScreenAtStartup", Nothing, True)
        Me.m_EnableAtRiskAgentUsage = p_Store.ReadValue("EnableAtRiskAgentUsage", Nothing, False)
        Me.m_UseOnlineHelp = p_Store.ReadValue("UseOnlineHelp", Nothing, True)

    End Sub

    Private Sub WriteGeneralProperties(ByVal p_Store As PersistenceStore)

        p_Store.WriteValue("ResultsStorage", Nothing, CInt(Me.m_SaveLocation))
        p_Store.WriteValue("CumulativeDescendingPercentiles", Nothing, Me.m_CumulativeDescendingPercentilesOnNextBootup)
        p_Store.WriteValue("Percentiles", Nothing, Me.m_Percentiles)
        p_Store.WriteValue("WindowDefaultSize", Nothing, CInt(Me.m_WindowDefaultSize))
        p_Store.WriteValue("InsertRiskStaticValues", Nothing, Me.m_InsertRiskStaticValues)
        p_Store.WriteValue("ShowWelcomeScreenAtStartup", Nothing, Me.m_ShowWelcomeScreenAtStartup)
        p_Store.WriteValue("EnableAtRiskAgentUsage", Nothing, Me.m_EnableAtRiskAgentUsage)
        p_Store.WriteValue("UseOnlineHelp", Nothing, Me.m_UseOnlineHelp)

        ' Due to a bug, this value is incorrectly written in the registry for certain settings - save a flag to 
        ' identify that these other properties should be auto-reset
        p_Store.WriteValue("Reset Flag", Nothing, CURRENT_RESET_VALUE)

    End Sub

    Public ReadOnly Property Context As RiskContext
        Get
            Return Me.m_Context
        End Get
    End Property

    ''' <summary>
    ''' This is the default property, so p(True) yields "Preferences" and p(False) yields the full
    ''' path under the current-user root.
    ''' </summary>
    Default Public ReadOnly Property RegistryPersistencePath(ByVal p_RelativeToProductRoot As Boolean) As String
        Get
            If p_RelativeToProductRoot Then
                Return RELATIVE_REGISTRY_PATH
            Else
                Return Me.m_RegistryPersistencePath
            End If
        End Get
    End Property

    ' ******************************* General Preferences *******************************


    Public Property LanguageOnNextBootup As Language
        Get
            Return m_LanguageOnNextBootup
        End Get
        Set(ByVal value As Language)
            m_LanguageOnNextBootup = value
        End Set
    End Property
    ''' <summary>
    ''' Only the constructor and the property change this field; neither ReadGeneralProperties nor
    ''' WriteGeneralProperties touches it.
    ''' </summary>
    Private m_LanguageOnNextBootup As Language

    Public Property ResultsStorage As Galvator.Risk.Main.ResultsStorage
        Get
            Return Me.m_SaveLocation
        End Get
        Set(ByVal p_Value As Galvator.Risk.Main.ResultsStorage)
            If Not [Enum].IsDefined(GetType(Galvator.Risk.Main.ResultsStorage), p_Value) Then
                Throw New ArgumentOutOfRangeException("SaveLocation")
            End If
            Me.m_SaveLocation = p_Value
        End Set
    End Property
    Private m_SaveLocation As Galvator.Risk.Main.ResultsStorage

    ''' <summary>
    ''' Builds a new SensitivitySettings on every read, so the result reflects whatever that class
    ''' loads at the time of the call.
    ''' </summary>
    Public ReadOnly Property SensitivityPreferredMethod As SensitivityTornadoFormat
        Get
            Dim l_SensitivitySettings As New Galvator.Risk.Main.SensitivitySettings(m_Context, False)
            Return l_SensitivitySettings.CalculationMethod
        End Get
    End Property

    ''' <summary>
    ''' Read-only; it is set only in the constructor from the next-bootup value.
    ''' </summary>
    Public ReadOnly Property CumulativeDescendingPercentiles As Boolean
        Get
            Return Me.m_CumulativeDescendingPercentiles
        End Get
    End Property
    Private m_CumulativeDescendingPercentiles As Boolean

    Public Property CumulativeDescendingPercentilesOnNextBootup As Boolean
        Get
            Return Me.m_CumulativeDescendingPercentilesOnNextBootup
        End Get
        Set(ByVal value As Boolean)
            Me.m_CumulativeDescendingPercentilesOnNextBootup = value
        End Set
    End Property
    Private m_CumulativeDescendingPercentilesOnNextBootup As Boolean

    ''' <summary>
    ''' The getter returns a copy, so callers cannot change the stored array. The setter does not
    ''' check order or duplicates.
    ''' </summary>
    Public Property Percentiles As Double()
        Get
            Dim l_Percentiles(Me.m_Percentiles.Length - 1) As Double
            Me.m_Percentiles.CopyTo(l_Percentiles, 0)
            Return l_Percentiles
        End Get
        Set(ByVal value As Double())
            ' For example, {0.1, 0.5, 0.9} is accepted. {0.1, 0.5} throws for having too few
            ' values, and {0, 0.5, 0.9} throws because 0 is not strictly inside (0, 1).
            If value Is Nothing Then
                Throw New ArgumentNullException("Percentiles")
            End If
            If value.Length < MIN_NUM_PERCENTILES Then
                Throw New ArgumentException("Too Few Percentiles")
            End If
            If value.Length > MAX_NUM_PERCENTILES Then
                Throw New ArgumentException("Too Many Percentiles")
            End If
            For Each l_Percentile As Double In value
                If l_Percentile <= 0 Or l_Percentile >= 1 Then
                    Throw New ArgumentOutOfRangeException("Percentiles")
                End If
            Next l_Percentile
            ' The array is copied in, so later changes to the caller's array do not affect the
            ' stored values.
            ReDim Me.m_Percentiles(value.Length - 1)
            value.CopyTo(Me.m_Percentiles, 0)
        End Set
    End Property
    Private m_Percentiles As Double()

    Friend ReadOnly Property PercentilesInternalDefaults As Double()
        Get
            ' A new array is built on every call, so the caller may keep or change it freely.
            Return New Double() {0.01, 0.025, 0.05, 0.1, 0.2, 0.25, 0.3, 0.35, 0.4, 0.45, 0.5, 0.55, 0.6, 0.65, 0.7, 0.75, 0.8, 0.9, 0.95, 0.975, 0.99}
        End Get
    End Property

    Public Sub ResetPercentilesToInternalDefaults()
        ' Bypasses the setter's checks and changes only memory; the registry is updated on the
        ' next PersistChanges.
        Me.m_Percentiles = Me.PercentilesInternalDefaults
    End Sub

    Public Property WindowDefaultSize() As WindowSize
        Get
            Return Me.m_WindowDefaultSize
        End Get
        Set(ByVal p_Value As WindowSize)
            If Not [Enum].IsDefined(GetType(Galvator.Risk.Main.WindowSize), p_Value) Then
                Throw New ArgumentOutOfRangeException("WindowDefaultSize")
            End If
            Me.m_WindowDefaultSize = p_Value
        End Set
    End Property
    Private m_WindowDefaultSize As WindowSize
    Public Property InsertRiskStaticValues() As Boolean
        Get
            Return Me.m_InsertRiskStaticValues
        End Get
        Set(ByVal p_Value As Boolean)
            Me.m_InsertRiskStaticValues = p_Value
        End Set
    End Property
    Private m_InsertRiskStaticValues As Boolean
    Public Property EnableAtRiskAgentUsage As Boolean
        Get
            Return Me.m_EnableAtRiskAgentUsage
        End Get
        Set(value As Boolean)
            Me.m_EnableAtRiskAgentUsage = value
        End Set
    End Property
    Private m_EnableAtRiskAgentUsage As Boolean

    ''' <summary>
    ''' Help is shown from the web site (True) or from the help files installed with the product.
    ''' </summary>
    Public Property UseOnlineHelp As Boolean
        Get
            Return Me.m_UseOnlineHelp
        End Get
        Set(value As Boolean)
            Me.m_UseOnlineHelp = value
        End Set
    End Property
    ''' <summary>
    ''' The initializer is overwritten during construction, because Reset reads this key with True
    ''' as its default.
    ''' </summary>
    Private m_UseOnlineHelp As Boolean = True

    Public Property ShowWelcomeScreenAtStartup As Boolean
        Get
            Return Me.m_ShowWelcomeScreenAtStartup
        End Get
        Set(value As Boolean)
            Me.m_ShowWelcomeScreenAtStartup = value
        End Set
    End Property
    Private m_ShowWelcomeScreenAtStartup As Boolean


    ''' <summary>
    ''' Replaced by each call to Reset, so callers should not keep a reference across a reset.
    ''' </summary>
    Public ReadOnly Property CellFormatting As CellFormattingPreferences
        Get
            Return Me.m_CellFormattingPreferences
        End Get
    End Property
    Private m_CellFormattingPreferences As CellFormattingPreferences

    ''' <summary>
    ''' Replaced by each call to Reset, like CellFormatting.
    ''' </summary>
    Public ReadOnly Property Graphing As GraphingPreferences
        Get
            Return Me.m_GraphingPreferences
        End Get

    End Property
    Private m_GraphingPreferences As GraphingPreferences

End Class
#End Region  ' Preferences Class
