' Holds the options for a sensitivity analysis and its graphs, and moves them between three forms:
' a registry store, an internal defaults store and one comma-separated string. The context
' constructor loads from either store through ReadProperties. SaveAsDefaults writes back to the
' registry path built in that constructor through WriteProperties, and both use the same value
' names. SerializeToString produces the string form and the string constructor parses it, so the
' two must agree on one fixed field order. Range checks sit only in the property setters, and
' Equals compares the eleven setting fields but not the context or registry path.
Imports Galvator.DT.Core

''' ------------------------------------------------------------------------------------------------------------------------
''' <summary>Maintains session and persisted settings for Sensitivity Analysis</summary>
''' ------------------------------------------------------------------------------------------------------------------------
Partial Public Class SensitivitySettings
  Implements ICloneable
  ''' <summary>
  ''' Set by the context constructor, which uses it to build the registry path.
  ''' </summary>
  Private m_Context As RiskContext

#Region " Constants "
  Public Const DEFAULT_MAXIMUM_NUM_SPIDER_LINES As Integer = 5
  ''' <summary>
  ''' Defaults used by ReadProperties; the tornado default of 16 equals
  ''' MAX_MAXIMUM_NUM_TORNADO_BARS, so a fresh setting already sits at the setter's upper limit.
  ''' </summary>
  Public Const DEFAULT_MAXIMUM_NUM_TORNADO_BARS As Integer = 16
  Public Const DEFAULT_NUM_DIVISIONS As Integer = 10
  ''' <summary>
  ''' Upper limits checked by the GraphMaxSpiderLines and GraphMaxTornadoBars setters, whose lower
  ''' limit is 1.
  ''' </summary>
  Public Const MAX_MAXIMUM_NUM_SPIDER_LINES As Integer = 10
  Public Const MAX_MAXIMUM_NUM_TORNADO_BARS As Integer = 16
  ''' <summary>
  ''' Inclusive bounds for NumDivisions: 5 and 100 pass the setter, 4 and 101 throw, and the default
  ''' of 10 lies between them.
  ''' </summary>
  Public Const MIN_NUM_DIVISIONS As Integer = 5
  Public Const MAX_NUM_DIVISIONS As Integer = 100
  Public Const GRAPH_STAT_CHANGE_BAR_SPLITTING_CORRELATION_THRESHOLD As Double = 0.15
  Public Const SKIP_INPUT_THRESHOLD As Double = 0.0005
  Public Const SKIP_INPUT_CHANGE_IN_OUTPUT_THRESHOLD As Double = 0.00005
#End Region

#Region " Member Data "
  ''' <summary>
  ''' Built once in the context constructor as the context's defaults path plus "\Sensitivity
  ''' Analysis", and reused by SaveAsDefaults so saving targets the same subkey that loading read.
  ''' </summary>
  Private m_DefaultsRegistryPath As String
  Private m_CalculationMethod As SensitivityTornadoFormat
  Private m_NumDivisions As Integer
  Private m_Statistic As DistributionStatistic
  Private m_Percentile As Double
  Private m_GraphMaxSpiderLines As Integer
  Private m_GraphMaxTornadoBars As Integer
  Private m_GraphStatChangeThresholdEnabled As Boolean
  Private m_GraphStatChangeThreshold As Double
  Private m_GraphStatChangeThresholdIsPercentage As Boolean
  Private m_GraphStatChangeSplitBars As Boolean
  Private m_GraphContToVarianceUseDirection As Boolean
#End Region

#Region " Construction "
  Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
    m_Context = p_Context
    m_DefaultsRegistryPath = String.Concat(p_Context.SettingDefaults(False), "\", "Sensitivity Analysis")

    Dim l_Store As PersistenceStore
    ' p_UseInternalDefaults reads from the internal defaults store instead of the registry path;
    ' either way ReadProperties fills every setting field.
    If p_UseInternalDefaults Then
      l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults)
    Else
      l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
    End If
    ReadProperties(l_Store)
  End Sub

  Public Sub SaveAsDefaults()
    Dim l_Store As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
    WriteProperties(l_Store)
  End Sub

  Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
    ' Each read gives a value name and a default value; enum settings come back through ReadEnum.
    ' Fields are assigned directly, so the setter range checks do not run on loaded values.
    m_CalculationMethod = p_Store.ReadEnum(Of SensitivityTornadoFormat)("CalculationMethod", Nothing, SensitivityTornadoFormat.ChangeInOutputStatistic)
    m_NumDivisions = p_Store.ReadValue("NumDivisions", Nothing, DEFAULT_NUM_DIVISIONS)
    m_Statistic = p_Store.ReadEnum(Of DistributionStatistic)("Statistic", Nothing, DistributionStatistic.Mean)
    ' The default percentile 0.95 lies inside the open range (0, 1) that the Percentile setter
    ' requires.
    m_Percentile = p_Store.ReadValue("Percentile", Nothing, 0.95)

    m_GraphMaxTornadoBars = p_Store.ReadValue("GraphMaxNumTornadoBars", Nothing, DEFAULT_MAXIMUM_NUM_TORNADO_BARS)
    m_GraphMaxSpiderLines = p_Store.ReadValue("GraphMaxNumSpiderLines", Nothing, DEFAULT_MAXIMUM_NUM_SPIDER_LINES)
    m_GraphStatChangeThresholdEnabled = p_Store.ReadValue("GraphStatChangeThresholdEnabled", Nothing, False)
    ' The change threshold starts disabled with a value of 0.
    m_GraphStatChangeThreshold = p_Store.ReadValue("GraphStatChangeThreshold", Nothing, CDbl(0))
    m_GraphStatChangeThresholdIsPercentage = p_Store.ReadValue("GraphStatChangeThresholdIsPercentage", Nothing, True)
    m_GraphStatChangeSplitBars = p_Store.ReadValue("GraphStatChangeSplitBars", Nothing, True)
    m_GraphContToVarianceUseDirection = p_Store.ReadValue("GraphContToVarianceUseDirection", Nothing, True)
  End Sub

  Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
    ' Enums are stored as their integer values and converted back by ReadEnum on load, so
    ' renumbering an enum member would change what saved settings mean.
    p_Store.WriteValue("CalculationMethod", Nothing, CInt(m_CalculationMethod))
    p_Store.WriteValue("NumDivisions", Nothing, m_NumDivisions)
    p_Store.WriteValue("Statistic", Nothing, CInt(m_Statistic))
    p_Store.WriteValue("Percentile", Nothing, m_Percentile)

    ' Tornado bars are written before spider lines here, the reverse of the string form; this has
    ' no effect because store values are addressed by name.
    p_Store.WriteValue("GraphMaxNumTornadoBars", Nothing, m_GraphMaxTornadoBars)
    p_Store.WriteValue("GraphMaxNumSpiderLines", Nothing, m_GraphMaxSpiderLines)
    p_Store.WriteValue("GraphStatChangeThresholdEnabled", Nothing, m_GraphStatChangeThresholdEnabled)
    p_Store.WriteValue("GraphStatChangeThreshold", Nothing, m_GraphStatChangeThreshold)
    p_Store.WriteValue("GraphStatChangeThresholdIsPercentage", Nothing, m_GraphStatChangeThresholdIsPercentage)
    p_Store.WriteValue("GraphStatChangeSplitBars", Nothing, m_GraphStatChangeSplitBars)
    p_Store.WriteValue("GraphContToVarianceUseDirection", Nothing, m_GraphContToVarianceUseDirection)
  End Sub

  Public Shared Function CreateFromPersistenceString(ByVal p_String As String) As SensitivitySettings
    ' Null or empty input returns Nothing. Any parse exception is also turned into Nothing, for
    ' example from too few fields or a non-numeric field, so callers must treat Nothing as no
    ' usable settings.
    If String.IsNullOrEmpty(p_String) Then Return Nothing
    Try
      Return New SensitivitySettings(p_String)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Reads the parts in the exact order SerializeToString writes them, advancing l_Index after
  ''' each. A string with fewer than eleven parts throws at the first missing index; parts beyond
  ''' the eleventh are ignored.
  ''' </summary>
  Public Sub New(ByVal p_SerializationString As String)
    Dim l_Values() As String = p_SerializationString.Split(","c)
    Dim l_Index As Integer = 0
    m_CalculationMethod = CType(CInt(l_Values(l_Index)), SensitivityTornadoFormat) : l_Index += 1
    m_NumDivisions = CInt(l_Values(l_Index)) : l_Index += 1
    m_Statistic = CType(CInt(l_Values(l_Index)), DistributionStatistic) : l_Index += 1
    ' Doubles and booleans use the StringUtil converters that pair with the ones in
    ' SerializeToString, so a value written there parses back to the same field here.
    m_Percentile = StringUtil.InvariantTextToDouble(l_Values(l_Index)) : l_Index += 1
    m_GraphMaxSpiderLines = CInt(l_Values(l_Index)) : l_Index += 1
    m_GraphMaxTornadoBars = CInt(l_Values(l_Index)) : l_Index += 1
    m_GraphStatChangeThresholdEnabled = StringUtil.BoolFromSerializedString(l_Values(l_Index)) : l_Index += 1
    m_GraphStatChangeThreshold = StringUtil.InvariantTextToDouble(l_Values(l_Index)) : l_Index += 1
    m_GraphStatChangeThresholdIsPercentage = StringUtil.BoolFromSerializedString(l_Values(l_Index)) : l_Index += 1
    m_GraphStatChangeSplitBars = StringUtil.BoolFromSerializedString(l_Values(l_Index)) : l_Index += 1
    m_GraphContToVarianceUseDirection = StringUtil.BoolFromSerializedString(l_Values(l_Index)) : l_Index += 1
  End Sub

  ''' <summary>
  ''' Emits eleven comma-joined values in the order the string constructor expects, e.g.
  ''' NumDivisions 10 becomes "10"; a new setting must be added at the same position in both.
  ''' </summary>
  Public Function SerializeToString() As String
    Dim l_Values As New List(Of String)
    l_Values.Add(CStr(CInt(m_CalculationMethod)))
    l_Values.Add(CStr(m_NumDivisions))
    l_Values.Add(CStr(CInt(m_Statistic)))
    l_Values.Add(StringUtil.DoubleToInvariantText(m_Percentile))
    l_Values.Add(CStr(m_GraphMaxSpiderLines))
    l_Values.Add(CStr(m_GraphMaxTornadoBars))
    l_Values.Add(StringUtil.BoolToSerializedString(m_GraphStatChangeThresholdEnabled))
    l_Values.Add(StringUtil.DoubleToInvariantText(m_GraphStatChangeThreshold))
    l_Values.Add(StringUtil.BoolToSerializedString(m_GraphStatChangeThresholdIsPercentage))
    l_Values.Add(StringUtil.BoolToSerializedString(m_GraphStatChangeSplitBars))
    l_Values.Add(StringUtil.BoolToSerializedString(m_GraphContToVarianceUseDirection))
    Return String.Join(",", l_Values)
  End Function

  ''' <summary>
  ''' Returns False for Nothing or any object that is not a SensitivitySettings, then stops at the
  ''' first differing field. Doubles are compared exactly, so 0.95 and a value off only by rounding
  ''' count as different.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Dim l_That As SensitivitySettings
    l_That = TryCast(obj, SensitivitySettings)
    If l_That Is Nothing Then Return False
    If m_CalculationMethod <> l_That.m_CalculationMethod Then Return False
    If m_NumDivisions <> l_That.m_NumDivisions Then Return False
    If m_Statistic <> l_That.m_Statistic Then Return False
    If m_Percentile <> l_That.m_Percentile Then Return False
    If m_GraphMaxSpiderLines <> l_That.m_GraphMaxSpiderLines Then Return False
    If m_GraphMaxTornadoBars <> l_That.m_GraphMaxTornadoBars Then Return False
    If m_GraphStatChangeThresholdEnabled <> l_That.m_GraphStatChangeThresholdEnabled Then Return False
    If m_GraphStatChangeThreshold <> l_That.m_GraphStatChangeThreshold Then Return False
    If m_GraphStatChangeThresholdIsPercentage <> l_That.m_GraphStatChangeThresholdIsPercentage Then Return False
    If m_GraphStatChangeSplitBars <> l_That.m_GraphStatChangeSplitBars Then Return False
    If m_GraphContToVarianceUseDirection <> l_That.m_GraphContToVarianceUseDirection Then Return False
    Return True
  End Function

  ''' <summary>
  ''' The ICloneable form returns the same shallow copy as Clone, typed as Object.
  ''' </summary>
  Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
    Return Me.MemberwiseClone()
  End Function

  ''' <summary>
  ''' MemberwiseClone copies every field. All setting fields are value types or a string, so the
  ''' copy can be changed without affecting the original, while the context reference is shared by
  ''' both.
  ''' </summary>
  Public Function Clone() As SensitivitySettings
    Return DirectCast(Me.MemberwiseClone, SensitivitySettings)
  End Function

#End Region

#Region " Methods/ Function "
#End Region

#Region " Properties "
  Public Property CalculationMethod() As SensitivityTornadoFormat
    Get
      Return m_CalculationMethod
    End Get
    Set(ByVal value As SensitivityTornadoFormat)
      m_CalculationMethod = value
    End Set
  End Property

  Public Property NumDivisions() As Integer
    Get
      Return m_NumDivisions
    End Get
    Set(ByVal value As Integer)
      ' Inclusive range MIN_NUM_DIVISIONS to MAX_NUM_DIVISIONS; a value outside either end throws
      ' and leaves the field unchanged.
      If value < SensitivitySettings.MIN_NUM_DIVISIONS Or value > SensitivitySettings.MAX_NUM_DIVISIONS Then Throw New ArgumentOutOfRangeException("NumDivisions")
      m_NumDivisions = value
    End Set
  End Property

  Public Property Statistic() As DistributionStatistic
    Get
      Return m_Statistic
    End Get
    Set(ByVal value As DistributionStatistic)
      ' Only Mean, Mode and SelectedPercentile are accepted; any other statistic, Median included,
      ' throws.
      If value <> DistributionStatistic.Mean And
         value <> DistributionStatistic.Mode And
         value <> DistributionStatistic.SelectedPercentile Then Throw New ArgumentOutOfRangeException("Statistic")
      m_Statistic = value
    End Set
  End Property

  Public Property Percentile() As Double
    Get
      Return m_Percentile
    End Get
    Set(ByVal value As Double)
      ' Open interval: 0 and 1 themselves throw, so 0.95 is accepted but 1.0 is not.
      If value <= 0 Or value >= 1 Then Throw New ArgumentOutOfRangeException("Percentile")
      m_Percentile = value
    End Set
  End Property

  Public Property GraphMaxSpiderLines() As Integer
    Get
      Return m_GraphMaxSpiderLines
    End Get
    Set(ByVal value As Integer)
      ' Accepts 1 through 10; 0 or 11 throws and leaves the previous value in place.
      If value < 1 Or value > SensitivitySettings.MAX_MAXIMUM_NUM_SPIDER_LINES Then Throw New ArgumentOutOfRangeException("GraphMaxSpiderLines")
      m_GraphMaxSpiderLines = value
    End Set
  End Property

  Public Property GraphMaxTornadoBars() As Integer
    Get
      Return m_GraphMaxTornadoBars
    End Get
    Set(ByVal value As Integer)
      ' Accepts 1 through 16, the same bound as the default, so the default cannot be raised
      ' through this setter.
      If value < 1 Or value > SensitivitySettings.MAX_MAXIMUM_NUM_TORNADO_BARS Then Throw New ArgumentOutOfRangeException("GraphMaxTornadoBars")
      m_GraphMaxTornadoBars = value
    End Set
  End Property

  Public Property GraphStatChangeThresholdEnabled() As Boolean
    Get
      Return m_GraphStatChangeThresholdEnabled
    End Get
    Set(ByVal value As Boolean)
      m_GraphStatChangeThresholdEnabled = value
    End Set
  End Property

  Public Property GraphStatChangeThreshold() As Double
    Get
      Return m_GraphStatChangeThreshold
    End Get
    Set(ByVal value As Double)
      ' Not range-checked, so any Double is kept, negative values included.
      m_GraphStatChangeThreshold = value
    End Set
  End Property

  Public Property GraphStatChangeThresholdIsPercentage() As Boolean
    Get
      Return m_GraphStatChangeThresholdIsPercentage
    End Get
    Set(ByVal value As Boolean)
      m_GraphStatChangeThresholdIsPercentage = value
    End Set
  End Property

  Public Property GraphStatChangeSplitBars() As Boolean
    Get
      Return m_GraphStatChangeSplitBars
    End Get
    Set(ByVal value As Boolean)
      m_GraphStatChangeSplitBars = value
    End Set
  End Property

  Public Property GraphContToVarianceUseDirection() As Boolean
    Get
      Return m_GraphContToVarianceUseDirection
    End Get
    Set(ByVal value As Boolean)
      m_GraphContToVarianceUseDirection = value
    End Set
  End Property

#End Region

End Class
