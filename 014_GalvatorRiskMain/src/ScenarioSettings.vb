' Holds the scenario analysis display settings: a display mode and a list of scenario definitions,
' each with a percentile flag and lower and upper bounds. An instance is loaded either from
' registry defaults under a path derived from the context, from built-in defaults, or from a
' pipe-delimited persistence string. PersistenceString writes that same string format back, and
' SaveAsDefaults writes to the registry path the public constructor reads. Equals compares the
' display mode and the first three scenarios. Clone copies the list so that the copy can be edited
' without touching the original.
Imports Galvator.DT.Core

''' <summary>
''' Represents Scenario Analysis table display settings
''' </summary>
Partial Public Class ScenarioSettings
    Implements ICloneable
    Private m_Context As RiskContext

#Region " Class constants "

    ' Number of scenarios (like high/medium/low)
    Public Const NUM_SCENARIO_DEFAULTS As Integer = 3

    ' inputs with significance values >= threshold will be preselected in the Inputs Significance dialog
    Public Const SIGNIFICANCE_THRESHOLD As Double = 0.5 ' percent

#End Region ' Class constants

#Region " Constructor "

    ''' <summary>
    ''' The registry path is stored even when internal defaults are read, so SaveAsDefaults on such
    ''' an instance still writes to the user's registry defaults.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        ' Set up defaults reg key
        MyBase.New()

        m_Context = p_Context
        m_DefaultsRegistryPath = p_Context.SettingDefaults(False) & "\Scenario Analysis"

        Dim l_Store As PersistenceStore
        If p_UseInternalDefaults Then
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        End If
        ' ReadProperties always builds exactly NUM_SCENARIO_DEFAULTS scenarios, so a new instance
        ' has three entries whatever the store holds.
        ReadProperties(l_Store)
    End Sub

    ''' <summary>
    ''' Settings saved here are what the next instance built with p_UseInternalDefaults False reads
    ''' back, key for key.
    ''' </summary>
    Public Sub SaveAsDefaults()
        ' Write current settings to registry defaults
        Dim l_Store As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(l_Store)
    End Sub

    ''' <summary>
    ''' Set by both constructors to the context's defaults root plus "\Scenario Analysis".
    ''' </summary>
    Private m_DefaultsRegistryPath As String

#End Region ' Constructor

#Region " Properties "

    ' The display mode.
    Public Property DisplayMode As ScenarioDisplayMode

    ' The scenarios
    Public Property Scenarios As List(Of ScenarioDefinition)

    ''' <summary>
    ''' Get default settings for the specified scenario
    ''' </summary>
    Public Shared ReadOnly Property InternalDefault(p_ScenarioIndex As Integer) As ScenarioDefinition
        Get
            ' Each call returns a new definition, so callers may change it freely; any index
            ' outside 0 to NUM_SCENARIO_DEFAULTS - 1 throws.
            Select Case p_ScenarioIndex
                Case 0
                    ' high
                    Return New ScenarioDefinition(True, 0.75, 1.0)
                Case 1
                    ' low
                    Return New ScenarioDefinition(True, 0, 0.25)
                Case 2
                    ' very high
                    Return New ScenarioDefinition(True, 0.9, 1.0)
                Case Else
                    Throw New ArgumentOutOfRangeException("ScenarioIndex")
            End Select
        End Get
    End Property

#End Region ' Properties

#Region " Serialization and parsing "

    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
        ' The third argument is the fallback used when the store has no value, so a missing key
        ' yields InputSignificance.
        DisplayMode = p_Store.ReadEnum("DisplayMode", Nothing, ScenarioDisplayMode.InputSignificance)

        Scenarios = New List(Of ScenarioDefinition)()
        For i As Integer = 0 To ScenarioSettings.NUM_SCENARIO_DEFAULTS - 1
            Dim lDefaults As ScenarioDefinition = ScenarioSettings.InternalDefault(i)
            ' Keys are 1-based: the scenario at index 0 reads "IsPercentile1",
            ' "ScenarioLowerBound1" and "ScenarioUpperBound1".
            Dim lIndex As String = (i + 1).ToString()
            ' Each field falls back to its own internal default, so a store holding only some keys
            ' yields a mix of stored and default values.
            lDefaults.IsPercentile = p_Store.ReadValue("IsPercentile" + lIndex, Nothing, ScenarioSettings.InternalDefault(i).IsPercentile)
            lDefaults.LowerBound = p_Store.ReadValue("ScenarioLowerBound" + lIndex, Nothing, ScenarioSettings.InternalDefault(i).LowerBound)
            lDefaults.UpperBound = p_Store.ReadValue("ScenarioUpperBound" + lIndex, Nothing, ScenarioSettings.InternalDefault(i).UpperBound)
            Scenarios.Add(lDefaults)
        Next
    End Sub

    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
        ' The mode is stored as its integer value, which ReadEnum converts back when reading.
        p_Store.WriteValue("DisplayMode", Nothing, CInt(DisplayMode))

        ' Loops over Scenarios.Count, while ReadProperties reads back only suffixes 1 to
        ' NUM_SCENARIO_DEFAULTS.
        For i As Integer = 0 To Scenarios.Count - 1
            Dim lIndex As String = (i + 1).ToString()
            p_Store.WriteValue("IsPercentile" + lIndex, Nothing, Scenarios(i).IsPercentile)
            p_Store.WriteValue("ScenarioLowerBound" + lIndex, Nothing, Scenarios(i).LowerBound)
            p_Store.WriteValue("ScenarioUpperBound" + lIndex, Nothing, Scenarios(i).UpperBound)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null or empty string and for any exception raised while parsing, so
    ''' callers test for Nothing instead of catching errors.
    ''' </summary>
    Public Shared Function CreateFromPersistenceString(p_Context As RiskContext, p_String As String) As ScenarioSettings
        If String.IsNullOrEmpty(p_String) Then
            Return Nothing
        End If

        Try
            Return New ScenarioSettings(p_Context, p_String)

        Catch l_e As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expects exactly four fields separated by "|": the display mode, then three scenario strings,
    ''' as PersistenceString produces. Any other count throws, which CreateFromPersistenceString
    ''' turns into Nothing.
    ''' </summary>
    Private Sub New(p_Context As RiskContext, p_PersistenceString As String)
        m_Context = p_Context
        ' The same registry path is derived here, so SaveAsDefaults works on parsed instances too.
        m_DefaultsRegistryPath = p_Context.SettingDefaults(False) & "\Scenario Analysis"

        Dim lParams() As String = p_PersistenceString.Split("|"c)
        If lParams.Length <> 4 Then
            Throw New InvalidOperationException("Invalid Scenario Analysis serialization string.")
        End If

        ' The first field is the mode's integer text; text that cannot be converted throws and
        ' ends the parse.
        Me.DisplayMode = CType(lParams(0), ScenarioDisplayMode)

        Scenarios = New List(Of ScenarioDefinition)()
        For i As Integer = 0 To ScenarioSettings.NUM_SCENARIO_DEFAULTS - 1
            Scenarios.Add(New ScenarioDefinition(lParams(i + 1)))
        Next
    End Sub

    ''' <summary>
    ''' With the usual three scenarios the result has four "|"-separated fields: the mode's integer
    ''' followed by each scenario's own serialized text, matching what the parsing constructor
    ''' requires.
    ''' </summary>
    Public Function PersistenceString() As String
        ' Starting from an empty string, the &= below turns the integer mode into its decimal
        ' text.
        Dim l_PersistenceString As String = ""

        l_PersistenceString &= CType(DisplayMode, Int32)

        For Each lScenarioDefinition As ScenarioDefinition In Scenarios
            l_PersistenceString &= "|" & lScenarioDefinition.SerializeToString()
        Next

        Return l_PersistenceString
    End Function

#End Region ' Serialization and parsing

#Region " Equals, ICloneable "

    ''' <summary>
    ''' Scenarios are compared by position, so both instances need at least NUM_SCENARIO_DEFAULTS
    ''' entries; the same definitions in a different order are not equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim lSettings As ScenarioSettings = TryCast(obj, ScenarioSettings)
        If lSettings Is Nothing Then
            Return False
        End If

        If Me.DisplayMode <> lSettings.DisplayMode Then
            Return False
        End If

        For i As Integer = 0 To NUM_SCENARIO_DEFAULTS - 1
            If Not Me.Scenarios(i).Equals(lSettings.Scenarios(i)) Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' The interface member delegates to the typed Clone, so both routes give the same independent
    ''' copy.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Overloads Function Clone() As ScenarioSettings
        ' MemberwiseClone copies fields only, so the Scenarios list is copied separately to keep
        ' the clone independent of this instance. Its items are structures, copied by value.
        Dim lClone As ScenarioSettings = CType(MemberwiseClone(), ScenarioSettings)
        lClone.Scenarios = New List(Of ScenarioDefinition)(Scenarios)
        Return lClone
    End Function

#End Region ' Equals, ICloneable

End Class
