' The Optimizer enums the Evolver parts use under Galvator.Evolver.Main. Members shared with the Risk
' optimizer keep the numbers the hidden sheet stores for them.

Public Enum AddInSettingsCategory
	''' <summary>
	''' Members take 0 to 6 in order, so inserting a member renumbers every member after it.
	''' </summary>
	GeneralSettings
	Reports
	StoppingDefaults
	RuntimeDefaults
	EFRuntimeDefaults
	EngineDefaults
	ViewDefaults
End Enum

Public Enum OptimizerAnalysisType
	Standard
	EfficientFrontier
	optTolerance
	Simulation
	ExponentialGrowth
End Enum

Public Enum OptimizerConstraintEntryMode
	''' <summary>
	''' Numbering starts at 1, so Formula is 2 and the default value 0 of an unset variable matches
	''' no member.
	''' </summary>
	Simple = 1
	Formula
End Enum

Public Enum OptimizerConstraintEvaluationTime
	EachIteration
	EachSimulation
	Automatic
End Enum

Public Enum OptimizerConstraintFormat
	OneSided = 1
	TwoSided
	Formula
	EfficientFrontier
End Enum

Public Enum OptimizerConstraintOperator
	''' <summary>
	''' Values run from 1 to 7. EFAddConstraint_Linear sets a constraint tolerance only when the
	''' cached operator is not Equal (5).
	''' </summary>
	Less = 1
	LessOrEqual
	Greater
	GreaterOrEqual
	Equal
	None
	Constant
End Enum

Public Enum OptimizerConstraintType
	''' <summary>
	''' Hard is 2, Soft is 3 and Effort is 4, so 0 and 1 name no constraint type.
	''' </summary>
	Hard = 2
	Soft
	Effort
End Enum

Public Enum OptimizerDefaultsType
	Factory
	User
End Enum

Public Enum OptimizerEngine
	''' <summary>
	''' Automatic is 0, the value of an unset field. SimulatedAnnealing is placed last as 10, which
	''' leaves the earlier numbers unchanged.
	''' </summary>
	Automatic
	GeneticAlgorithm
	OptQuest
	GRG
	kOptimizerEngineMultistart
	ReactivEvolver
	OptimizerLP
	Classic
	Nomad
	Ensemble
	' The engine the automation kit (007) also selects.
	SimulatedAnnealing
End Enum

Public Enum OptimizerGAConstraintTempColumn
	''' <summary>
	''' ConstraintWriterGA sizes its flag array by the member count and flags column c at index c -
	''' 1, so members must stay numbered 1 to 10 without gaps. For example, ConstraintValue is 8 and
	''' sets flag 7.
	''' </summary>
	InterfaceConstraintIndex = 1
	AtomicConstraintIndex
	AtomicFormula
	SimpleFormatLeftValue
	SimpleFormatRightValue
	SimpleFormatConstrainedValue
	Deviation
	ConstraintValue
	RISKOptimizerValue
	ConstraintSolverValue
End Enum

Public Enum OptimizerGoalType
	Minimize = 1
	Maximize
	TargetValue
	ConstraintSolver
End Enum

Public Enum OptimizerLocationOfEfficientFrontierConstrainingValues
	BetweenMinAndMax
	Listed
	InExcelRange
End Enum

Public Enum OptimizerMaximumChangeFormat
	Percentage
	Absolute
End Enum

Public Enum OptimizerMultiCPUMode
	Disabled
	Enabled
End Enum

Public Enum OptimizerOQConstraintTempColumn
	''' <summary>
	''' Members are numbered 1 to 17 without gaps, so Unused is 17.
	''' </summary>
	InterfaceConstraintIndex = 1
	AtomicConstraintIndex
	AtomicFormula
	RequirementLowerLimit
	RequirementUpperLimit
	RequirementValueInitial
	RequirementValueAverage
	LowerDeviation
	UpperDeviation
	LowerDeviationAverage
	UpperDeviationAverage
	RequirementValueFinal
	Delta
	Deviation
	SoftConstraintPenalty
	OriginalValueOfEqualityConstraint
	Unused
End Enum

Public Enum OptimizerOperator
	DefaultParentSelection = 1
	DefaultMutation
	DefaultCrossover
	DefaultBacktrack
	ArithmeticCrossover
	HeuristicCrossover
	CauchyMutation
	BoundaryMutation
	NonUniformMutation
	Linear
	LocalSearch
End Enum

Public Enum OptimizerShowRecalculations
	ShowRecalcOn = 1
	ShowRecalcBest
	ShowRecalcOff
End Enum

Public Enum OptimizerSolvingMethod
	Budget = 1
	Grouping
	Order
	''' <summary>
	''' Order, between Grouping and Project, takes 3, so Project is 4 and OptQuestNonlinear is 9.
	''' </summary>
	Project
	Recipe
	Schedule
	GA
	IAO
	OptQuestNonlinear
End Enum

Public Enum OptimizerStopReason
	None = 0
	Trials
	Time
	Formula
	Progress
	''' <summary>
	''' The explicit values skip 5 and 7, so ButtonPressed is 6 and TargetReached is 8. Other
	''' continues at 9, and OptimizationStop_InCallback reaches 25.
	''' </summary>
	ButtonPressed = 6
	TargetReached = 8
	Other
	AnError
	Automation
	OptimalSolutionFound
	NewDifferentSolutionsCannotBeFound
	NextOptimizationButtonPressed
	TimeToMoveOnToTheNextConstrainingValue
	NoSolutionsSatisfyConstraints
	SystemRanOutOfMemory
	StoppedDueToException
	StoppedByAnotherProcess
	UserCanceled
	OptimizationConverged
	OptimizationStop_LinearModel_LittleImprovement
	OptimizationStop_LimitReached
	OptimizationStop_MaxFailsReached
	OptimizationStop_InCallback
	' The reasons the automation kit (007) reports besides the ones above.
	SucceedDialog
	''' <summary>
	''' SucceedDialog follows at 26, so these run from 27 (ErrorTooMany) to 32 (NotFiniteTarget).
	''' </summary>
	ErrorTooMany
	ErrorFormulaStopCondition
	ErrorInitialModel
	ErrorBadModelBounds
	ErrorInternalAfterMaxRetries
	NotFiniteTarget
End Enum

Public Enum OptimizerTimeSpanUnit
	Hours = 1
	Minutes
	Seconds
End Enum

Public Enum OptimizerWhichSolution
	''' <summary>
	''' All values are negative, and -3 and -4 are not used. CurrentShowModelUI below is -8.
	''' </summary>
	Best = -1
	Original = -2
	Last = -5
	NoValuesEntered = -6
	UserChooses = -7
	' The solution the model window shows (reset workbook).
	CurrentShowModelUI = -8
End Enum

' How a run goes: a standard optimization, the efficient frontier, or the constraint solver.
Public Enum OptimizationMode
	''' <summary>
	''' Normal is 0, so an unset mode reads as a standard optimization.
	''' </summary>
	Normal
	EF
	ConstraintSolver
End Enum

' Whether a finished run found any solution that meets the hard constraints.
Public Enum OptimizationCompletionStatus
	''' <summary>
	''' NoFeasibleSolution is 0, the value of an unset status.
	''' </summary>
	NoFeasibleSolution
	FeasibleSolutions
End Enum

Public Enum InterfaceMode
	''' <summary>
	''' Only Disabled has an explicit value, so Active is 0 and Shutdown is 5.
	''' </summary>
	Disabled = -1
	Active
	''' <summary>
	''' The brackets let the keyword ReadOnly serve as a member name. Its value is 1.
	''' </summary>
	[ReadOnly]
	Initializing
	OptimizationRunning
	ShuttingDown
	Shutdown
End Enum

' The help topics the Evolver's dialogs open.
Public Enum HelpContext
	''' <summary>
	''' Each topic's value is its position after None. For example, Model is 2 and
	''' IDH_constraintsolver is 24, so inserting a topic shifts every later one.
	''' </summary>
	None = 0
	ContentsTopic
	Model
	AdjustableCellGroupsAreaP1
	OptimizationGroupSettings
	OptimizationConstraintDialog
	ConstraintPropertiesDialog
	h_constraints2
	h_constraints3V7_Settings_Dialog_EF
	h_constraints4
	h_constraints5
	DIALOG_OPTIMIZATION_START_SETTINGS
	DIALOG_OPTIMIZATION_SETTINGS_RUNTIME_TAB
	DIALOG_OPTIMIZATION_SETTINGS_EFFICIENT_FRONTIER_RUNTIME_TAB
	DIALOG_OPTIMIZATION_ENGINE_SETTINGS_TAB
	DIALOG_OPTIMIZATION_SETTINGS_MACROS_TAB
	Optimization_EfficientFrontier_Advanced_SolutionManager
	GeneralPreferencesDialog
	IDH_riskoptimizerwatcherprogresstab
	IDH_riskoptimizerwatchersummarytab
	IDH_riskoptimizerwatcherlogtab
	IDH_riskoptimizerwatcherdiversitytab
	IDH_riskoptimizerwatcherpopulationtab
	IDH_riskoptimizerwatcherstoppingoptionstab
	IDH_constraintsolver
End Enum

' The table pop-up menu items, as in the Risk table (keys Table_PopUpMenu_MenuItem_<name>).
Public Enum EvolverTablePopUpMenu
	''' <summary>
	''' SelectAll continues at 2, and SelectRow is 4.
	''' </summary>
	CopySelection = 0
	CopyWithHeaders = 1
	SelectAll
	SelectColumn
	SelectRow
End Enum
