Imports Galvator.DT.Core
Imports Galvator.DT.Core.XMLConstants
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

''' <summary>
'''  Class containing settings related to running a simulation (eg number of iterations, 
'''  simulation display options, automatic macros etc)
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDispatch)>
Partial Public Class SimulationSettings
	''' <summary>
	''' Supplies the defaults registry path, localized strings, the Excel application used for
	''' Evaluate and the major version stamped into saved workbooks.
	''' </summary>
	Private m_Context As RiskContext

	''' <summary>
	''' Upper bound enforced by the SimulationNames setter; names are stored as SimName001,
	''' SimName002 and so on, so the 1000th becomes SimName1000.
	''' </summary>
	Public Const SIMULATION_NAMES_MAX_COUNT As Integer = 1000
	''' <summary>
	''' Value -1 meaning the iteration count is chosen automatically; selecting it forces one
	''' simulation and turns convergence testing on (see NumIterations).
	''' </summary>
	Public Const AUTO_NUM_ITERATIONS As Integer = -1
	''' <summary>
	''' Value -1 for RandomSeed meaning no fixed seed; it is saved as RiskUseFixedSeed = False
	''' rather than as a seed value.
	''' </summary>
	Public Const AUTO_SEED As Integer = -1
	''' <summary>
	''' Value -1 for MultipleCPUCount; while it is set, SaveSettings does not write
	''' MultipleCPUManualCount.
	''' </summary>
	Public Const AUTO_NUM_CPUS As Integer = -1

	''' <summary>
	''' Appended to the context's SettingDefaults path to form the registry key that holds defaults.
	''' </summary>
	Private Const DEFAULTS_REGISTRY_KEY_NAME As String = "Simulation Settings"

	''' <summary>
	''' Passed as the Visible argument to Names.Add, so setting names are created hidden from the
	''' workbook's name list.
	''' </summary>
	Private Const DEBUG_FORCE_EXCEL_NAMES_VISIBLE As Boolean = False

	''' <summary>
	''' Registry path used by ReadSetting and WriteSetting whenever no workbook is given; built once
	''' in the constructor.
	''' </summary>
	Private m_DefaultsRegistryPath As String
	''' <summary>
	''' True when settings were loaded from a workbook, changed by a setter or marked by
	''' BeingUsedInSimulation; SaveToWorkbook consults it so untouched defaults are not written into
	''' a workbook. Nothing in this class sets it back to False after construction.
	''' </summary>
	Private m_ChangedFromDefaultsOrUsedInSimulation As Boolean

	''' <summary>
	''' Either AUTO_NUM_ITERATIONS (-1) or a count of at least 1, as the NumIterations setter
	''' enforces.
	''' </summary>
	Private m_NumIterations As Integer
	Private m_MaxAutoIterations As Integer
	Private m_NumSimulations As Integer
	Private m_MultipleCPUMode As MultipleCPUMode
	Private m_MultipleCPUCount As Integer

	Private m_StdRecalcBehavior As StandardRecalcBehavior
	Private m_StdRecalcWithoutRiskStatic As StaticValueType
	Private m_StdRecalcWithoutRiskStaticPercentile As Double
	Private m_StdRecalcActiveSimulationNumber As Integer

	''' <summary>
	''' Zero-based array owned by this instance; Nothing means no custom names, and EquivalentTo
	''' treats Nothing and an empty array as different.
	''' </summary>
	Private m_SimulationNames() As String

	Private m_AutomaticResultsDisplay As AutomaticResultsDisplay
	Private m_MinimizeExcel As Boolean
	Private m_ShowSimulationProgressWindow As Boolean
	Private m_ShowExcelRecalculations As Boolean
	Private m_PauseOnOutputErrors As Boolean
	Private m_LiveUpdate As Boolean

	Private m_SamplingType As SamplingType
	Private m_RandomNumberGenerator As RandomNumberGenerator
	Private m_RandomSeed As Integer
	Private m_RandomSeedChangesForMultipleSimulations As Boolean
	Private m_CollectDistributionSamples As CollectDistributionSamples
	Private m_SmartSensitivityAnalysisEnabled As Boolean
	Private m_StatisticFunctionUpdating As StatisticFunctionUpdating
	Private m_CorrelationEnabledState As CorrelationEnabledState

	Private m_MacroMode As MacroMode
	Private m_MacroBeforeSimulationEnabled As Boolean
	Private m_MacroBeforeSimulation As String
	Private m_MacroBeforeRecalculationEnabled As Boolean
	Private m_MacroBeforeRecalculation As String
	Private m_MacroAfterRecalculationEnabled As Boolean
	Private m_MacroAfterRecalculation As String
	Private m_MacroAfterSimulationEnabled As Boolean
	Private m_MacroAfterSimulation As String
	Private m_MacroRecalculationBehavior As MacroRecalculationBehavior

	''' <summary>
	''' Goal-seek cells are live Excel ranges; they are stored only in workbooks, as names referring
	''' to the cell, and never in the registry.
	''' </summary>
	Private m_GoalSeekTargetCell As Microsoft.Office.Interop.Excel.Range
	Private m_GoalSeekTargetValue As Double
	Private m_GoalSeekChangingCell As Microsoft.Office.Interop.Excel.Range

	''' <summary>
	''' Stored convergence flag; the ConvergenceTestingEnabled getter also reports True in automatic
	''' iteration mode without changing this field.
	''' </summary>
	Private m_ConvergenceTestingEnabled As Boolean
	Private m_ConvergenceTestingPeriod As Integer
	Private m_ConvergenceTestAllOutputs As Boolean
	Private m_ConvergenceTolerance As Double
	Private m_ConvergenceConfidenceLevel As Double
	Private m_ConvergencePerformMeanTest As Boolean
	Private m_ConvergencePerformStdDeviationTest As Boolean
	Private m_ConvergencePerformPercentileTest As Boolean
	Private m_ConvergencePercentileToTest As Double

	''' <summary>
	''' Returns the value held by the workbook's RiskHasSettings name, which SaveSettings sets to
	''' the context's major version, or 0 when the workbook has no readable settings. Add-ins and
	''' workbooks whose first window is hidden report 0 without being inspected; a workbook with no
	''' windows at all is still inspected.
	''' </summary>
	Public Shared Function WorkbookContainsSettings(ByVal m_Context As RiskContext, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As Integer

		Dim resultVersion As Integer

		If p_Workbook.IsAddin Then
			Return 0
		End If

		If p_Workbook.Windows.Count > 0 AndAlso Not p_Workbook.Windows(1).Visible Then
			' Window is hidden, so presumably the workbook was created as a tool or similar:
			Return 0
		End If

		resultVersion = 0

		Try
			Dim hasSettingsValue As Object
			' The name is qualified by the quoted workbook name with apostrophes doubled, so a
			' workbook named Plan's.xlsx gives 'Plan''s.xlsx'!RiskHasSettings.
			hasSettingsValue = p_Workbook.Application.Evaluate("'" & Replace(p_Workbook.Name, "'", "''") & "'!RiskHasSettings")
			' An undefined name can come back as an Excel error value instead of throwing, so both
			' that path and the catch leave the result at 0.
			If Not XLApplication.IsExcelErrorValue(hasSettingsValue) Then
				resultVersion = CInt(hasSettingsValue)
			End If
		Catch ex As Exception
			' this error is to be expected - The RiskHasSettings name won't have been defined:
		End Try

		' A stored -1, the same value as AUTO_NUM_ITERATIONS, is reported as 4; any other stored
		' value is returned unchanged.
		If resultVersion = SimulationSettings.AUTO_NUM_ITERATIONS Then
			resultVersion = 4
		End If

		Return resultVersion

	End Function

	''' <summary>
	''' Removes every workbook name carrying the _AtRisk_SimSetting_ prefix that ResolvedSettingName
	''' gives non-Risk settings, then each Risk-prefixed name listed below, including
	''' RiskHasSettings, so WorkbookContainsSettings returns 0 afterwards. Names that are absent
	''' cause no error because DeleteWorkbookValue swallows it.
	''' </summary>
	Public Shared Sub ClearSettingsFromWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
		Dim thisName As Microsoft.Office.Interop.Excel.Name

		For Each thisName In p_Workbook.Names
			If thisName.Name.StartsWith("_AtRisk_SimSetting_") Then
				thisName.Delete()
			End If
		Next

		' Handle names prior to v5.7's rename:

		DeleteWorkbookValue(p_Workbook, "RiskHasSettings")
		DeleteWorkbookValue(p_Workbook, "RiskNumIterations")
		DeleteWorkbookValue(p_Workbook, "RiskNumSimulations")
		DeleteWorkbookValue(p_Workbook, "RiskUseMultipleCPUs")
		DeleteWorkbookValue(p_Workbook, "RiskMultipleCPUSupportEnabled")
		DeleteWorkbookValue(p_Workbook, "RiskStandardRecalc")
		DeleteWorkbookValue(p_Workbook, "RiskMinimizeOnStart")
		DeleteWorkbookValue(p_Workbook, "RiskUpdateDisplay")
		DeleteWorkbookValue(p_Workbook, "RiskPauseOnError")
		DeleteWorkbookValue(p_Workbook, "RiskSamplingType")
		DeleteWorkbookValue(p_Workbook, "RiskUseFixedSeed")
		DeleteWorkbookValue(p_Workbook, "RiskFixedSeed")
		DeleteWorkbookValue(p_Workbook, "RiskUseDifferentSeedForEachSim")
		DeleteWorkbookValue(p_Workbook, "RiskCollectDistributionSamples")
		DeleteWorkbookValue(p_Workbook, "RiskRunBeforeSimMacro")
		DeleteWorkbookValue(p_Workbook, "RiskBeforeSimMacro")
		DeleteWorkbookValue(p_Workbook, "RiskRunBeforeRecalcMacro")
		DeleteWorkbookValue(p_Workbook, "RiskBeforeRecalcMacro")
		DeleteWorkbookValue(p_Workbook, "RiskRunAfterRecalcMacro")
		DeleteWorkbookValue(p_Workbook, "RiskAfterRecalcMacro")
		DeleteWorkbookValue(p_Workbook, "RiskRunAfterSimMacro")
		DeleteWorkbookValue(p_Workbook, "RiskAfterSimMacro")
		DeleteWorkbookValue(p_Workbook, "RiskMonitorConvergence")
		DeleteWorkbookValue(p_Workbook, "RiskAutoStopPercChange")
		DeleteWorkbookValue(p_Workbook, "RiskResultsUpdateFreq")
		DeleteWorkbookValue(p_Workbook, "RiskRealTimeResults")
		DeleteWorkbookValue(p_Workbook, "RiskUpdateStatFunctions")
		DeleteWorkbookValue(p_Workbook, "RiskStatFunctionsUpdateFreq")
		DeleteWorkbookValue(p_Workbook, "RiskShowRiskWindowAtEndOfSimulation")
		DeleteWorkbookValue(p_Workbook, "RiskGenerateExcelReportsAtEndOfSimulation")
		DeleteWorkbookValue(p_Workbook, "RiskExcelReportsGoInNewWorkbook")
		DeleteWorkbookValue(p_Workbook, "RiskExcelReportsToGenerate")
		DeleteWorkbookValue(p_Workbook, "RiskTemplateSheetName")
		DeleteWorkbookValue(p_Workbook, "RiskReportGraphFormat")

	End Sub


	''' <summary>
	''' Builds the localized default name for simulation number i from the RiskResult resource
	''' SimulationSettings_DefaultSimulationName, passing i's text as the first argument.
	''' </summary>
	Public Shared Function DefaultSimName(ByVal p_Context As RiskContext, ByVal i As Integer) As String
		Return p_Context.ResourceString(LocalizedStringCategory.RiskResult, "SimulationSettings_DefaultSimulationName", i.ToString, Nothing, Nothing, Nothing)
	End Function


	''' <summary>
	'''  Initializes a new instance of the simulation settings class with the given settings.
	''' </summary>
	Sub New(ByVal p_Context As RiskContext,
		   Optional ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing)

		m_Context = p_Context
		' Must be assigned before LoadSettings, since ReadSetting reads registry values from this
		' path when no workbook is given.
		m_DefaultsRegistryPath = p_Context.SettingDefaults(False) & "\" & DEFAULTS_REGISTRY_KEY_NAME

		' Settings taken from a workbook count as changed at once, so SaveToWorkbook writes them
		' back even if never edited; settings loaded from registry defaults start as unchanged.
		m_ChangedFromDefaultsOrUsedInSimulation = (Not p_SourceWorkbook Is Nothing)

		LoadSettings(p_SourceWorkbook)

	End Sub


	''' <summary>
	''' Compares the settings field by field and returns False at the first difference; the
	''' goal-seek cells and value, the context and the changed flag are not compared. With
	''' p_IgnoreNumIterationsSetting set, only the iteration count is skipped and MaxAutoIterations
	''' is still compared. Doubles are compared exactly, and strings with the Visual Basic &lt;&gt;
	''' operator, under which Nothing and "" are equal.
	''' </summary>
	Public Function EquivalentTo(ByVal p_CompareTo As SimulationSettings, ByVal p_IgnoreNumIterationsSetting As Boolean) As Boolean

		With p_CompareTo
			If Not p_IgnoreNumIterationsSetting AndAlso m_NumIterations <> .NumIterations Then
				Return False
			ElseIf m_MaxAutoIterations <> .m_MaxAutoIterations Then
				Return False
			ElseIf m_NumSimulations <> .m_NumSimulations Then
				Return False

			ElseIf m_MultipleCPUMode <> .m_MultipleCPUMode Then
				Return False
			ElseIf m_MultipleCPUMode = MultipleCPUMode.Enabled And Not m_MultipleCPUCount = .m_MultipleCPUCount Then
				Return False

			ElseIf m_StdRecalcBehavior <> .m_StdRecalcBehavior Then
				Return False
			ElseIf m_StdRecalcWithoutRiskStatic <> .m_StdRecalcWithoutRiskStatic Then
				Return False
			ElseIf m_StdRecalcWithoutRiskStaticPercentile <> .m_StdRecalcWithoutRiskStaticPercentile Then
				Return False
			ElseIf m_StdRecalcActiveSimulationNumber <> .m_StdRecalcActiveSimulationNumber Then
				Return False

			ElseIf (m_SimulationNames Is Nothing) <> (.m_SimulationNames Is Nothing) Then
				Return False
			End If

			' Names are compared position by position, so {"A","B"} and {"B","A"} differ, as do
			' arrays of length 1 and 2.
			If Not m_SimulationNames Is Nothing Then
				If m_SimulationNames.Length <> .m_SimulationNames.Length Then
					Return False
				Else
					For i As Integer = 0 To m_SimulationNames.Length - 1
						If m_SimulationNames(i) <> .m_SimulationNames(i) Then
							Return False
						End If
					Next
				End If
			End If

			If m_AutomaticResultsDisplay <> .m_AutomaticResultsDisplay Then
				Return False
			ElseIf m_MinimizeExcel <> .m_MinimizeExcel Then
				Return False
			ElseIf m_ShowSimulationProgressWindow <> .m_ShowSimulationProgressWindow Then
				Return False
			ElseIf m_ShowExcelRecalculations <> .m_ShowExcelRecalculations Then
				Return False
			ElseIf m_PauseOnOutputErrors <> .m_PauseOnOutputErrors Then
				Return False
			ElseIf m_LiveUpdate <> .m_LiveUpdate Then
				Return False

			ElseIf m_SamplingType <> .m_SamplingType Then
				Return False
			ElseIf m_RandomNumberGenerator <> .m_RandomNumberGenerator Then
				Return False
			ElseIf m_RandomSeed <> .m_RandomSeed Then
				Return False
			ElseIf m_RandomSeedChangesForMultipleSimulations <> .m_RandomSeedChangesForMultipleSimulations Then
				Return False
			ElseIf m_CollectDistributionSamples <> .m_CollectDistributionSamples Then
				Return False
			ElseIf m_SmartSensitivityAnalysisEnabled <> .m_SmartSensitivityAnalysisEnabled Then
				Return False
			ElseIf m_StatisticFunctionUpdating <> .m_StatisticFunctionUpdating Then
				Return False
			ElseIf m_CorrelationEnabledState <> .m_CorrelationEnabledState Then
				Return False

			ElseIf m_MacroMode <> .m_MacroMode Then
				Return False
			ElseIf m_MacroBeforeSimulationEnabled <> .m_MacroBeforeSimulationEnabled Then
				Return False
			ElseIf m_MacroBeforeSimulation <> .m_MacroBeforeSimulation Then
				Return False
			ElseIf m_MacroBeforeRecalculationEnabled <> .m_MacroBeforeRecalculationEnabled Then
				Return False
			ElseIf m_MacroBeforeRecalculation <> .m_MacroBeforeRecalculation Then
				Return False
			ElseIf m_MacroAfterRecalculationEnabled <> .m_MacroAfterRecalculationEnabled Then
				Return False
			ElseIf m_MacroAfterRecalculation <> .m_MacroAfterRecalculation Then
				Return False
			ElseIf m_MacroAfterSimulationEnabled <> .m_MacroAfterSimulationEnabled Then
				Return False
			ElseIf m_MacroAfterSimulation <> .m_MacroAfterSimulation Then
				Return False
			ElseIf m_MacroRecalculationBehavior <> .m_MacroRecalculationBehavior Then
				Return False

			ElseIf m_ConvergenceTestingEnabled <> .m_ConvergenceTestingEnabled Then
				Return False
			ElseIf m_ConvergenceTestingPeriod <> .m_ConvergenceTestingPeriod Then
				Return False
			ElseIf m_ConvergenceTestAllOutputs <> .m_ConvergenceTestAllOutputs Then
				Return False
			ElseIf m_ConvergenceTolerance <> .m_ConvergenceTolerance Then
				Return False
			ElseIf m_ConvergenceConfidenceLevel <> .m_ConvergenceConfidenceLevel Then
				Return False
			ElseIf m_ConvergencePerformMeanTest <> .m_ConvergencePerformMeanTest Then
				Return False
			ElseIf m_ConvergencePerformStdDeviationTest <> .m_ConvergencePerformStdDeviationTest Then
				Return False
			ElseIf m_ConvergencePerformPercentileTest <> .m_ConvergencePerformPercentileTest Then
				Return False
			ElseIf m_ConvergencePercentileToTest <> .m_ConvergencePercentileToTest Then
				Return False

			Else
				Return True

			End If
		End With

	End Function


	''' <summary>
	''' A Nothing workbook is rejected because SaveSettings would then write registry defaults
	''' instead. With the only-if-changed flag set, a workbook is left as it is when the settings
	''' came from untouched defaults and were never used in a simulation.
	''' </summary>
	Public Sub SaveToWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
						 ByVal p_OnlySaveIfChangedFromDefaultsOrUsedInSimulation As Boolean)

		If p_Workbook Is Nothing Then
			Throw New System.ArgumentNullException("Workbook")
		End If

		If p_OnlySaveIfChangedFromDefaultsOrUsedInSimulation AndAlso Not m_ChangedFromDefaultsOrUsedInSimulation Then
			' nothing more to do 
			Exit Sub
		End If

		SaveSettings(p_Workbook)

	End Sub

	''' <summary>
	''' Passing Nothing sends every write in SaveSettings to the registry, after the defaults subkey
	''' is deleted; macro and goal-seek settings are skipped on that path, so they are never stored
	''' as defaults.
	''' </summary>
	Public Sub SetAsDefaults()
		SaveSettings(Nothing)
	End Sub


	''' <summary>
	''' Marks the settings as changed so a later SaveToWorkbook with the only-if-changed flag still
	''' writes them to the workbook.
	''' </summary>
	Public Sub BeingUsedInSimulation()
		m_ChangedFromDefaultsOrUsedInSimulation = True
	End Sub

	Public Property NumIterations() As Integer
		Get
			Return m_NumIterations
		End Get

		Set(Value As Integer)
			' Accepts AUTO_NUM_ITERATIONS or any count of at least 1; 0 and other negatives throw.
			If Value <> AUTO_NUM_ITERATIONS And Value < 1 Then
				Throw New System.ArgumentOutOfRangeException("NumIterations")
			End If

			' Automatic iterations require a single simulation and convergence testing, so both
			' are forced here even when the value is not changing.
			If Value = AUTO_NUM_ITERATIONS Then
				m_NumSimulations = 1
				m_ConvergenceTestingEnabled = True
			End If

			If m_NumIterations <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
				' Leaving automatic mode turns convergence testing off. Example: going from -1 to
				' 5000 clears m_ConvergenceTestingEnabled, while going from 1000 to -1 sets it and
				' makes NumSimulations 1.
				If m_NumIterations = AUTO_NUM_ITERATIONS Then
					m_ConvergenceTestingEnabled = False
				End If
			End If

			m_NumIterations = Value
		End Set
	End Property

	Public Property MaxAutoIterations() As Integer
		Get
			Return m_MaxAutoIterations
		End Get
		Set(Value As Integer)

			' Values below 100 throw; every accepted assignment marks the settings changed,
			' whether or not the value differs.
			If Value < 100 Then
				Throw New ArgumentOutOfRangeException("MaxAutoIterations")
			End If

			m_MaxAutoIterations = Value

			If m_MaxAutoIterations <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If
			m_ChangedFromDefaultsOrUsedInSimulation = True
		End Set
	End Property

	Public Property NumSimulations() As Integer
		Get
			Return m_NumSimulations
		End Get
		Set(Value As Integer)

			If Value < 1 Then
				Throw New System.ArgumentOutOfRangeException("NumSimulations")
			End If

			' More than one simulation is refused while NumIterations is automatic, so set
			' NumIterations to a fixed count before raising this.
			If m_NumIterations = AUTO_NUM_ITERATIONS And Value > 1 Then
				Throw New System.InvalidOperationException("You may not have more than one simulation with an automatic number of iterations.")
			End If

			If m_NumSimulations <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_NumSimulations = Value
		End Set
	End Property

	Public Property MultipleCPUMode() As MultipleCPUMode
		Get
			Return m_MultipleCPUMode
		End Get

		Set(Value As MultipleCPUMode)
			' Enum.IsDefined rejects integers cast to the enum that name no member; the other
			' enum-typed setters below check their values the same way.
			If Not [Enum].IsDefined(GetType(MultipleCPUMode), Value) Then
				Throw New System.ArgumentOutOfRangeException("MultipleCPUMode")
			End If

			If m_MultipleCPUMode <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MultipleCPUMode = Value
		End Set
	End Property

	Public Property MultipleCPUCount As Integer
		Get
			Return m_MultipleCPUCount
		End Get
		Set(Value As Integer)
			' Accepts AUTO_NUM_CPUS (-1) or a count of at least 1; 0 and other negatives throw.
			If Value < 1 And Value <> SimulationSettings.AUTO_NUM_CPUS Then
				Throw New System.ArgumentOutOfRangeException("MultipleCPUCount")
			End If

			If m_MultipleCPUCount <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MultipleCPUCount = Value
		End Set
	End Property

	Public Property StdRecalcBehavior() As StandardRecalcBehavior
		Get
			Return m_StdRecalcBehavior
		End Get

		Set(Value As StandardRecalcBehavior)
			If Not [Enum].IsDefined(GetType(StandardRecalcBehavior), Value) Then
				Throw New System.ArgumentOutOfRangeException("StdRecalcBehavior")
			End If

			If m_StdRecalcBehavior <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_StdRecalcBehavior = Value
		End Set
	End Property

	Public Property StdRecalcWithoutRiskStatic() As StaticValueType
		Get
			Return m_StdRecalcWithoutRiskStatic
		End Get

		Set(Value As StaticValueType)
			If Not [Enum].IsDefined(GetType(StaticValueType), Value) Then
				Throw New System.ArgumentOutOfRangeException("StdRecalcWithoutRiskStatic")
			End If

			If m_StdRecalcWithoutRiskStatic <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_StdRecalcWithoutRiskStatic = Value
		End Set
	End Property

	Public Property StdRecalcWithoutRiskStaticPercentile() As Double
		Get
			Return m_StdRecalcWithoutRiskStaticPercentile
		End Get

		Set(Value As Double)
			' The percentile must lie strictly between 0 and 1, so 0.5 is accepted but 0 and 1
			' throw; the convergence confidence level and tested percentile follow the same open
			' range.
			If Value <= 0.0# Or Value >= 1.0# Then
				Throw New System.ArgumentOutOfRangeException("StdRecalcWithoutRiskStaticPercentile")
			End If

			If m_StdRecalcWithoutRiskStaticPercentile <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_StdRecalcWithoutRiskStaticPercentile = Value
		End Set
	End Property

	Public Property StdRecalcActiveSimulationNumber() As Integer
		Get
			Return m_StdRecalcActiveSimulationNumber
		End Get

		Set(Value As Integer)
			If Value <= 0 Then
				Throw New System.ArgumentOutOfRangeException("StdRecalcActiveSimulationNumber")
			End If

			' The check uses the current NumSimulations, so when raising both, set NumSimulations
			' first; while NumSimulations is 1, only the value 1 is accepted.
			If m_NumSimulations = 1 And Value > 1 Then
				Throw New System.InvalidOperationException("StdRecalcActiveSimulationNumber property only available when NumSimulations > 1.")
			End If

			If m_StdRecalcActiveSimulationNumber <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_StdRecalcActiveSimulationNumber = Value
		End Set
	End Property

	Public Property SimulationNames() As String()
		Get
			' Returns a fresh copy, so callers cannot alter the stored names through the returned
			' array.
			If m_SimulationNames Is Nothing Then
				Return Nothing
			Else
				Dim result(0 To m_SimulationNames.Length - 1) As String
				m_SimulationNames.CopyTo(result, 0)
				Return result
			End If
		End Get

		Set(Value As String())
			' The array is copied, so later changes to the caller's array do not reach this
			' instance; Nothing clears the names. Every assignment, even of identical names, marks
			' the settings changed.
			If Value IsNot Nothing Then
				If Value.Rank <> 1 Then
					Throw New System.RankException("SimulationNames")
				End If
				If Value.Length > SIMULATION_NAMES_MAX_COUNT Then
					Throw New InvalidOperationException("Too many simulation names.")
				End If
				ReDim m_SimulationNames(0 To Value.Length - 1)
				Value.CopyTo(m_SimulationNames, 0)
			Else
				m_SimulationNames = Nothing
			End If
			m_ChangedFromDefaultsOrUsedInSimulation = True
		End Set
	End Property

	Public Property AutomaticResultsDisplay() As AutomaticResultsDisplay
		Get
			Return m_AutomaticResultsDisplay
		End Get

		Set(Value As AutomaticResultsDisplay)
			If Not [Enum].IsDefined(GetType(AutomaticResultsDisplay), Value) Then
				Throw New System.ArgumentOutOfRangeException("AutomaticResultsDisplay")
			End If

			If m_AutomaticResultsDisplay <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_AutomaticResultsDisplay = Value
		End Set
	End Property


	Public Property MinimizeExcel() As Boolean
		Get
			' In demo display mode this reports False whatever is stored; MinimizeExcelRaw returns
			' the stored flag, which is also what SaveSettings writes.
			If m_AutomaticResultsDisplay = AutomaticResultsDisplay.DemoMode Then
				Return False
			Else
				Return m_MinimizeExcel
			End If
		End Get

		Set(Value As Boolean)
			If m_MinimizeExcel <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MinimizeExcel = Value
		End Set
	End Property

	Public ReadOnly Property MinimizeExcelRaw() As Boolean
		Get

			Return m_MinimizeExcel
		End Get
	End Property

	Public Property ShowSimulationProgressWindow() As Boolean
		Get
			Return m_ShowSimulationProgressWindow
		End Get

		Set(Value As Boolean)
			If m_ShowSimulationProgressWindow <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ShowSimulationProgressWindow = Value
		End Set
	End Property

	Public Property ShowExcelRecalculations() As Boolean
		Get
			' Demo display mode forces True here; ShowExcelRecalculationsRaw and SaveSettings use
			' the stored flag.
			If m_AutomaticResultsDisplay = AutomaticResultsDisplay.DemoMode Then
				Return True
			Else
				Return m_ShowExcelRecalculations
			End If
		End Get

		Set(Value As Boolean)
			If m_ShowExcelRecalculations <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ShowExcelRecalculations = Value
		End Set
	End Property

	Public ReadOnly Property ShowExcelRecalculationsRaw() As Boolean
		Get
			Return m_ShowExcelRecalculations
		End Get
	End Property

	Public Property PauseOnOutputErrors() As Boolean
		Get
			' Demo display mode reports False whatever is stored; PauseOnOutputErrorsRaw gives the
			' stored flag.
			If m_AutomaticResultsDisplay = AutomaticResultsDisplay.DemoMode Then
				Return False
			Else
				Return m_PauseOnOutputErrors
			End If
		End Get

		Set(Value As Boolean)
			If m_PauseOnOutputErrors <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_PauseOnOutputErrors = Value
		End Set
	End Property

	Public ReadOnly Property PauseOnOutputErrorsRaw() As Boolean
		Get
			Return m_PauseOnOutputErrors
		End Get
	End Property

	Public Property LiveUpdate() As Boolean
		Get
			' Demo display mode forces True; LiveUpdateRaw gives the stored flag.
			If m_AutomaticResultsDisplay = AutomaticResultsDisplay.DemoMode Then
				Return True
			Else
				Return m_LiveUpdate
			End If
		End Get

		Set(Value As Boolean)
			If m_LiveUpdate <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_LiveUpdate = Value
		End Set
	End Property

	Public ReadOnly Property LiveUpdateRaw() As Boolean
		Get
			Return m_LiveUpdate
		End Get
	End Property

	Public Property SamplingType() As SamplingType
		Get
			Return m_SamplingType
		End Get

		Set(Value As SamplingType)
			If Not [Enum].IsDefined(GetType(SamplingType), Value) Then
				Throw New System.ArgumentOutOfRangeException("SamplingType")
			End If

			If m_SamplingType <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_SamplingType = Value
		End Set
	End Property

	Public Property RandomNumberGenerator() As RandomNumberGenerator
		Get
			Return m_RandomNumberGenerator
		End Get

		Set(Value As RandomNumberGenerator)
			If Not [Enum].IsDefined(GetType(RandomNumberGenerator), Value) Then
				Throw New System.ArgumentOutOfRangeException("RandomNumberGenerator")
			End If

			If m_RandomNumberGenerator <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_RandomNumberGenerator = Value
		End Set
	End Property

	Public Property RandomSeed() As Integer
		Get
			Return m_RandomSeed
		End Get

		Set(Value As Integer)
			' Accepts AUTO_SEED or any seed of at least 1; 0 throws.
			If Value <> AUTO_SEED AndAlso Value < 1 Then
				Throw New System.ArgumentOutOfRangeException("RandomSeed")
			End If

			If m_RandomSeed <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_RandomSeed = Value
		End Set
	End Property

	Public Property RandomSeedChangesForMultipleSimulations() As Boolean
		Get
			Return m_RandomSeedChangesForMultipleSimulations
		End Get

		Set(Value As Boolean)
			If m_RandomSeedChangesForMultipleSimulations <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_RandomSeedChangesForMultipleSimulations = Value
		End Set
	End Property

	Public Property CollectDistributionSamples() As CollectDistributionSamples
		Get
			Return m_CollectDistributionSamples
		End Get

		Set(Value As CollectDistributionSamples)
			If Not [Enum].IsDefined(GetType(CollectDistributionSamples), Value) Then
				Throw New System.ArgumentOutOfRangeException("CollectDistributionSamples")
			End If

			If m_CollectDistributionSamples <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_CollectDistributionSamples = Value
		End Set
	End Property

	Public Property SmartSensitivityAnalysisEnabled() As Boolean
		Get
			Return m_SmartSensitivityAnalysisEnabled
		End Get

		Set(Value As Boolean)
			If m_SmartSensitivityAnalysisEnabled <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_SmartSensitivityAnalysisEnabled = Value
		End Set
	End Property

	Public Property StatisticFunctionUpdating() As StatisticFunctionUpdating
		Get
			Return m_StatisticFunctionUpdating
		End Get

		Set(Value As StatisticFunctionUpdating)
			If Not [Enum].IsDefined(GetType(StatisticFunctionUpdating), Value) Then
				Throw New System.ArgumentOutOfRangeException("StatisticFunctionUpdating")
			End If

			If m_StatisticFunctionUpdating <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_StatisticFunctionUpdating = Value
		End Set
	End Property

	Public Property CorrelationEnabledState() As CorrelationEnabledState
		Get
			Return m_CorrelationEnabledState
		End Get

		Set(Value As CorrelationEnabledState)
			If Not [Enum].IsDefined(GetType(CorrelationEnabledState), Value) Then
				Throw New System.ArgumentOutOfRangeException("CorrelationEnabledState")
			End If

			If m_CorrelationEnabledState <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_CorrelationEnabledState = Value
		End Set
	End Property

	Public Property MacroMode() As MacroMode
		Get
			Return m_MacroMode
		End Get

		Set(Value As MacroMode)

			If m_MacroMode <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroMode = Value

		End Set
	End Property

	Public Property MacroBeforeSimulationEnabled() As Boolean
		Get
			Return m_MacroBeforeSimulationEnabled
		End Get

		Set(Value As Boolean)
			If m_MacroBeforeSimulationEnabled <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroBeforeSimulationEnabled = Value

		End Set
	End Property

	Public Property MacroBeforeSimulation() As String
		Get
			Return m_MacroBeforeSimulation
		End Get

		Set(Value As String)
			If Value Is Nothing Then
				Value = ""
			End If

			' Nothing is treated as an empty string and the stored value is trimmed, but the
			' change check runs before trimming. Storing "Macro1 " over "Macro1" therefore marks
			' the settings changed yet leaves "Macro1" stored; the other macro-name setters behave
			' the same way.
			If m_MacroBeforeSimulation <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroBeforeSimulation = Trim(Value)

		End Set
	End Property

	Public Property MacroBeforeRecalculationEnabled() As Boolean
		Get
			Return m_MacroBeforeRecalculationEnabled
		End Get

		Set(Value As Boolean)
			If m_MacroBeforeRecalculationEnabled <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroBeforeRecalculationEnabled = Value
		End Set
	End Property

	Public Property MacroBeforeRecalculation() As String
		Get
			Return m_MacroBeforeRecalculation
		End Get
		Set(Value As String)
			If Value Is Nothing Then
				Value = ""
			End If

			If m_MacroBeforeRecalculation <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroBeforeRecalculation = Trim(Value)
		End Set
	End Property

	Public Property MacroAfterRecalculationEnabled() As Boolean
		Get
			Return m_MacroAfterRecalculationEnabled
		End Get

		Set(Value As Boolean)
			If m_MacroAfterRecalculationEnabled <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroAfterRecalculationEnabled = Value
		End Set
	End Property

	Public Property MacroAfterRecalculation() As String
		Get
			Return m_MacroAfterRecalculation
		End Get
		Set(Value As String)
			If Value Is Nothing Then
				Value = ""
			End If

			If m_MacroAfterRecalculation <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroAfterRecalculation = Trim(Value)
		End Set
	End Property

	Public Property MacroAfterSimulationEnabled() As Boolean
		Get
			Return m_MacroAfterSimulationEnabled
		End Get

		Set(Value As Boolean)
			If m_MacroAfterSimulationEnabled <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroAfterSimulationEnabled = Value
		End Set
	End Property

	Public Property MacroAfterSimulation() As String
		Get
			Return m_MacroAfterSimulation
		End Get
		Set(Value As String)
			If Value Is Nothing Then
				Value = ""
			End If

			If m_MacroAfterSimulation <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroAfterSimulation = Trim(Value)
		End Set
	End Property

	Public Property MacroRecalculationBehavior() As MacroRecalculationBehavior
		Get
			Return m_MacroRecalculationBehavior
		End Get
		Set(Value As MacroRecalculationBehavior)
			If Not [Enum].IsDefined(GetType(MacroRecalculationBehavior), Value) Then
				Throw New System.ArgumentOutOfRangeException("MacroRecalculationBehavior")
			End If

			If m_MacroRecalculationBehavior <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_MacroRecalculationBehavior = Value
		End Set
	End Property

	Public Property GoalSeekTargetCell() As Microsoft.Office.Interop.Excel.Range
		Get
			Return m_GoalSeekTargetCell
		End Get

		Set(Value As Microsoft.Office.Interop.Excel.Range)
			' Only single-cell ranges are accepted, and the range must belong to the workbook
			' later passed to SaveToWorkbook or WriteSetting drops it. Every assignment marks the
			' settings changed.
			If XLRange.ContainsMultipleCells(Value) Then
				Throw New ArgumentException("TargetCell must be a single cell.")
			End If

			m_ChangedFromDefaultsOrUsedInSimulation = True
			m_GoalSeekTargetCell = Value
		End Set
	End Property

	Public Property GoalSeekTargetValue() As Double
		Get
			Return m_GoalSeekTargetValue
		End Get

		Set(Value As Double)
			If m_GoalSeekTargetValue <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_GoalSeekTargetValue = Value
		End Set
	End Property

	Public Property GoalSeekChangingCell() As Microsoft.Office.Interop.Excel.Range
		Get
			Return m_GoalSeekChangingCell
		End Get

		Set(Value As Microsoft.Office.Interop.Excel.Range)
			If XLRange.ContainsMultipleCells(Value) Then
				Throw New ArgumentException("GoalSeekChangingCell must be a single cell.")
			End If

			m_ChangedFromDefaultsOrUsedInSimulation = True
			m_GoalSeekChangingCell = Value
		End Set
	End Property

	Public Property ConvergenceTestingEnabled() As Boolean
		Get
			' Reports True whenever NumIterations is automatic, regardless of the stored flag;
			' ConvergenceTestingEnabledRaw returns the stored flag.
			Return (m_ConvergenceTestingEnabled Or (m_NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS))
		End Get

		Set(Value As Boolean)
			If m_ConvergenceTestingEnabled <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergenceTestingEnabled = Value
		End Set
	End Property

	Public ReadOnly Property ConvergenceTestingEnabledRaw() As Boolean
		Get
			Return m_ConvergenceTestingEnabled
		End Get
	End Property

	Public Property ConvergenceTestingPeriod() As Integer
		Get
			Return m_ConvergenceTestingPeriod
		End Get

		Set(Value As Integer)
			If Value < 1 Then
				Throw New System.ArgumentOutOfRangeException("ConvergenceTestingPeriod")
			End If

			If m_ConvergenceTestingPeriod <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergenceTestingPeriod = Value
		End Set
	End Property

	Public Property ConvergenceTestAllOutputs() As Boolean
		Get
			Return m_ConvergenceTestAllOutputs
		End Get

		Set(Value As Boolean)
			If m_ConvergenceTestAllOutputs <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergenceTestAllOutputs = Value
		End Set
	End Property

	Public Property ConvergenceTolerance() As Double
		Get
			Return m_ConvergenceTolerance
		End Get

		Set(Value As Double)
			' Any positive tolerance is accepted; there is no upper bound.
			If Value <= 0.0# Then
				Throw New System.ArgumentOutOfRangeException("ConvergenceTolerance")
			End If

			If m_ConvergenceTolerance <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergenceTolerance = Value
		End Set
	End Property

	Public Property ConvergenceConfidenceLevel() As Double
		Get
			Return m_ConvergenceConfidenceLevel
		End Get

		Set(Value As Double)
			If Value <= 0.0# Or Value >= 1.0# Then
				Throw New System.ArgumentOutOfRangeException("ConvergenceConfidenceLevel")
			End If

			If m_ConvergenceConfidenceLevel <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergenceConfidenceLevel = Value
		End Set
	End Property

	Public Property ConvergencePerformMeanTest() As Boolean
		Get
			Return m_ConvergencePerformMeanTest
		End Get

		Set(Value As Boolean)
			If m_ConvergencePerformMeanTest <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergencePerformMeanTest = Value
		End Set
	End Property

	Public Property ConvergencePerformStdDeviationTest() As Boolean
		Get
			Return m_ConvergencePerformStdDeviationTest
		End Get

		Set(Value As Boolean)
			If m_ConvergencePerformStdDeviationTest <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergencePerformStdDeviationTest = Value
		End Set
	End Property

	Public Property ConvergencePerformPercentileTest() As Boolean
		Get
			Return m_ConvergencePerformPercentileTest
		End Get

		Set(Value As Boolean)
			If m_ConvergencePerformPercentileTest <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergencePerformPercentileTest = Value
		End Set
	End Property

	Public Property ConvergencePercentileToTest() As Double
		Get
			Return m_ConvergencePercentileToTest
		End Get

		Set(Value As Double)
			If Value <= 0.0# Or Value >= 1.0# Then
				Throw New System.ArgumentOutOfRangeException("ConvergencePercentileToTest")
			End If

			If m_ConvergencePercentileToTest <> Value Then
				m_ChangedFromDefaultsOrUsedInSimulation = True
			End If

			m_ConvergencePercentileToTest = Value
		End Set
	End Property

	''' <summary>
	''' Fills every field from the workbook's names when p_Workbook is given, or from the registry
	''' defaults when it is Nothing. Fields are assigned directly, bypassing the setters, so loaded
	''' values are not validated and the changed flag is not touched. In the workbook case, a
	''' missing name, an Excel error value or a failed conversion yields the literal default given
	''' in each call.
	''' </summary>
	Private Sub LoadSettings(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

		m_NumIterations = ReadSetting(Of Integer)(m_Context, p_Workbook, "RiskNumIterations", 1000)
		m_MaxAutoIterations = ReadSetting(Of Integer)(m_Context, p_Workbook, "MaxAutoIterations", 50000)
		m_NumSimulations = ReadSetting(Of Integer)(m_Context, p_Workbook, "RiskNumSimulations", 1)
		' Only MultipleCPUModeV8 is read, although SaveSettings writes the same value under
		' MultipleCPUMode as well.
		m_MultipleCPUMode = ReadSetting(Of MultipleCPUMode)(m_Context, p_Workbook, "MultipleCPUModeV8", MultipleCPUMode.Disabled)
		m_MultipleCPUCount = ReadSetting(Of Integer)(m_Context, p_Workbook, "MultipleCPUCount", AUTO_NUM_CPUS)

		m_StdRecalcBehavior = ReadSetting(Of StandardRecalcBehavior)(m_Context, p_Workbook, "StdRecalcBehavior", StandardRecalcBehavior.StaticValues)
		m_StdRecalcWithoutRiskStatic = ReadSetting(Of StaticValueType)(m_Context, p_Workbook, "StdRecalcWithoutRiskStatic", StaticValueType.TrueExpectedValue)
		m_StdRecalcWithoutRiskStaticPercentile = ReadSetting(Of Double)(m_Context, p_Workbook, "StdRecalcWithoutRiskStaticPercentile", 0.5)
		m_StdRecalcActiveSimulationNumber = ReadSetting(Of Integer)(m_Context, p_Workbook, "StdRecalcActiveSimulationNumber", 1)

		' Simulation names come only from workbooks; loading defaults leaves them Nothing. With
		' SimNameCount = 3, the names SimName001 to SimName003 fill indexes 0 to 2, and a missing
		' entry becomes an empty string.
		m_SimulationNames = Nothing
		If p_Workbook IsNot Nothing Then
			Dim simNameCount As Integer = ReadSetting(Of Integer)(m_Context, p_Workbook, "SimNameCount", 0)
			If simNameCount > 0 Then
				ReDim m_SimulationNames(0 To simNameCount - 1)
				For i As Integer = 1 To simNameCount
					m_SimulationNames(i - 1) = ReadSetting(Of String)(m_Context, p_Workbook, "SimName" & Format(i, "000"), "")
				Next
			End If
		End If

		m_AutomaticResultsDisplay = ReadSetting(Of AutomaticResultsDisplay)(m_Context, p_Workbook, "AutomaticResultsDisplayMode", AutomaticResultsDisplay.OutputGraph)
		m_MinimizeExcel = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskMinimizeOnStart", False)
		m_ShowSimulationProgressWindow = ReadSetting(Of Boolean)(m_Context, p_Workbook, "ShowSimulationProgressWindow", True)
		m_ShowExcelRecalculations = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskUpdateDisplay", False)
		m_PauseOnOutputErrors = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskPauseOnError", False)
		m_LiveUpdate = ReadSetting(Of Boolean)(m_Context, p_Workbook, "LiveUpdate", True)

		m_SamplingType = ReadSetting(Of SamplingType)(m_Context, p_Workbook, "RiskSamplingType", SamplingType.LatinHypercube)
		m_RandomNumberGenerator = ReadSetting(Of RandomNumberGenerator)(m_Context, p_Workbook, "RandomNumberGenerator", RandomNumberGenerator.MersenneTwister)
		' RiskFixedSeed is consulted only when RiskUseFixedSeed is True; otherwise the seed is
		' AUTO_SEED whatever RiskFixedSeed holds.
		If Not ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskUseFixedSeed", False) Then
			m_RandomSeed = AUTO_SEED
		Else
			m_RandomSeed = ReadSetting(Of Integer)(m_Context, p_Workbook, "RiskFixedSeed", AUTO_SEED)
		End If
		m_RandomSeedChangesForMultipleSimulations = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskUseDifferentSeedForEachSim", False)
		m_CollectDistributionSamples = ReadSetting(Of CollectDistributionSamples)(m_Context, p_Workbook, "RiskCollectDistributionSamples", CollectDistributionSamples.All)
		m_SmartSensitivityAnalysisEnabled = ReadSetting(Of Boolean)(m_Context, p_Workbook, "SmartSensitivityAnalysisEnabled", True)
		m_StatisticFunctionUpdating = ReadSetting(Of StatisticFunctionUpdating)(m_Context, p_Workbook, "StatisticFunctionUpdating", StatisticFunctionUpdating.EachSimulation)
		m_CorrelationEnabledState = ReadSetting(Of CorrelationEnabledState)(m_Context, p_Workbook, "CorrelationEnabledState", CorrelationEnabledState.AllCorrelationsEnabled)

		m_MacroMode = ReadSetting(Of MacroMode)(m_Context, p_Workbook, "MacroMode", MacroMode.VBAMacro)
		m_MacroBeforeSimulationEnabled = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskRunBeforeSimMacro", False)
		m_MacroBeforeSimulation = ReadSetting(Of String)(m_Context, p_Workbook, "RiskBeforeSimMacro", "")
		m_MacroBeforeRecalculationEnabled = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskRunBeforeRecalcMacro", False)
		m_MacroBeforeRecalculation = ReadSetting(Of String)(m_Context, p_Workbook, "RiskBeforeRecalcMacro", "")
		m_MacroAfterRecalculationEnabled = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskRunAfterRecalcMacro", False)
		m_MacroAfterRecalculation = ReadSetting(Of String)(m_Context, p_Workbook, "RiskAfterRecalcMacro", "")
		m_MacroAfterSimulationEnabled = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskRunAfterSimMacro", False)
		m_MacroAfterSimulation = ReadSetting(Of String)(m_Context, p_Workbook, "RiskAfterSimMacro", "")
		m_MacroRecalculationBehavior = ReadSetting(Of MacroRecalculationBehavior)(m_Context, p_Workbook, "MacroRecalculationBehavior", MacroRecalculationBehavior.ChangingSamples)

		' Goal-seek cells come from each name's RefersToRange and are Nothing when loading
		' registry defaults.
		m_GoalSeekTargetCell = ReadRangeSetting(p_Workbook, "GoalSeekTargetCell")
		m_GoalSeekTargetValue = ReadSetting(Of Double)(m_Context, p_Workbook, "GoalSeekTargetValue", 0.0#)
		m_GoalSeekChangingCell = ReadRangeSetting(p_Workbook, "GoalSeekChangingCell")

		m_ConvergenceTestingEnabled = ReadSetting(Of Boolean)(m_Context, p_Workbook, "RiskMonitorConvergence", False)
		m_ConvergenceTestingPeriod = ReadSetting(Of Integer)(m_Context, p_Workbook, "ConvergenceTestingPeriod", 100)
		m_ConvergenceTestAllOutputs = ReadSetting(Of Boolean)(m_Context, p_Workbook, "ConvergenceTestAllOutputs", True)
		m_ConvergenceTolerance = ReadSetting(Of Double)(m_Context, p_Workbook, "ConvergenceTolerance", 0.03)
		m_ConvergenceConfidenceLevel = ReadSetting(Of Double)(m_Context, p_Workbook, "ConvergenceConfidenceLevel", 0.95)
		m_ConvergencePerformMeanTest = ReadSetting(Of Boolean)(m_Context, p_Workbook, "ConvergencePerformMeanTest", True)
		m_ConvergencePerformStdDeviationTest = ReadSetting(Of Boolean)(m_Context, p_Workbook, "ConvergencePerformStdDeviationTest", False)
		m_ConvergencePerformPercentileTest = ReadSetting(Of Boolean)(m_Context, p_Workbook, "ConvergencePerformPercentileTest", False)
		m_ConvergencePercentileToTest = ReadSetting(Of Double)(m_Context, p_Workbook, "ConvergencePercentileToTest", 0.9)

	End Sub


	''' <summary>
	''' Writes every field through WriteSetting, to the workbook when one is given or to the
	''' registry otherwise, under the same logical names LoadSettings reads. It also writes names
	''' that LoadSettings never reads: RiskHasSettings, MultipleCPUMode, MultipleCPUManualCount,
	''' RiskUseMultipleCPUs, RiskMultipleCPUSupportEnabled and RiskStandardRecalc.
	''' </summary>
	Private Sub SaveSettings(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

		If p_Workbook Is Nothing Then
			m_Context.DeleteHKCURegistrySubKey(m_Context.SettingDefaults(True) & "\" & DEFAULTS_REGISTRY_KEY_NAME)
		End If

		' Stamps the context's major version; WorkbookContainsSettings reads this name to detect
		' saved settings.
		WriteSetting(m_Context, p_Workbook, "RiskHasSettings", m_Context.Version.Major)
		WriteSetting(m_Context, p_Workbook, "RiskNumIterations", m_NumIterations)
		WriteSetting(m_Context, p_Workbook, "MaxAutoIterations", m_MaxAutoIterations)
		WriteSetting(m_Context, p_Workbook, "RiskNumSimulations", m_NumSimulations)

		' Automatic and Enabled both count as using multiple CPUs for the two boolean names
		' written below.
		Dim multipleCPUsEnabled As Boolean = (m_MultipleCPUMode = MultipleCPUMode.Automatic Or m_MultipleCPUMode = MultipleCPUMode.Enabled)
		WriteSetting(m_Context, p_Workbook, "MultipleCPUModeV8", m_MultipleCPUMode)
		WriteSetting(m_Context, p_Workbook, "MultipleCPUMode", m_MultipleCPUMode)
		WriteSetting(m_Context, p_Workbook, "MultipleCPUCount", m_MultipleCPUCount)
		' A manual count is written only when it is not AUTO_NUM_CPUS. In a workbook, a
		' MultipleCPUManualCount name written earlier is therefore left in place when the count
		' returns to automatic.
		If m_MultipleCPUCount <> AUTO_NUM_CPUS Then
			WriteSetting(m_Context, p_Workbook, "MultipleCPUManualCount", m_MultipleCPUCount)
		End If
		WriteSetting(m_Context, p_Workbook, "RiskUseMultipleCPUs", multipleCPUsEnabled)
		WriteSetting(m_Context, p_Workbook, "RiskMultipleCPUSupportEnabled", multipleCPUsEnabled)

		WriteSetting(m_Context, p_Workbook, "StdRecalcBehavior", m_StdRecalcBehavior)
		WriteSetting(m_Context, p_Workbook, "StdRecalcWithoutRiskStatic", m_StdRecalcWithoutRiskStatic)
		WriteSetting(m_Context, p_Workbook, "StdRecalcWithoutRiskStaticPercentile", m_StdRecalcWithoutRiskStaticPercentile)
		WriteSetting(m_Context, p_Workbook, "StdRecalcActiveSimulationNumber", m_StdRecalcActiveSimulationNumber)

		' Reduces the behaviour to one integer: StaticValues with TrueExpectedValue gives 0,
		' StaticValues with any other static type gives 1, RandomValues gives 2, and any other
		' behaviour gives 1.
		Dim legacyStdRecalc As Integer
		Select Case m_StdRecalcBehavior
			Case StandardRecalcBehavior.StaticValues
				If m_StdRecalcWithoutRiskStatic = StaticValueType.TrueExpectedValue Then
					legacyStdRecalc = 0
				Else
					legacyStdRecalc = 1
				End If
			Case StandardRecalcBehavior.RandomValues
				legacyStdRecalc = 2
			Case Else
				legacyStdRecalc = 1
		End Select
		WriteSetting(m_Context, p_Workbook, "RiskStandardRecalc", legacyStdRecalc)

		' Writes the count first, then one SimNameNNN value per name; with Nothing, a count of 0
		' and no names are written. Entries left over from a longer earlier list are not deleted
		' here, but LoadSettings reads only up to SimNameCount.
		If m_SimulationNames Is Nothing Then
			WriteSetting(m_Context, p_Workbook, "SimNameCount", 0)
		Else
			WriteSetting(m_Context, p_Workbook, "SimNameCount", m_SimulationNames.Length)
			For i As Integer = 1 To m_SimulationNames.Length
				WriteSetting(m_Context, p_Workbook, "SimName" & Format(i, "000"), m_SimulationNames(i - 1))
			Next
		End If

		WriteSetting(m_Context, p_Workbook, "AutomaticResultsDisplayMode", m_AutomaticResultsDisplay)
		WriteSetting(m_Context, p_Workbook, "RiskMinimizeOnStart", m_MinimizeExcel)
		WriteSetting(m_Context, p_Workbook, "ShowSimulationProgressWindow", m_ShowSimulationProgressWindow)
		WriteSetting(m_Context, p_Workbook, "RiskUpdateDisplay", m_ShowExcelRecalculations)
		WriteSetting(m_Context, p_Workbook, "RiskPauseOnError", m_PauseOnOutputErrors)
		WriteSetting(m_Context, p_Workbook, "LiveUpdate", m_LiveUpdate)

		WriteSetting(m_Context, p_Workbook, "RiskSamplingType", m_SamplingType)
		WriteSetting(m_Context, p_Workbook, "RandomNumberGenerator", m_RandomNumberGenerator)
		' The seed is stored as a flag plus a value. For AUTO_SEED the value written is 1, which
		' LoadSettings ignores because RiskUseFixedSeed is then False.
		WriteSetting(m_Context, p_Workbook, "RiskUseFixedSeed", m_RandomSeed <> AUTO_SEED)
		WriteSetting(m_Context, p_Workbook, "RiskFixedSeed", IIf(m_RandomSeed = AUTO_SEED, 1, m_RandomSeed))
		WriteSetting(m_Context, p_Workbook, "RiskUseDifferentSeedForEachSim", m_RandomSeedChangesForMultipleSimulations)
		WriteSetting(m_Context, p_Workbook, "RiskCollectDistributionSamples", m_CollectDistributionSamples)
		WriteSetting(m_Context, p_Workbook, "SmartSensitivityAnalysisEnabled", m_SmartSensitivityAnalysisEnabled)
		WriteSetting(m_Context, p_Workbook, "StatisticFunctionUpdating", m_StatisticFunctionUpdating)
		WriteSetting(m_Context, p_Workbook, "CorrelationEnabledState", m_CorrelationEnabledState)

		' Macro and goal-seek settings are saved only to workbooks, never as registry defaults.
		If p_Workbook IsNot Nothing Then
			WriteSetting(m_Context, p_Workbook, "MacroMode", m_MacroMode)
			WriteSetting(m_Context, p_Workbook, "RiskRunBeforeSimMacro", m_MacroBeforeSimulationEnabled)
			WriteSetting(m_Context, p_Workbook, "RiskBeforeSimMacro", m_MacroBeforeSimulation)
			WriteSetting(m_Context, p_Workbook, "RiskRunBeforeRecalcMacro", m_MacroBeforeRecalculationEnabled)
			WriteSetting(m_Context, p_Workbook, "RiskBeforeRecalcMacro", m_MacroBeforeRecalculation)
			WriteSetting(m_Context, p_Workbook, "RiskRunAfterRecalcMacro", m_MacroAfterRecalculationEnabled)
			WriteSetting(m_Context, p_Workbook, "RiskAfterRecalcMacro", m_MacroAfterRecalculation)
			WriteSetting(m_Context, p_Workbook, "RiskRunAfterSimMacro", m_MacroAfterSimulationEnabled)
			WriteSetting(m_Context, p_Workbook, "RiskAfterSimMacro", m_MacroAfterSimulation)
			WriteSetting(m_Context, p_Workbook, "MacroRecalculationBehavior", m_MacroRecalculationBehavior)

			WriteSetting(m_Context, p_Workbook, "GoalSeekTargetCell", m_GoalSeekTargetCell)
			WriteSetting(m_Context, p_Workbook, "GoalSeekTargetValue", m_GoalSeekTargetValue)
			WriteSetting(m_Context, p_Workbook, "GoalSeekChangingCell", m_GoalSeekChangingCell)
		End If

		' The stored convergence flag is written, not the ConvergenceTestingEnabled getter, which
		' also reports True under automatic iterations.
		WriteSetting(m_Context, p_Workbook, "RiskMonitorConvergence", m_ConvergenceTestingEnabled)
		WriteSetting(m_Context, p_Workbook, "ConvergenceTestingPeriod", m_ConvergenceTestingPeriod)
		WriteSetting(m_Context, p_Workbook, "ConvergenceTestAllOutputs", m_ConvergenceTestAllOutputs)
		WriteSetting(m_Context, p_Workbook, "ConvergenceTolerance", m_ConvergenceTolerance)
		WriteSetting(m_Context, p_Workbook, "ConvergenceConfidenceLevel", m_ConvergenceConfidenceLevel)
		WriteSetting(m_Context, p_Workbook, "ConvergencePerformMeanTest", m_ConvergencePerformMeanTest)
		WriteSetting(m_Context, p_Workbook, "ConvergencePerformStdDeviationTest", m_ConvergencePerformStdDeviationTest)
		WriteSetting(m_Context, p_Workbook, "ConvergencePerformPercentileTest", m_ConvergencePerformPercentileTest)
		WriteSetting(m_Context, p_Workbook, "ConvergencePercentileToTest", m_ConvergencePercentileToTest)

	End Sub


	''' <summary>
	''' Stores one value under its resolved name. For a workbook, the old name is deleted and a
	''' hidden name referring to the value is added; without a workbook, the value goes to the
	''' defaults registry path.
	''' </summary>
	Private Sub WriteSetting(ByVal p_Context As RiskContext,
							 ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
							 ByVal p_ItemName As String, ByVal p_Value As Object)

		p_ItemName = ResolvedSettingName(p_Workbook, p_ItemName)

		If p_Workbook IsNot Nothing Then
			' Deleting first means that a Nothing value, or a range rejected below, leaves the
			' workbook without that name rather than with an old value.
			DeleteWorkbookValue(p_Workbook, p_ItemName)
		End If

		If p_Value IsNot Nothing Then
			' A range is stored only in a workbook, and only if it still exists and belongs to
			' that same workbook; otherwise the method returns with the setting already removed.
			If TypeOf p_Value Is Microsoft.Office.Interop.Excel.Range Then
				If p_Workbook Is Nothing Then
					Exit Sub
				End If

				Dim rangeValue As Microsoft.Office.Interop.Excel.Range = CType(p_Value, Microsoft.Office.Interop.Excel.Range)
				If Not XLApplication.ItemStillExists(rangeValue) Then
					Exit Sub
				End If
				If Not XLWorkbook.Equivalent(p_Workbook, XLRange.ParentWorkbook(rangeValue)) Then
					Exit Sub
				End If
			ElseIf TypeOf p_Value Is String And p_Workbook IsNot Nothing AndAlso CStr(p_Value) = "" Then
				p_Value = "="""""
			End If

			If p_Workbook Is Nothing Then
				RegistryUtil.WriteValue(m_DefaultsRegistryPath, p_ItemName, p_Value)
				Exit Sub
			End If

			' The value becomes what the name refers to, so numbers, booleans, text and cells are
			' recovered later by evaluating the name or reading its RefersToRange.
			p_Workbook.Names.Add(p_ItemName, p_Value, DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
		End If

	End Sub


	''' <summary>
	''' Reads one value by its resolved name and converts it to T. Any failure, including a missing
	''' name, an Excel error value or a failed conversion, returns p_DefaultValue instead of
	''' throwing. Registry reads use DirectCast, so the stored object must already be something
	''' DirectCast can turn into T, or the catch returns the default.
	''' </summary>
	Private Overloads Function ReadSetting(Of T)(ByVal p_Context As RiskContext,
												 ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
												 ByVal p_ItemName As String, ByVal p_DefaultValue As T) As T

		p_ItemName = ResolvedSettingName(p_Workbook, p_ItemName)

		Try
			If p_Workbook Is Nothing Then
				Return DirectCast(RegistryUtil.ReadValue(m_DefaultsRegistryPath, p_ItemName, p_DefaultValue), T)
			End If

			' Workbook values are read by evaluating the workbook-qualified name through the
			' context's Excel application, quoting the workbook name as WorkbookContainsSettings
			' does.
			Dim value As Object = p_Context.ExcelApplication.Evaluate("'" & Replace(p_Workbook.Name, "'", "''") & "'!" & p_ItemName)
			If value Is Nothing Then
				Return p_DefaultValue
			End If
			If XLApplication.IsExcelErrorValue(value) Then
				Return p_DefaultValue
			End If
			Return CType(value, T)
		Catch ex As Exception
			Return p_DefaultValue
		End Try

	End Function


	''' <summary>
	''' Returns the cell a workbook name refers to, or Nothing when there is no workbook, no such
	''' name, or the name does not refer to a range.
	''' </summary>
	Private Function ReadRangeSetting(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
									  ByVal p_ItemName As String) As Microsoft.Office.Interop.Excel.Range

		If p_Workbook Is Nothing Then
			Return Nothing
		End If

		p_ItemName = ResolvedSettingName(p_Workbook, p_ItemName)
		Try
			Return p_Workbook.Names.Item(p_ItemName).RefersToRange
		Catch ex As Exception
			Return Nothing
		End Try

	End Function


	''' <summary>
	''' Maps a logical setting name to its storage name. For the registry, the Risk prefix is passed
	''' to StringUtil.RemoveLeadingString. In a workbook, Risk-prefixed names stay as they are and
	''' all others gain _AtRisk_SimSetting_, so RiskNumIterations stays RiskNumIterations while
	''' MaxAutoIterations becomes _AtRisk_SimSetting_MaxAutoIterations, the prefix
	''' ClearSettingsFromWorkbook searches for.
	''' </summary>
	Private Function ResolvedSettingName(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
										   ByVal p_Name As String) As String

		If p_Workbook Is Nothing Then
			Return StringUtil.RemoveLeadingString(p_Name, "Risk")
		ElseIf p_Name.StartsWith("Risk") Then
			Return p_Name
		Else
			Return "_AtRisk_SimSetting_" & p_Name
		End If

	End Function


	''' <summary>
	''' Deletes a workbook name and ignores the error raised when the name does not exist, so
	''' callers need not check first.
	''' </summary>
	Private Shared Sub DeleteWorkbookValue(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_ItemName As String)

		On Error Resume Next
		p_Workbook.Names.Item(p_ItemName).Delete()
		On Error GoTo 0

	End Sub

End Class
