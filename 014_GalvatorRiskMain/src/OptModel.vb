Imports System.Drawing

Imports Galvator.DT.Core

Partial Public MustInherit Class OptModel
    Private m_Context As RiskContext
#Region "Constant Definitions"

#Region "Optimization Settings"

    ''' <summary>
    ''' -1 is a marker meaning the CPU count is chosen automatically. It is not a real count, so
    ''' any code that uses the count must test for it first.
    ''' </summary>
    Public Const OPTIMIZER_AUTO_NUM_CPUS As Integer = -1

    ''' <summary>
    ''' This is the minimum crossover rate for the GA engine
    ''' </summary>
    Public Const MIN_CROSSOVER_RATE As Double = 0.01

    ''' <summary>
    ''' This is the maximum value of a signed short in VB6 (see msdn help for data type limits).
    ''' </summary>
    ''' <remarks></remarks>
Private Const MAXSIGNEDSHORT_VB6 As Integer = 32767

    ''' <summary>
    ''' This is the maximum value of a signed long in VB6.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAXSIGNEDLONG_VB6 As Integer = 2147483647

    ''' <summary>
    ''' Not currently used.  We may bring it back if we have SAMPLES again.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAXTIMEBLOCKS As Integer = 32767

    ''' <summary>
    ''' This is the highest number of trials allowed for each run of the 
    ''' Optimizer that allows all the trial data for all simulations to be saved.
    ''' The maximum depends on the number of simulations that the Optimizer runs, 
    ''' but the engine can be set to stop after a maximum number of non-duplicated
    ''' trials have been examined and, therefore, this can be set to a more reasonable
    ''' number within the scope of a single worksheet.  This value can be increased
    ''' should more more room become available within the spreadsheet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAXPOPULATIONSIZE As Integer = 32767

    ''' <summary>
    ''' This is the conservatively set maximum size of a cell range (number of cells)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAX_EXCEL_RANGE_SIZE As Integer = 10000000

    ''' <summary>
    ''' This is the maximum value that the Progress stopping condition will allow for 
    ''' the maximum trials allowed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PROGRESS_STOPPING_MAX_TRIALS_V6 As Integer = 10000000

#Region "Operator Enum"
    ''' <summary>
    ''' This is the minimum value allowed for Optimizer operator items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const OPERATOR_MIN_ENUM_VALUE As Integer = 1

    ''' <summary>
    ''' This is the maximum value allowed for Optimizer operator items.
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Public Const OPERATOR_MAX_ENUM_VALUE As Integer = 11
    ''' <summary>
    ''' This is the maximum value allowed for Optimizer operator items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const OPERATOR_MAX_DEFAULT_ENUM_VALUE As Integer = 4
#End Region

#Region "Adjustable Cell Settings"

    ''' <summary>
    ''' This is the minimum precision allowed for Optimizer adjustable cells.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MIN_DISCRETE_STEP_SIZE As Double = 0.0001

    ''' <summary>
    ''' This is the default discrete step size selected for Optimizer adjustable cells, 
    ''' chosen to make testing of the software more efficient.  It is hoped that this will 
    ''' eventually be able to be moved to a definition somewhere other than in the Optimizer Constants, 
    ''' but that it will not be changed by default as of this writing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const DEFAULT_DISCRETE_STEP_SIZE As Double = 2

    ''' <summary>
    ''' This is the maximum value allowed for Optimizer adjustable cell current values or lower or 
    ''' upper bounds.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const EV_MAX_ADJUSTABLE_CELL_VALUE As Double = 1.0E+30

    ''' <summary>
    ''' This is the minimum value allowed for Optimizer adjustable cell current values or lower or 
    ''' upper bounds.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const EV_MIN_ADJUSTABLE_CELL_VALUE As Double = -EV_MAX_ADJUSTABLE_CELL_VALUE


    ''' <summary>
    ''' This is the value to use for automatic constraint precision in constraint
    ''' asterisk calculations.
    ''' </summary>
    ''' <remarks>It is used when attempting to determine if the constraint has been met (as far as
    ''' being able to react on the status of the constraint, like Less Than or equals),
    ''' but it has to deal with the fact that Excel determines Less Than or equals by testing to 
    ''' within 1E-15 difference in values.  Thus, we can not rely on equality tests, but have to
    ''' make use of the precision set by the user.  However, in cases where the precision setting
    ''' is automatic, we need to have some value set that can be used to determine equality (or better),
    ''' but should be significantly more picky than how Excel determines less than or equals.  The 
    ''' value chosen should be slightly higher than twice the defual Excel comparison differential in the
    ''' hopes that this is a better setting than Excel.  The good thing is that our engine seems to be 
    ''' insure of itself in cases where there are very large numbers, so it won't get into a loop.</remarks>
    Public Const AUTO_CONSTRAINT_PRECISION As Double = -1#

#End Region ' Adjustable Cell Settings

#Region "User Formula Settings"

    ''' <summary>
    ''' This is the minimum value for enumerated Statistic items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const STATISTIC_MIN_ENUM_VALUE As Integer = 1

    ''' <summary>
    ''' This is the maximum value for enumerated Statistic items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const STATISTIC_MAX_ENUM_VALUE As Integer = 12

    ''' <summary>
    ''' This is the minimum value for enumerated Solving Method items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const SOLVING_METHOD_MIN_ENUM_VALUE As Integer = 1

    ''' <summary>
    ''' This is the maximum value for enumerated Solving Method items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const SOLVING_METHOD_MAX_ENUM_VALUE As Integer = 6

#End Region ' User Formula Settings

#Region "Efficient Frontier Settings"

    ''' <summary>
    ''' There are two limits: 1000 in total and 50 for values that are listed. The listed limit
    ''' is the smaller of the two.
    ''' </summary>
    Public Const EFFICIENT_FRONTIER_MAX_CONSTRAINING_VALUES As Integer = 1000
    Public Const EFFICIENT_FRONTIER_MAX_LISTED_CONSTRAINING_VALUES As Integer = 50

#End Region ' Efficient Frontier
#End Region
#End Region ' Optimizer constants

#Region "Optimizer Default Values"

' Penalty function places a constraint on the acceptability of the best in terms of placing limits
' on the amount that constraints are required to be violated (like a max value and stuff)
Public Const DEFAULT_PENALTY_FUNCTION As String = "100*(EXP(deviation/100)-1)"
''' <summary>
''' A percentile of 0.5 means constraints on a percentile statistic default to the median.
''' </summary>
Public Const DEFAULT_CONSTRAINT_PERCENTILE As Double = 0.5
Public Const DEFAULT_CONSTRAINT_TARGET As Double = 0.0

    ''' <summary>
    ''' This name is stored as a custom document property in saved report workbooks. Renaming it
    ''' means properties saved under the old name are no longer found.
    ''' </summary>
    Public Const REPORT_WORKBOOK_LAST_MODEL_TAG_NAME As String = "RISKOptimizerReportWorkbookLastModelTag"

    ''' <summary>
    ''' This is the name of the report sheet custom document property that will be used
    ''' to store the tag of the model to which the report belongs.  
    ''' </summary>
    ''' <remarks></remarks>
    Public Const REPORT_SHEET_MODEL_TAG_NAME As String = "RISKOptimizerReportSheetModelTag"

    ''' <summary>
    ''' This is the name of the Optimization Adjustable Cell Addresses defined name that is available to RISKOptimizer engine users
    ''' </summary>
    ''' <remarks>It is unclear whether this will be available in RISK Simulator or whether it is RISKOptimizer-only.</remarks>
    Public Const DEFINED_NAME_WITH_ADJUSTABLE_CELL_ADDRESSES As String = "OptimizationAdjustableCellAddresses"

#End Region


#Region "Math Constant definitions"
    ''' <summary>
    ''' This is a rounded form of the IEEE 754 double machine epsilon (2^-52, about 2.2204E-16),
    ''' so it is very slightly smaller than the true value.
    ''' </summary>
    Public Const DBL_EPSILON As Double = 2.22E-16
#End Region

#Region "Temporary Constraint Solver Related Constants"
    ''' <summary>
    ''' This is a separate, much looser tolerance (1E-10) for the constraint solver. It is not
    ''' the machine epsilon above.
    ''' </summary>
    Public Const DBL_SMALL_CONSTRAINT_SOLVER As Double = 1.0E-10
#End Region

#Region "Factory Setting Constants"

#Region "OptimizerGoal defaults"

    ''' <summary>
    ''' The goal defaults to maximizing, with a target of 0 that is always present.
    ''' </summary>
    Public Const FactorySetting_GoalType As OptimizerGoalType = OptimizerGoalType.Maximize

    ''' <summary>
    ''' This target is always attached to any potential statistic for consistency 
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FactorySetting_TargetValue As Double = 0

#End Region

#Region "OptimizationSettings defaults"

    ''' <summary>
    ''' Optimizing the mean, with P = 0.5 and X = 0 attached, is the factory pairing. P and X
    ''' are kept even for statistics that do not use them.
    ''' </summary>
    Public Const FactorySetting_StatisticToOptimize As OptimizerStatistic = OptimizerStatistic.Mean
    Public Const FactorySetting_StatisticToConstrain As OptimizerStatistic = OptimizerStatistic.Mean
    Public Const FactorySetting_StatisticPValue As Double = 0.5
    Public Const FactorySetting_StatisticXValue As Double = 0

    Public Const FactorySetting_AllGroupsMustBeUsed As Boolean = False


#Region "Stopping Conditions"

    ''' <summary>
    ''' This is the standard default for whether or not to use the TrialCount stopping condition.
    ''' This does mean that even at factory defaults, the analysis is bounded in the default preferences
    ''' to run "TrialCount (1000)".  However, this does not mean that the model's default settings
    ''' will have the analysis bounded to TrialCount (1000) because it will be able to copy existing
    ''' "Local" settings, or local settings for other models, if they are set. So this is still a default value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FactorySetting_TrialCountStoppingCondition As Boolean = True

    ''' <summary>
    ''' This is the the standard default TrialCount setting to use if the TrialCount stopping condition is enabled
    ''' or remains enabled from other default settiongs.  This does mean that even at factory defaults,
    ''' the analysis is bounded in the default preferences to run "TrialCount (1000)".  
    ''' However, this does not mean that the model's default settings will have the analysis bounded to
    ''' TrialCount (1000) because it will be able to copy existing "Local" settings, or local settings for 
    ''' other models, if they are set. So this is still a default value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FactorySetting_TrialCount As Integer = 1000

    ''' <summary>
    ''' This is the standard default for whether or not to use the TimeSpan stopping condition.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FactorySetting_TimeSpanStoppingCondition As Boolean = False


    ''' <summary>
    ''' This is the standard default TimeSpan setting to use, if the TimeSpan stopping condition
    ''' is enabled or is re-enabled from other default settings.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FactorySetting_TimeSpan As Double = 5

    ''' <summary>
    ''' This is the standard default TimeSpanUnit setting to use, if the TimeSpan stopping condition
    ''' is enabled or is re-enabled from other default settings.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FactorySetting_TimeSpanUnit As OptimizerTimeSpanUnit = OptimizerTimeSpanUnit.Minutes

    ''' <summary>
    ''' Progress stopping is off by default. Only the trial-count condition (1000 trials) bounds
    ''' a run at factory settings.
    ''' </summary>
    Public Const FactorySetting_ProgressStoppingCondition As Boolean = False

    ''' <summary>
    ''' This change limit is read together with the IsPercent flag below, so the two must be
    ''' changed together.
    ''' </summary>
    Public Const FactorySetting_ProgressMaxChange As Double = 0.01

    Public Const FactorySetting_ProgressMaxChangeIsPercent As Boolean = True

    Public Const FactorySetting_ProgressTrialCount As Integer = 100

#End Region

#Region "Stop On Errors"
    Public Const FactorySetting_StopOnErrors As Boolean = False
#End Region

#End Region

#Region "Efficient Frontier factory defaults"

    ''' <summary>
    ''' The efficient-frontier stopping defaults are kept separate from the standard ones, so
    ''' changing one set does not change the other.
    ''' </summary>
    Public Const FactorySetting_EfficientFrontier_TrialCountStoppingConditionEnabled As Boolean = True
    ''' <summary>
    ''' If this count applies to each constraining value, the factory setting of 6 values gives
    ''' 250 × 6 = 1500 trials.
    ''' </summary>
    Public Const FactorySetting_EfficientFrontier_TrialCountPerConstrainingValue As Integer = 250

    Public Const FactorySetting_EfficientFrontier_TimeSpanStoppingConditionEnabled As Boolean = False
    Public Const FactorySetting_EfficientFrontier_TimeSpan As Double = 15
    Public Const FactorySetting_EfficientFrontier_TimeSpanUnit As OptimizerTimeSpanUnit = OptimizerTimeSpanUnit.Minutes

    Public Const FactorySetting_EfficientFrontier_ProgressStoppingConditionEnabled As Boolean = False
    Public Const FactorySetting_EfficientFrontier_ProgressMaxChange As Double = 0.01
    Public Const FactorySetting_EfficientFrontier_ProgressMaxChangeIsPercent As Boolean = True
    Public Const FactorySetting_EfficientFrontier_ProgressTrialCount As Integer = 100

    Public Const FactorySetting_EfficientFrontier_StatisticToConstrain As OptimizerStatistic = OptimizerStatistic.Mean
    Public Const FactorySetting_EfficientFrontier_StatisticParameterP As Double = 0.5
    Public Const FactorySetting_EfficientFrontier_StatisticParameterX As Double = 0


    ''' <summary>
    ''' With values placed between a minimum and maximum, the factory minimum (0) must stay
    ''' below the maximum (5).
    ''' </summary>
    Public Const FactorySetting_EfficientFrontier_LocationOfConstrainingValues As OptimizerLocationOfEfficientFrontierConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
    Public Const FactorySetting_EfficientFrontier_MinimumConstrainingValue As Double = 0
    Public Const FactorySetting_EfficientFrontier_MaximumConstrainingValue As Double = 5
    Public Const FactorySetting_EfficientFrontier_NumberOfConstrainingValuesBetweenMinAndMax As Integer = 6


#End Region

#Region "Simulation Settings"
    Public Const FactorySetting_SimulationsStopOnProjectedConvergence As Boolean = True
#End Region

#Region "Species settings"

    ''' <summary>
    ''' This constant indicates the preferred Optimization engine method.
    ''' </summary>
    ''' <remarks></remarks>
Public Const FactorySetting_OptimizationEngine As OptimizerEngine = OptimizerEngine.Automatic
''' <summary>
''' The factory population of 50 is well under MAXPOPULATIONSIZE (32767). The crossover rate
''' of 0.5 is above MIN_CROSSOVER_RATE (0.01).
''' </summary>
Public Const FactorySetting_GAPopulationSize As Integer = 50
Public Const FactorySetting_GACrossoverRate As Double = 0.5
Public Const FactorySetting_GAMutationRate As Double = 0.1
#End Region

#Region "Concurrency settings"
    Public Const FactorySetting_MultiCPUMode As OptimizerMultiCPUMode = OptimizerMultiCPUMode.Enabled
    ''' <summary>
    ''' Multi-CPU mode is on by default, with the CPU count set to the automatic marker (-1).
    ''' </summary>
    Public Const FactorySetting_MultiCPUCount As Integer = OPTIMIZER_AUTO_NUM_CPUS
#End Region

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Pointer to the Excel workbook to which this Optimizer model belongs
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend m_ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook

    ''' <summary>
    ''' This is the variable for the Optimizer Goal object, which 
    ''' contains all information for the assigned goal of the Optimizer.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend m_Goal As OptGoal

    ''' <summary>
    ''' This is the variable for the Optimizer Settings object, which 
    ''' contains all information for the settings for this Optimizer.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend m_Settings As OptOptimizationSettings

    ''' <summary>
    ''' This is the object that holds all adjustable cell groups.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend m_AdjustableCellGroups As OptAdjustableCellGroups

    ''' <summary>
    ''' This is the variable for the Optimizer Constraints collection object, which 
    ''' contains all information for the constraints of this Optimizer.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend m_Constraints As OptConstraints

#End Region


    ''' <summary>
    ''' Only the context and workbook are stored here. The goal, settings, adjustable cell
    ''' groups and constraints must be assigned by the derived class before SetToDefaults or
    ''' CopyFrom runs; otherwise those calls dereference Nothing.
    ''' </summary>
    Protected Sub New(ByVal p_Context As RiskContext, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        m_Context = p_Context
        m_ExcelWorkbook = p_Workbook
    End Sub


    ''' <summary>
    ''' Any value other than Factory or User throws PalException. Neither kind of defaults
    ''' touches adjustable cell groups or constraints.
    ''' </summary>
    Public Sub SetToDefaults(ByVal p_Type As OptimizerDefaultsType)
        Select Case p_Type
            Case OptimizerDefaultsType.Factory : SetToDefaults_Factory()
            Case OptimizerDefaultsType.User : SetToDefaults_User()
            Case Else : Throw New PalException("Type of defaults not recognized.")
        End Select
    End Sub

    Private Sub SetToDefaults_Factory()

        Me.AnalysisType = OptimizerAnalysisType.Standard

        Me.Goal.SetToDefaults_Factory()

        Me.OptimizationSettings.SetToDefaults_Factory()

    End Sub ' SetToDefaults_Factory


    ''' <summary>
    ''' Even user defaults reset the goal to factory values. Only the optimization settings take
    ''' the user's saved defaults.
    ''' </summary>
    Private Sub SetToDefaults_User()

        Me.AnalysisType = OptimizerAnalysisType.Standard

        Me.Goal.SetToDefaults_Factory()

        Me.OptimizationSettings.SetToDefaults_User()

    End Sub ' SetToDefaults_User


    ''' <summary>
    ''' Only the optimization settings are saved, which matches what SetToDefaults_User reads
    ''' back.
    ''' </summary>
    Public Sub SaveAsUserDefaults()

        Me.OptimizationSettings.SaveAsUserDefaults()

    End Sub ' SaveAsUserDefaults


    ''' <summary>
    ''' Copies all values from the specified model.
    ''' </summary>
    ''' <param name="p_Model"></param>
    ''' <remarks></remarks>
    Public Sub CopyFrom(ByVal p_Model As OptModel)
        ' The workbook reference is copied as well, so afterwards this model points at the
        ' source model's workbook. Sub-objects are filled through their own CopyFrom calls,
        ' not replaced, so they must already exist here.
        With p_Model

            m_ExcelWorkbook = .ExcelWorkbook

            Me.AnalysisType = .AnalysisType

            m_Goal.CopyFrom(.Goal)

            m_Settings.CopyFrom(.OptimizationSettings)

            m_AdjustableCellGroups.CopyFrom(.AdjustableCellGroups)

            m_Constraints.CopyFrom(.Constraints)

        End With

    End Sub


#Region "Properties"

    ''' <summary>
    ''' Each derived model decides where the analysis type is stored.
    ''' </summary>
    Public MustOverride Property AnalysisType As OptimizerAnalysisType

    Public ReadOnly Property ExcelWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return m_ExcelWorkbook
        End Get
    End Property

    Public ReadOnly Property Context As RiskContext
        Get
            Return m_Context
        End Get
    End Property

    Public ReadOnly Property Goal As OptGoal
        Get
            Return m_Goal
        End Get
    End Property

    Public ReadOnly Property OptimizationSettings() As OptOptimizationSettings
        Get
            Return m_Settings
        End Get
    End Property

    Public ReadOnly Property AdjustableCellGroups() As OptAdjustableCellGroups
        Get
            Return m_AdjustableCellGroups
        End Get
    End Property


    Public ReadOnly Property Constraints() As OptConstraints
        Get
            Return m_Constraints
        End Get
    End Property


#End Region

#Region "Excess Actual Report"

    Public Const OptSummaryGraphWidth As Integer = 650
    Public Const OptSummaryGraphHeight As Integer = 400

#End Region


End Class ' OptModel
