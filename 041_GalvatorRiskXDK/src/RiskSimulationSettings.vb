Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.Graphing
Imports Galvator.Risk.Simulation
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.Core.Dialogs
Imports Galvator.DT.XLUtil

''' <summary>@exclude The RiskSimulationSettings contains a collection of simulation settings.</summary>
<ComVisibleAttribute(True)> _
<ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
Public Class RiskSimulationSettings

    ''' <summary>
    ''' Friend, so COM clients and other assemblies cannot create this class; instances are only
    ''' made inside this assembly. The class interface is AutoDual, so early-bound clients
    ''' depend on member order. Adding, removing or reordering public members changes that
    ''' interface.
    ''' </summary>
    Friend Sub New()

    End Sub


    Public Sub Reserved(ByVal param8 As Integer)

    End Sub

#Region "Methods"

    ''' <summary>
    ''' Hidden from COM so it stays off the AutoDual class interface. Deferring to Object keeps
    ''' the default hash.
    ''' </summary>
    <ComVisibleAttribute(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function


    ''' <summary>
    ''' Hidden from COM like GetHashCode. Deferring to Object means two wrappers compare equal
    ''' only when they are the same instance, even though every instance reads the same live
    ''' settings.
    ''' </summary>
    <ComVisibleAttribute(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>@exclude The ResetToDefaults method resets this object to user default values.</summary>
    Public Sub ResetToDefaults(Optional ByVal p_RemoveSettingsFromOpenWorkbooks As Boolean = False)
        ' The flag is passed straight through. A COM client that omits it sends False.
        g_Application.Simulation.ResetSimulationSettingsToUserDefaults(p_RemoveSettingsFromOpenWorkbooks)
    End Sub

    ''' <summary>@exclude The ShowDialog method displays the dialog used to configure simulation settings.</summary>
    Public Function ShowDialog() As Boolean
        ' The Boolean from the dialog command is returned unchanged to the client.
        Return Galvator.Risk.Manager.SimulationCommands.DisplaySimulationSettingsDialog()
    End Function

    ''' <summary>@exclude The SaveToWorkbook method removes any settings stored with the workbook and then stores the current settings information with the workbook.</summary>
    Public Sub SaveToWorkbook(ByVal p_Workbook As Excel.Workbook)
        ' This writes the live settings object, so every value changed through this wrapper's
        ' setters is included. The False argument is fixed; clients cannot choose it.
        CurrentSettings.SaveToWorkbook(p_Workbook, False)
    End Sub

    ''' <summary>@exclude The LoadFromWorkbook method loads the simulation settings from the workbook if they are present. If no settings are present then the user defaults are loaded instead.</summary>
    Public Function LoadFromWorkbook(ByVal p_Workbook As Excel.Workbook) As Boolean
        ' WorkbookContainsSettings returns a number, and only a value above zero counts as
        ' stored settings. Zero or a negative result both fall through to the no-settings
        ' path.
        Dim hasSettings As Boolean = (SimulationSettings.WorkbookContainsSettings(g_Context, p_Workbook) > 0)
        ' When nothing is stored, Nothing is passed in place of the workbook, so the
        ' constructor is never asked to read from it. The summary above says user defaults are
        ' loaded in that case.
        Dim newSettings As New SimulationSettings(g_Context, If(hasSettings, p_Workbook, Nothing))
        ' This replaces the whole settings object rather than copying values into it. Any
        ' change made through this wrapper's setters that was not saved to a workbook first is
        ' dropped here.
        g_Application.Simulation.Settings = newSettings
        ' The Excel interface is refreshed only after the new settings object is in place.
        ' Moving this call above the assignment would refresh from the settings being
        ' replaced.
        g_Application.ExcelInterface.Update(True, True, False)

        ' True means the settings came from the workbook. False means the workbook held none,
        ' yet the live settings were still replaced and the interface still refreshed.
        Return hasSettings
    End Function

#End Region

#Region "Properties"


    ''' <summary>@exclude The NumIterations property sets or returns the simulation iteration number. This sets the number of times each input will generate a random value, or iterate, in a simulation. At the end of each iteration, the values in the output cells are recorded. Convergence Testing must be turned off for the simulation to run for the number of iterations specified.</summary>
    Public Property NumIterations As Integer
        Get
            ' Like every property in this class, this goes straight to the live settings
            ' object. No range or consistency checks are made here, for example between
            ' NumIterations and MaxAutoIterations, so any such checks rest with
            ' SimulationSettings.
            Return CurrentSettings.NumIterations
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.NumIterations = value
        End Set
    End Property

    ''' <summary>@exclude The MaxAutoIterations property sets or returns the maximum number of iterations that will be run when using automatic stopping.</summary>
    Public Property MaxAutoIterations As Integer
        Get
            Return CurrentSettings.MaxAutoIterations
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.MaxAutoIterations = value
        End Set
    End Property

    ''' <summary>@exclude The NumSimulations property sets or returns the number of simulations to run. To run more than one simulation, increase this value.</summary>
    Public Property NumSimulations As Integer
        Get
            Return CurrentSettings.NumSimulations
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.NumSimulations = value
        End Set
    End Property

    ''' <summary>@exclude The MultipleCPUMode property sets or returns whether or not multiple CPU threads will be used during a simulation.</summary>
    Public Property MultipleCPUMode As RiskMultipleCPUMode
        Get
            Return CurrentSettings.MultipleCPUMode
        End Get
        Set(ByVal value As RiskMultipleCPUMode)
            CurrentSettings.MultipleCPUMode = value
        End Set
    End Property

    ''' <summary>@exclude The MultipleCPUCount property sets or returns the number of CPUs (or threads) which will be used for a multiple CPU simulation.</summary>
    Public Property MultipleCPUCount As Integer
        Get
            Return CurrentSettings.MultipleCPUCount
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.MultipleCPUCount = value
        End Set
    End Property

    ''' <summary>@exclude The StdRecalcBehavior property sets or returns whether standard recalcs will behave as simulations with a single iteration or use only the static values of the Monte Carlo functions.</summary>
    Public Property StdRecalcBehavior As RiskStandardRecalcBehavior
        Get
            Return CurrentSettings.StdRecalcBehavior
        End Get
        Set(ByVal value As RiskStandardRecalcBehavior)
            CurrentSettings.StdRecalcBehavior = value
        End Set
    End Property

    ''' <summary>@exclude The StdRecalcWithoutRiskStatic property sets or returns how recalcs without generating new random values (regular Excel recalcs invoked by pressing F9) should use the results of the Monte Carlo functions.</summary>
    Public Property StdRecalcWithoutRiskStatic As RiskStaticValueType
        Get
            Return CurrentSettings.StdRecalcWithoutRiskStatic
        End Get
        Set(ByVal value As RiskStaticValueType)
            CurrentSettings.StdRecalcWithoutRiskStatic = value
        End Set
    End Property

    ''' <summary>@exclude The StdRecalcWithoutRiskStaticPercentile property sets or returns the percentile to use when the StdRecalcWithoutRiskStatic property selects a percentile value.</summary>
    Public Property StdRecalcWithoutRiskStaticPercentile As Double
        Get
            ' Every Double property in this class passes through
            ' Globals.ProcessOutgoingDoubleValue when read and
            ' Globals.ProcessIncomingDoubleValue when written. Keep the pair together on any
            ' new Double property, so reads and writes stay consistent with each other.
            Return Globals.ProcessOutgoingDoubleValue(CurrentSettings.StdRecalcWithoutRiskStaticPercentile)
        End Get
        Set(ByVal value As Double)
            ' This is the incoming half of the pair used in the getter above. The stored value
            ' is whatever ProcessIncomingDoubleValue returns, not the raw client value.
            CurrentSettings.StdRecalcWithoutRiskStaticPercentile = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property

    ''' <summary>@exclude The StdRecalcActiveSimulationNumber property sets or returns which values are taken from the previously run simulation for the Excel recalc.</summary>
    Public Property StdRecalcActiveSimulationNumber As Integer
        Get
            Return CurrentSettings.StdRecalcActiveSimulationNumber
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.StdRecalcActiveSimulationNumber = value
        End Set
    End Property

    ''' <summary>@exclude SimulationNames property sets or returns the simulation names for multiple simulations.</summary>
    <ComVisibleAttribute(False)>
    Public Property SimulationNames As String()
        Get
            ' This String() property is hidden from COM. COM clients reach the names through
            ' SimulationNames_GetArray and SimulationNames_SetArray, which also handle the
            ' base index. The getter and setter pass the array straight to and from the live
            ' settings.
            Return CurrentSettings.SimulationNames
        End Get
        Set(ByVal value As String())
            CurrentSettings.SimulationNames = value
        End Set
    End Property

    ''' <summary>@exclude 'SimulationNames_GetArray' returns the simulation names as a COM 
    ''' SafeArray of Strings, using the configured base index.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function SimulationNames_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> Array

        ' Nothing and a zero-length array give the same result, so a client cannot tell "never
        ' set" from "set to empty".
        If CurrentSettings.SimulationNames Is Nothing OrElse _
            CurrentSettings.SimulationNames.Count = 0 Then

            ' COM clients receive Nothing rather than an empty SafeArray, and must check for
            ' that before reading bounds.
            Return Nothing
        Else
            ' Names are stored zero-based and shifted to g_BaseIndex for the client. With
            ' three names and g_BaseIndex = 1, the client gets bounds 1 to 3; with g_BaseIndex
            ' = 0, it gets 0 to 2.
            Return ArrayUtil.ArrayChangeBaseIndex(CurrentSettings.SimulationNames, GetType(String), _
                                    g_BaseIndex)
        End If
    End Function

    ''' <summary>@exclude 'SimulationNames_SetArray' sets the simulation names from a COM 
    ''' SafeArray of Strings.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SimulationNames_SetArray(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef p_SimulationNames As Array)

        ' A missing array and an empty array are treated alike, so an empty array never
        ' reaches ArrayChangeBaseIndex.
        If p_SimulationNames Is Nothing OrElse p_SimulationNames.Length = 0 Then

            ' This leaves the same state as SimulationNames_Clear. Passing an empty array is
            ' therefore the COM way to clear the names.
            CurrentSettings.SimulationNames = Nothing
        Else
            ' Whatever lower bound the client's array has, the stored array starts at index 0.
            ' For example, a VBA array declared 1 To 3 is stored with indices 0 to 2. Because
            ' of this, SimulationNames_GetArray can apply g_BaseIndex on the way out without
            ' knowing how the array was built.
            CurrentSettings.SimulationNames = DirectCast(ArrayUtil.ArrayChangeBaseIndex(p_SimulationNames, GetType(String), 0), String()) 'force to zero based
        End If

    End Sub

    ''' <summary>@exclude 'SimulationNames_Clear' clears the simulation names.</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SimulationNames_Clear()
        ' Clearing stores Nothing, the same value SimulationNames_SetArray stores for an empty
        ' array. SimulationNames_GetArray then returns Nothing.
        CurrentSettings.SimulationNames = Nothing
    End Sub

    ''' <summary>@exclude The AutomaticResultsDisplay property sets or returns the current setting for automatic results display.</summary>
    Public Property AutomaticResultsDisplay As RiskAutomaticResultsDisplay
        Get
            Return CurrentSettings.AutomaticResultsDisplay
        End Get
        Set(ByVal value As RiskAutomaticResultsDisplay)
            CurrentSettings.AutomaticResultsDisplay = value
        End Set
    End Property

    ''' <summary>@exclude The MinimizeExcel property sets or returns whether Excel windows are minimized to speed up simulation display.</summary>
    Public Property MinimizeExcel As Boolean
        Get
            Return CurrentSettings.MinimizeExcel
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.MinimizeExcel = value
        End Set
    End Property

    ''' <summary>@exclude The ShowSimulationProgressWindow property sets or returns whether or not to display the progress window during a simulation.</summary>
    Public Property ShowSimulationProgressWindow As Boolean
        Get
            Return CurrentSettings.ShowSimulationProgressWindow
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ShowSimulationProgressWindow = value
        End Set
    End Property

    ''' <summary>@exclude The ShowExcelRecalculations property sets or returns whether Excel recalculations are shown during simulations. When this setting is off simulations take less time.</summary>
    Public Property ShowExcelRecalculations As Boolean
        Get
            Return CurrentSettings.ShowExcelRecalculations
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ShowExcelRecalculations = value
        End Set
    End Property

    ''' <summary>@exclude The PauseOnOutputErrors property sets or returns whether or not to pause when an output contains an error value (such as a divide by zero).</summary>
    Public Property PauseOnOutputErrors As Boolean
        Get
            Return CurrentSettings.PauseOnOutputErrors
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.PauseOnOutputErrors = value
        End Set
    End Property

    ''' <summary>@exclude The LiveUpdate property sets or returns whether or not graphs and results are updated during a simulation.</summary>
    Public Property LiveUpdate As Boolean
        Get
            Return CurrentSettings.LiveUpdate
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.LiveUpdate = value
        End Set
    End Property

    ''' <summary>@exclude The RandomNumberGenerator property sets or returns the type of random number generator to be used in simulation.</summary>
    Public Property RandomNumberGenerator As RiskRandomNumberGenerator
        Get
            Return CurrentSettings.RandomNumberGenerator
        End Get
        Set(ByVal value As RiskRandomNumberGenerator)
            CurrentSettings.RandomNumberGenerator = value
        End Set
    End Property

    ''' <summary>@exclude The RandomSeed property sets or returns the numerical seed from which the random values for the simulation are generated. Specifying a seed lets the user repeat a simulation with exactly the same random values.</summary>
    Public Property RandomSeed As Integer
        Get
            Return CurrentSettings.RandomSeed
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.RandomSeed = value
        End Set
    End Property

    ''' <summary>@exclude The RandomSeedChangesForMultipleSimulations property sets or returns whether the random seed changes between simulations when more than one simulation is run.</summary>
    Public Property RandomSeedChangesForMultipleSimulations As Boolean
        Get
            Return CurrentSettings.RandomSeedChangesForMultipleSimulations
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.RandomSeedChangesForMultipleSimulations = value
        End Set
    End Property

    ''' <summary>@exclude The CollectDistributionSamples property determines whether or not to collect a sample of the distributions during simulation.</summary>
    Public Property CollectDistributionSamples As RiskCollectDistributionSamples
        Get
            Return CurrentSettings.CollectDistributionSamples
        End Get
        Set(ByVal value As RiskCollectDistributionSamples)
            CurrentSettings.CollectDistributionSamples = value
        End Set
    End Property

    ''' <summary>@exclude The SmartSensitivityAnalysisEnabled property sets or returns whether or not smart sensitivity analysis is performed.</summary>
    Public Property SmartSensitivityAnalysisEnabled As Boolean
        Get
            Return CurrentSettings.SmartSensitivityAnalysisEnabled
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.SmartSensitivityAnalysisEnabled = value
        End Set
    End Property

    ''' <summary>@exclude The StatisticFunctionUpdating property sets or returns the type of statistic function updating used in simulations.</summary>
    Public Property StatisticFunctionUpdating As RiskStatisticFunctionUpdating
        Get
            Return CurrentSettings.StatisticFunctionUpdating
        End Get
        Set(ByVal value As RiskStatisticFunctionUpdating)
            CurrentSettings.StatisticFunctionUpdating = value
        End Set
    End Property

    ''' <summary>@exclude The SamplingType property sets or returns the type of sampling used by default for all inputs in the current model.</summary>
    Public Property SamplingType As RiskSamplingType
        Get
            Return CurrentSettings.SamplingType
        End Get
        Set(ByVal value As RiskSamplingType)
            CurrentSettings.SamplingType = value
        End Set
    End Property

    ''' <summary>@exclude The CorrelationEnabledState property sets or returns whether correlation is turned on or off for the entire model.</summary>
    Public Property CorrelationEnabledState As RiskCorrelationEnabledState
        Get
            Return CurrentSettings.CorrelationEnabledState
        End Get
        Set(ByVal value As RiskCorrelationEnabledState)
            CurrentSettings.CorrelationEnabledState = value
        End Set
    End Property

    ''' <summary>@exclude The MacroMode property sets or returns which macros are allowed to run.</summary>
    Public Property MacroMode As RiskMacroMode
        Get
            Return CurrentSettings.MacroMode
        End Get
        Set(ByVal value As RiskMacroMode)
            ' This is the only setter here that routes its value through CheckEnumeration
            ' before storing it. The other enum setters store the client's value as given. The
            ' property name is passed along with the value.
            CurrentSettings.MacroMode = CheckEnumeration.MacroMode(value, "MacroMode")
        End Set
    End Property

    ''' <summary>@exclude The MacroBeforeSimulationEnabled property sets or returns whether or not to allow the macro specified with the MacroBeforeSimulation property to be run.</summary>
    Public Property MacroBeforeSimulationEnabled As Boolean
        Get
            Return CurrentSettings.MacroBeforeSimulationEnabled
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.MacroBeforeSimulationEnabled = value
        End Set
    End Property

    ''' <summary>@exclude The MacroBeforeSimulation property sets or returns which macro to run before a simulation is run.</summary>
    Public Property MacroBeforeSimulation As String
        Get
            Return CurrentSettings.MacroBeforeSimulation
        End Get
        Set(ByVal value As String)
            CurrentSettings.MacroBeforeSimulation = value
        End Set
    End Property

    ''' <summary>@exclude The MacroBeforeRecalculationEnabled property sets or returns whether or not to allow the macro specified with the MacroBeforeRecalculation property to be run.</summary>
    Public Property MacroBeforeRecalculationEnabled As Boolean
        Get
            Return CurrentSettings.MacroBeforeRecalculationEnabled
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.MacroBeforeRecalculationEnabled = value
        End Set
    End Property

    ''' <summary>@exclude The MacroBeforeRecalculation property sets or returns which macro to run before a recalculation is done.</summary>
    Public Property MacroBeforeRecalculation As String
        Get
            Return CurrentSettings.MacroBeforeRecalculation
        End Get
        Set(ByVal value As String)
            CurrentSettings.MacroBeforeRecalculation = value
        End Set
    End Property

    ''' <summary>@exclude The MacroAfterRecalculationEnabled property sets or returns whether or not to allow the macro specified with the MacroAfterRecalculation property to be run.</summary>
    Public Property MacroAfterRecalculationEnabled As Boolean
        Get
            Return CurrentSettings.MacroAfterRecalculationEnabled
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.MacroAfterRecalculationEnabled = value
        End Set
    End Property

    ''' <summary>@exclude The MacroAfterRecalculation property sets or returns which macro to run after a recalculation is done.</summary>
    Public Property MacroAfterRecalculation As String
        Get
            Return CurrentSettings.MacroAfterRecalculation
        End Get
        Set(ByVal value As String)
            CurrentSettings.MacroAfterRecalculation = value
        End Set
    End Property

    ''' <summary>@exclude The MacroAfterSimulationEnabled property sets or returns whether or not to allow the macro specified with the MacroAfterSimulation property to be run.</summary>
    Public Property MacroAfterSimulationEnabled As Boolean
        Get
            Return CurrentSettings.MacroAfterSimulationEnabled
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.MacroAfterSimulationEnabled = value
        End Set
    End Property

    ''' <summary>@exclude The MacroAfterSimulation property sets or returns which macro to run after a simulation is done.</summary>
    Public Property MacroAfterSimulation As String
        Get
            Return CurrentSettings.MacroAfterSimulation
        End Get
        Set(ByVal value As String)
            CurrentSettings.MacroAfterSimulation = value
        End Set
    End Property

    ''' <summary>@exclude The MacroRecalculationBehavior property sets or returns whether regular Excel recalculations (F9) should run the macros specified.</summary>
    Public Property MacroRecalculationBehavior As RiskMacroRecalculationBehavior
        Get
            Return CurrentSettings.MacroRecalculationBehavior
        End Get
        Set(ByVal value As RiskMacroRecalculationBehavior)
            CurrentSettings.MacroRecalculationBehavior = value
        End Set
    End Property

    ''' <summary>@exclude The GoalSeekTargetCell property sets or returns the output cell used as the Goal Seek target.</summary>
    Public Property GoalSeekTargetCell As Excel.Range
        Get
            ' The Range is passed through as given, in both directions, with no check that it
            ' belongs to an open workbook.
            Return CurrentSettings.GoalSeekTargetCell
        End Get
        Set(ByVal value As Excel.Range)
            CurrentSettings.GoalSeekTargetCell = value
        End Set
    End Property

    ''' <summary>@exclude The GoalSeekTargetValue property sets or returns the value to seek in the output.</summary>
    Public Property GoalSeekTargetValue As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(CurrentSettings.GoalSeekTargetValue)
        End Get
        Set(ByVal value As Double)
            CurrentSettings.GoalSeekTargetValue = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property

    ''' <summary>@exclude The GoalSeekChangingCell property sets or returns the input cell to modify during Goal Seek.</summary>
    Public Property GoalSeekChangingCell As Excel.Range
        Get
            Return CurrentSettings.GoalSeekChangingCell
        End Get
        Set(ByVal value As Excel.Range)
            CurrentSettings.GoalSeekChangingCell = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergenceTestingEnabled property sets or returns whether automatic stopping on convergence is on (True) or off (False) for a simulation.</summary>
    Public Property ConvergenceTestingEnabled As Boolean
        Get
            Return CurrentSettings.ConvergenceTestingEnabled
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ConvergenceTestingEnabled = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergenceTestingPeriod property sets or returns how often convergence is tested during a simulation.</summary>
    Public Property ConvergenceTestingPeriod As Integer
        Get
            Return CurrentSettings.ConvergenceTestingPeriod
        End Get
        Set(ByVal value As Integer)
            CurrentSettings.ConvergenceTestingPeriod = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergenceTestAllOutputs property sets or returns whether all outputs in the current model are tested for convergence.</summary>
    Public Property ConvergenceTestAllOutputs As Boolean
        Get
            Return CurrentSettings.ConvergenceTestAllOutputs
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ConvergenceTestAllOutputs = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergenceTolerance property sets or returns the convergence tolerance percentage.</summary>
    Public Property ConvergenceTolerance As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(CurrentSettings.ConvergenceTolerance)
        End Get
        Set(ByVal value As Double)
            CurrentSettings.ConvergenceTolerance = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property

    ''' <summary>@exclude The ConvergenceConfidenceLevel property represents the percentage of the time the resulting figure should be within a defined error range.</summary>
    Public Property ConvergenceConfidenceLevel As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(CurrentSettings.ConvergenceConfidenceLevel)
        End Get
        Set(ByVal value As Double)
            CurrentSettings.ConvergenceConfidenceLevel = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property

    ''' <summary>@exclude Whether or not to perform a mean-convergence test</summary>
    Public Property ConvergencePerformMeanTest As Boolean
        Get
            Return CurrentSettings.ConvergencePerformMeanTest
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ConvergencePerformMeanTest = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergencePerformStdDeviationTest property sets or returns whether to perform a standard deviation-convergence test.</summary>
    Public Property ConvergencePerformStdDeviationTest As Boolean
        Get
            Return CurrentSettings.ConvergencePerformStdDeviationTest
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ConvergencePerformStdDeviationTest = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergencePerformPercentileTest property sets or returns whether to perform a percentile-convergence test.</summary>
    Public Property ConvergencePerformPercentileTest As Boolean
        Get
            Return CurrentSettings.ConvergencePerformPercentileTest
        End Get
        Set(ByVal value As Boolean)
            CurrentSettings.ConvergencePerformPercentileTest = value
        End Set
    End Property

    ''' <summary>@exclude The ConvergencePercentileToTest property sets or returns which percentile to test.</summary>
    Public Property ConvergencePercentileToTest As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(CurrentSettings.ConvergencePercentileToTest)
        End Get
        Set(ByVal value As Double)
            CurrentSettings.ConvergencePercentileToTest = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property

#End Region

#Region "Internal Implementation"

    ''' <summary>
    ''' This wrapper holds no state of its own. Every property reads
    ''' g_Application.Simulation.Settings again on each call, so after LoadFromWorkbook swaps in
    ''' a new settings object, all getters and setters here act on the new one at once. Do not
    ''' cache the result in a field, or this wrapper would keep editing a settings object that
    ''' is no longer in use.
    ''' </summary>
    Private ReadOnly Property CurrentSettings As SimulationSettings
        Get
            Return Globals.g_Application.Simulation.Settings
        End Get
    End Property

#End Region

End Class
