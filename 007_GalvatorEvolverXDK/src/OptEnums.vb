Imports System.Runtime.InteropServices

' The public enums of the Evolver XDK. Where a member has an inner Optimizer* counterpart in
' Galvator.Evolver.Main, it carries the same number, so values pass between the two by conversion.

<ComVisible(True)>
Public Enum OptConstraintType As Integer
    soHardConstraint = 2
    soSoftConstraint = 3
End Enum

<ComVisible(True)>
Public Enum OptConstraintOperator As Integer
    soLessOperator = 1
    soLessOrEqualOperator = 2
    soGreaterOperator = 3
    soGreaterOrEqualOperator = 4
End Enum

<ComVisible(True)>
Public Enum OptConstraintEntryMode As Integer
    soSimpleEntry = 1
    soFormulaEntry = 2
End Enum

<ComVisible(True)>
Public Enum OptEngine As Integer
    Automatic = 0
    GeneticAlgorithm = 1
    Gradient = 3
    SimulatedAnnealing = 10
End Enum

<ComVisible(True)>
Public Enum OptGoalType As Integer
    GoalTypeMaximum = 2
    GoalTypeTarget = 3
End Enum

<ComVisible(True)>
Public Enum OptOperator As Integer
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

<ComVisible(True)>
Public Enum OptShowExcelRecalculations As Integer
    ShowRecalcOn = 1
    ShowRecalcMoveTo = 2
End Enum

''' <summary>
''' OptResults.StopReason translates the inner reasons into these one by one.
''' </summary>
<ComVisible(True)>
Public Enum OptStopReason As Integer
    None = 0
    MaxTrials
    MaxTime
    NoProgress
    UserCancelled
    SucceedFormula
    SucceedDialog
    ErrorTooMany
    ErrorFormulaStopCondition
    ErrorInitialModel
    ErrorBadModelBounds
    ErrorInternalAfterMaxRetries
    NotFiniteTarget
    TargetCellStopping
    Other
End Enum

<ComVisible(True)>
Public Enum OptTimeSpanUnit As Integer
    TimeSpanHours = 1
    TimeSpanMinutes = 2
End Enum

<ComVisible(True)>
Public Enum OptWhichSolution As Integer
    BestSolution = -1
    OriginalSolution = -2
    LastBestSolution = -5
End Enum
