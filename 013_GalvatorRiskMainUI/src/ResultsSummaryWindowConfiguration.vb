' Holds configuration for result grid windows, graph windows and several dialogs, mostly as plain
' properties that the code filling them must keep consistent. The results summary configuration
' works out which field collection is active from its display mode and points each field's Parent
' at that collection before returning it. The detailed statistics configuration treats its
' general, statistic, percentile and filter group collections as one joined index range.
' SimulationNamesSettings turns a stored name array and a requested count into a bindable list of
' rows, padding it with blank names and capping it at 1000 rows.
Imports System.ComponentModel
Imports Galvator.Risk.Main


Public Class ResultsSummaryWindowConfiguration
    Inherits ResultGridWindowConfiguration

    Public Property NumIssues As Integer
    Public Property NumSimulations As Integer
    Public Property HeaderText As String

    Public Property DisplayMode As ResultsSummaryWindowDisplayMode
    Public Property DefaultInputCategoryType As HeadingType
    Public Property DefaultOutputRangeType As HeadingType
    Public Property InputFields As RiskFieldInfoCollection
    Public Property OutputFields As RiskFieldInfoCollection
    Public Property StatisticFunctionFields As RiskFieldInfoCollection

    ''' <summary>
    ''' Nothing is cached: every read calls GetFieldsByDisplayMode again, so every read also resets
    ''' the Parent of each field in the active collection.
    ''' </summary>
    Public ReadOnly Property ActiveFields As RiskFieldInfoCollection
        Get
            Return GetFieldsByDisplayMode(DisplayMode)
        End Get
    End Property

    ''' <summary>
    ''' Only Inputs, Outputs and StatisticFunctions return a collection; any other mode returns
    ''' Nothing before the loop runs. The collection for the chosen mode must already be assigned,
    ''' because the loop walks it directly.
    ''' </summary>
    Public Function GetFieldsByDisplayMode(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode) As RiskFieldInfoCollection
        Dim fields As RiskFieldInfoCollection
        Select Case p_DisplayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
                fields = Me.InputFields
            Case ResultsSummaryWindowDisplayMode.Outputs
                fields = Me.OutputFields
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
                fields = Me.StatisticFunctionFields
            Case Else
                Return Nothing
        End Select
        ' After this loop, each field's Parent refers to the same collection object the caller
        ' gets back.
        For Each fieldInfo In fields
            fieldInfo.Parent = fields
        Next
        Return fields
    End Function

End Class


Public Class SensitivityAnalysisWindowConfiguration
    Inherits ResultGridWindowConfiguration
    Public Property Fields As RiskFieldInfoCollection

End Class


''' <summary>
''' GroupFields, GeneralGroupFields and DataGroupFields are separate collections, and this class has
''' no lookup that links them.
''' </summary>
Public Class DataWindowConfiguration
    Inherits ResultGridWindowConfiguration
    Public Property GroupFields As RiskFieldInfoCollection
    Public Property GeneralGroupFields As RiskFieldInfoCollection
    Public Property DataGroupFields As RiskFieldInfoCollection
    Public Property DefaultCategoriesOrRanges As HeadingType
End Class

''' <summary>
''' GetGroupFieldByIndex never reads GroupFields; it walks only the general, statistic, percentile
''' and filter collections, in that order.
''' </summary>
Public Class DetailedStatisticsWindowConfiguration
    Inherits ResultGridWindowConfiguration
    Public Property GroupFields As RiskFieldInfoCollection
    Public Property GeneralGroupFields As RiskFieldInfoCollection
    Public Property StatisticGroupFields As RiskFieldInfoCollection
    Public Property PercentileGroupFields As RiskFieldInfoCollection
    Public Property FilterGroupFields As RiskFieldInfoCollection
    Public Property DefaultCategoriesOrRanges As HeadingType
    ''' <summary>
    ''' Each branch subtracts the counts of the earlier collections. For example, with counts 3, 5,
    ''' 2 and 4, index 9 gives PercentileGroupFields(9-3-5=1), and index 14 or higher returns
    ''' Nothing. GeneralGroupFields must be set for every call, and each later collection must be
    ''' set before an index can reach its branch.
    ''' </summary>
    Public Function GetGroupFieldByIndex(ByVal p_Index As Integer) As RiskFieldInfo
        If p_Index < GeneralGroupFields.Count Then
            Return GeneralGroupFields(p_Index)
        ElseIf p_Index < GeneralGroupFields.Count + StatisticGroupFields.Count Then
            Return StatisticGroupFields(p_Index - GeneralGroupFields.Count)
        ElseIf p_Index < GeneralGroupFields.Count + StatisticGroupFields.Count + PercentileGroupFields.Count Then
            Return PercentileGroupFields(p_Index - GeneralGroupFields.Count - StatisticGroupFields.Count)
        ElseIf p_Index < GeneralGroupFields.Count + StatisticGroupFields.Count + PercentileGroupFields.Count + FilterGroupFields.Count Then
            Return FilterGroupFields(p_Index - GeneralGroupFields.Count - StatisticGroupFields.Count - PercentileGroupFields.Count)
        End If
        Return Nothing
    End Function
End Class

Public Class PercentileDefaultsDialogConfiguration
    Public Property Fields As RiskFieldInfoCollection
End Class

Public Class SimulationNamesDialogConfiguration
    Public Property Fields As RiskFieldInfoCollection
End Class
Public Class SimulationNamesSettings
    Public Property SimulationNames As String()
    Public Property NoSimulationsSpecified As Integer
    ''' <summary>
    ''' The constructor keeps the array it is given, as the same reference, with no copy made.
    ''' </summary>
    Public Sub New(ByVal p_SimulationNamesList As String(), ByVal p_NoSimulationsSpecified As Integer)
        SimulationNames = p_SimulationNamesList
        NoSimulationsSpecified = p_NoSimulationsSpecified
    End Sub
    ''' <summary>
    ''' The row count is the larger of the number of stored names and NoSimulationsSpecified, capped
    ''' at 1000. For example, 3 names with 5 requested gives 3 named rows then 2 blank rows, while
    ''' 1200 names gives only the first 1000. A Nothing array counts as zero names.
    ''' </summary>
    Public Function CreateBindingList() As BindingList(Of SimulationName)
        Dim bindingList As New BindingList(Of SimulationName)
        Dim noOfEntries As Integer = If(SimulationNames Is Nothing, 0, SimulationNames.Count)
        Dim noOfGUIRows As Integer = Math.Max(noOfEntries, NoSimulationsSpecified)
        ' The cap applies even when more names are stored, so names past index 999 get no row.
        If noOfGUIRows > 1000 Then noOfGUIRows = 1000
        For index As Integer = 0 To noOfGUIRows - 1
            If index < noOfEntries Then
                bindingList.Add(New SimulationName(SimulationNames(index)))
            Else
                bindingList.Add(New SimulationName())
            End If
        Next
        Return bindingList
    End Function
End Class

''' <summary>
''' Wraps each name in an object, so that every BindingList row has a settable Name property.
''' </summary>
Public Class SimulationName
    Public Property Name As String
    Public Sub New(ByVal p_Name As String)
        Name = p_Name
    End Sub
    ''' <summary>
    ''' Padding rows start with an empty name rather than Nothing.
    ''' </summary>
    Public Sub New()
        Name = ""
    End Sub
End Class

Public Class ScenarioSettingsDialogConfiguration
    Public Property Fields As RiskFieldInfoCollection
End Class

''' <summary>
''' Holds state only and has no logic; the flags here are not checked against DisplayMode or against
''' each other.
''' </summary>
Public Class BrowseResultWindowConfiguration
    Inherits ResultWindowConfiguration
    Public Property PrimaryCurveIsOutput As Boolean
    Public Property AddOverlayEnabled As Boolean
    Public Property ClearOverlaysEnabled As Boolean
    Public Property OverlayManagerEnabled As Boolean
    Public Property SensitivitySettingsVisible As Boolean
    Public Property ScenarioSettingsVisible As Boolean
    Public Property DisplayMode As BrowseWindowDisplayMode
    Public Property SensitivitiesAndScenariosAllowed As Boolean
    Public Property DistributionDisplayFormat As DistDisplayFormat
    Public Property DistributionResolvedDisplayFormat As DistDisplayFormat
    Public Property DistributionSecondaryAxisOverlay As DistSecondaryAxisOverlay
    Public Property ConditionalSensitivityGraphsAllowed As Boolean
    Public Property SelectedSensitivityType As SensitivityGraphType
    Public Property ScenarioDescriptions As List(Of String)
    Public Property SelectedScenario As Integer
    Public Property ScenarioDisplayMode As ScenarioDisplayMode

    ''' <summary>
    '''   Whether or not results window is opened from browse results
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    '''   If run at the completion of a filter run the booleans in BrowseResultStyleConfiguration
    '''   do not necessarily match up with those parameters that are contained in Browse Result configuration. this
    '''   variable is used to inhibit action on those booleans
    ''' </remarks>
    Public Property BrowseModeWindow As Boolean
End Class

''' <summary>
''' Like the browse configuration, this class has no behaviour of its own, so whatever code assigns
''' these properties keeps them consistent.
''' </summary>
Public Class SummaryGraphWindowConfiguration
    Inherits ResultWindowConfiguration
    Public Property DisplayMode As SummaryGraphWindowDisplayMode
    Public Property AddResultsEnabled As Boolean
    Public Property ShowSimulationPathEnabled As Boolean
    Public Property DisableGraphAnimationControls As Boolean 'true during run if ShowAnimationControls config setting is false
    Public Property DisableGraphAnimation As Boolean ' true if during run and SSP configuration setting is true
    Public Property CurrentIteration As Integer
End Class
