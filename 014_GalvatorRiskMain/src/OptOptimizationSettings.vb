' Holds the setting groups of one optimization model (engine, macro, runtime, efficient-frontier
' runtime and view) and moves their values between three sources: hard-coded factory values, a
' per-user registry store, and another settings instance. The group objects sit in protected
' fields that derived classes must fill, because every method here uses them and none creates
' them. SetToDefaults_User and SaveAsUserDefaults share one key list and one store location, so a
' saved value reads back under the same key. Each read falls back to the same value
' SetToDefaults_Factory assigns. The macro group takes part only in CopyFrom.
Option Strict On
Option Explicit On

Imports Galvator.DT.Core

''' <summary>
''' Class holding settings for an optimization model
''' </summary>
Public MustInherit Class OptOptimizationSettings


#Region "local constants"
    ''' <summary>
    ''' Value names under the registry key from GetSettingsStore; SaveAsUserDefaults writes each one
    ''' and SetToDefaults_User reads it back, so renaming a constant leaves earlier saved values
    ''' unread and that setting falls back to its default.
    ''' </summary>
    Private Const SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION As String = "RuntimeSettings_TrialCountStoppingCondition"
    Private Const SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT As String = "RuntimeSettings_TrialCount"
    Private Const SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION As String = "RuntimeSettings_TimeSpanStoppingCondition"
    Private Const SETTINGID_RUNTIME_SETTINGS_TIME_SPAN As String = "RuntimeSettings_TimeSpan"
    Private Const SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_UNIT As String = "RuntimeSettings_TimeSpanUnit"
    Private Const SETTINGID_RUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION As String = "RuntimeSettings_ProgressStoppingCondition"
    Private Const SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE As String = "RuntimeSettings_ProgressMaxChange"
    Private Const SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT As String = "RuntimeSettings_ProgressMaxChangeIsPercent"
    Private Const SETTINGID_RUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT As String = "RuntimeSettings_ProgressTrialCount"
    Private Const SETTINGID_RUNTIME_SETTINGS_SIMULATIONS_STOP_ON_PROJECTED_CONVERGENCE As String = "RuntimeSettings_SimulationsStopOnProjectedConvergence"
    Private Const SETTINGID_RUNTIME_SETTINGS_STOP_ON_ERRORS As String = "RuntimeSettings_StopOnErrors"
    Private Const SETTINGID_RUNTIME_MULTICPU_MODE As String = "RuntimeSettings_MultiCPUMode"
    Private Const SETTINGID_RUNTIME_MULTICPU_COUNT As String = "RuntimeSettings_MultiCPUCount"

    ''' <summary>
    ''' Efficient-frontier keys mirror the runtime keys above but stay distinct, so the two groups
    ''' are stored separately and never read each other's values.
    ''' </summary>
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION_ENABLED As String = "RuntimeSettings_EFTrialCountStoppingConditionEnabled"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_PER_CONSTRAINING_VALUE As String = "RuntimeSettings_EFTrialCountPerConstrainingValue"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION_ENABLED As String = "RuntimeSettings_EFTimeSpanStoppingConditionEnabled"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN As String = "RuntimeSettings_EFTimeSpan"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_UNIT As String = "RuntimeSettings_EFTimeSpanUnit"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION_ENABLED As String = "RuntimeSettings_EFProgressStoppingConditionEnabled"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE As String = "RuntimeSettings_EFProgressMaxChange"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT As String = "RuntimeSettings_EFProgressMaxChangeIsPercent"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT As String = "RuntimeSettings_EFProgressTrialCount"

    ''' <summary>
    ''' Engine keys; the optimization engine choice is stored as an enum value and read back with
    ''' ReadEnum.
    ''' </summary>
    Private Const SETTINGID_ENGINE_SETTINGS_OPTIMIZATION_ENGINE As String = "EngineSettings_OptimizationEngine"
    Private Const SETTINGID_ENGINE_SETTINGS_GA_POPULATION_SIZE As String = "EngineSettings_GAPopulationSize"
    Private Const SETTINGID_ENGINE_SETTINGS_GA_CROSSOVER_RATE As String = "EngineSettings_GACrossoverRate"
    Private Const SETTINGID_ENGINE_SETTINGS_GA_MUTATION_RATE As String = "EngineSettings_GAMutationRate"
    ' A stored seed of -1 means an automatic seed.
    Private Const SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED As String = "EngineSettings_RandomNumberSeed"
    ''' <summary>
    ''' View keys, written and read like the others.
    ''' </summary>
    Private Const SETTINGID_VIEW_SETTINGS_MINIMIZE_EXCEL_AT_START As String = "ViewSettings_MinimizeExcelAtStart"
    Private Const SETTINGID_VIEW_SETTINGS_SHOW_EXCEL_RECALCULATIONS As String = "ViewSettings_ShowExcelRecalculations"

    ''' <summary>
    ''' Subkey name appended to the context's settings-defaults path to form the store's key path.
    ''' </summary>
    Private Const RISKOptimizerRegistry As String = "Optimization Settings"

#End Region

    ''' <summary>
    ''' Model that owns these settings; only its Context is used here, to locate the settings store.
    ''' </summary>
    Private m_Model As OptModel

    ''' <summary>
    ''' Setting groups shared with derived classes, which must assign them before any member below
    ''' runs; this class never creates them.
    ''' </summary>
    Protected m_EngineSettings As OptEngineSettings
    ''' <summary>
    ''' Neither defaults method sets this group and SaveAsUserDefaults does not persist it; only
    ''' CopyFrom touches it.
    ''' </summary>
    Protected m_MacroSettings As OptMacroSettings
    Protected m_RuntimeSettings As OptRuntimeSettings
    Protected m_EfficientFrontierRuntimeSettings As OptEFRuntimeSettings
    Protected m_ViewSettings As OptViewSettings

    ''' <summary>
    ''' Only derived classes can construct; the groups are left unassigned here.
    ''' </summary>
    Protected Sub New(p_Model As OptModel)
        m_Model = p_Model
    End Sub

    ''' <summary>
    ''' Lets derived classes reach the owning model, set once in the constructor.
    ''' </summary>
    Protected ReadOnly Property Model() As OptModel
        Get
            Return m_Model
        End Get
    End Property

    ''' <summary>
    ''' Each accessor returns whatever the derived class stored in the matching field, so it is
    ''' Nothing until that happens.
    ''' </summary>
    Public ReadOnly Property Engine() As OptEngineSettings
        Get
            Return m_EngineSettings
        End Get
    End Property

    Public ReadOnly Property Macro() As OptMacroSettings
        Get
            Return m_MacroSettings
        End Get
    End Property

    Public ReadOnly Property Runtime() As OptRuntimeSettings
        Get
            Return m_RuntimeSettings
        End Get
    End Property

    Public ReadOnly Property EfficientFrontierRuntime() As OptEFRuntimeSettings
        Get
            Return m_EfficientFrontierRuntimeSettings
        End Get
    End Property

    Public ReadOnly Property ViewSettings As OptViewSettings
        Get
            Return m_ViewSettings
        End Get
    End Property

    ''' <summary>
    ''' Assigns hard-coded values to every engine, view, runtime and efficient-frontier setting that
    ''' is persisted; the macro group is left as it is. These values equal the fallbacks in
    ''' SetToDefaults_User, so a user with nothing stored gets the same result from both methods.
    ''' </summary>
    Friend Sub SetToDefaults_Factory()
        m_EngineSettings.GACrossoverRate = 0.5
        m_EngineSettings.GAMutationRate = 0.1
        m_EngineSettings.GAPopulationSize = 50
        m_EngineSettings.OptimizationEngine = OptimizerEngine.Automatic
        ' Auto seed with a seed of 1 is the same pair SetToDefaults_User produces from a stored -1
        ' or a missing value.
        m_EngineSettings.RandomNumberSeedIsAuto = True
        m_EngineSettings.RandomNumberSeed = 1
        m_ViewSettings.MinimizeExcelAtStart = False
        m_ViewSettings.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcBest

        ' Only the trial-count condition starts enabled (1000 trials); the time-span and progress
        ' conditions start disabled, though their values are still filled in.
        m_RuntimeSettings.TrialCount = 1000
        m_RuntimeSettings.TrialCountStoppingCondition = True
        m_RuntimeSettings.TimeSpan = 5
        m_RuntimeSettings.TimeSpanStoppingCondition = False
        m_RuntimeSettings.TimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        m_RuntimeSettings.ProgressMaxChange = 0.01
        m_RuntimeSettings.ProgressMaxChangeIsPercent = True
        m_RuntimeSettings.ProgressStoppingCondition = False
        m_RuntimeSettings.ProgressTrialCount = 100
        m_RuntimeSettings.MultiCPUCount = -1  '-1 = means All CPUs to start with.
        m_RuntimeSettings.MultiCPUMode = OptimizerMultiCPUMode.Enabled
        m_RuntimeSettings.SimulationsStopOnProjectedConvergence = True
        m_RuntimeSettings.StopOnErrors = False

        ' Efficient-frontier defaults follow the same pattern: only the trial-count condition is
        ' enabled, at 250 trials per constraining value.
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChange = 0.01
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChangeIsPercent = True
        m_EfficientFrontierRuntimeSettings.EFProgressStoppingConditionEnabled = False
        m_EfficientFrontierRuntimeSettings.EFProgressTrialCount = 100
        m_EfficientFrontierRuntimeSettings.EFTimeSpan = 15
        m_EfficientFrontierRuntimeSettings.EFTimeSpanStoppingConditionEnabled = False
        m_EfficientFrontierRuntimeSettings.EFTimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        m_EfficientFrontierRuntimeSettings.EFTrialCountPerConstrainingValue = 250
        m_EfficientFrontierRuntimeSettings.EFTrialCountStoppingConditionEnabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds every persisted group from the per-user store, one read per key; a key with no
    ''' stored value takes the last argument, which matches the factory value. The groups must
    ''' already be created.
    ''' </summary>
    Friend Sub SetToDefaults_User() 'Setup with user defaults
        ' Read value from persistence
        Dim l_Store As PersistenceStore = GetSettingsStore(m_Model.Context)

        ' assign value if found
        m_RuntimeSettings.TrialCountStoppingCondition = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION, Nothing, True)
        m_RuntimeSettings.TrialCount = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT, Nothing, 1000)
        m_RuntimeSettings.TimeSpan = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN, Nothing, 5)
        m_RuntimeSettings.TimeSpanStoppingCondition = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION, Nothing, False)
        ' Enum settings go through ReadEnum with the enum type as type argument; the rest use
        ' ReadValue.
        m_RuntimeSettings.TimeSpanUnit = l_Store.ReadEnum(Of OptimizerTimeSpanUnit)(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, OptimizerTimeSpanUnit.Minutes)
        m_RuntimeSettings.ProgressStoppingCondition = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION, Nothing, False)
        m_RuntimeSettings.ProgressMaxChange = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, 0.01)
        m_RuntimeSettings.ProgressMaxChangeIsPercent = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, True)
        m_RuntimeSettings.ProgressTrialCount = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, 100)
        m_RuntimeSettings.SimulationsStopOnProjectedConvergence = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_SIMULATIONS_STOP_ON_PROJECTED_CONVERGENCE, Nothing, True)
        m_RuntimeSettings.StopOnErrors = l_Store.ReadValue(SETTINGID_RUNTIME_SETTINGS_STOP_ON_ERRORS, Nothing, False)
        m_RuntimeSettings.MultiCPUCount = l_Store.ReadValue(SETTINGID_RUNTIME_MULTICPU_COUNT, Nothing, -1)
        m_RuntimeSettings.MultiCPUMode = l_Store.ReadEnum(Of OptimizerMultiCPUMode)(SETTINGID_RUNTIME_MULTICPU_MODE, Nothing, OptimizerMultiCPUMode.Enabled)
        ' Efficient-frontier values come from their own keys, so saving the runtime group alone
        ' would not change them.
        m_EfficientFrontierRuntimeSettings.EFTrialCountStoppingConditionEnabled = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION_ENABLED, Nothing, True)
        m_EfficientFrontierRuntimeSettings.EFTrialCountPerConstrainingValue = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_PER_CONSTRAINING_VALUE, Nothing, 250)
        m_EfficientFrontierRuntimeSettings.EFTimeSpanStoppingConditionEnabled = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION_ENABLED, Nothing, False)
        m_EfficientFrontierRuntimeSettings.EFTimeSpan = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN, Nothing, 15)
        m_EfficientFrontierRuntimeSettings.EFTimeSpanUnit = l_Store.ReadEnum(Of OptimizerTimeSpanUnit)(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, OptimizerTimeSpanUnit.Minutes)
        m_EfficientFrontierRuntimeSettings.EFProgressStoppingConditionEnabled = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION_ENABLED, Nothing, False)
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChange = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, 0.01)
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChangeIsPercent = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, True)
        m_EfficientFrontierRuntimeSettings.EFProgressTrialCount = l_Store.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, 100)
        m_EngineSettings.GACrossoverRate = l_Store.ReadValue(SETTINGID_ENGINE_SETTINGS_GA_CROSSOVER_RATE, Nothing, 0.5)
        m_EngineSettings.GAMutationRate = l_Store.ReadValue(SETTINGID_ENGINE_SETTINGS_GA_MUTATION_RATE, Nothing, 0.1)
        m_EngineSettings.GAPopulationSize = l_Store.ReadValue(SETTINGID_ENGINE_SETTINGS_GA_POPULATION_SIZE, Nothing, 50)
        m_EngineSettings.OptimizationEngine = l_Store.ReadEnum(Of OptimizerEngine)(SETTINGID_ENGINE_SETTINGS_OPTIMIZATION_ENGINE, Nothing, OptimizerEngine.Automatic)
        ' An automatic seed (stored as -1, or nothing stored) still gets 1, as the factory defaults do.
        Dim l_Seed As Integer = l_Store.ReadValue(SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED, Nothing, -1)
        ' Example: a stored 42 gives auto off and seed 42; a stored -1 or no value gives auto on
        ' and seed 1, so a fixed seed of -1 cannot be kept.
        m_EngineSettings.RandomNumberSeedIsAuto = (l_Seed = -1)
        m_EngineSettings.RandomNumberSeed = If(l_Seed = -1, 1, l_Seed)
        m_ViewSettings.MinimizeExcelAtStart = l_Store.ReadValue(SETTINGID_VIEW_SETTINGS_MINIMIZE_EXCEL_AT_START, Nothing, False)
        m_ViewSettings.ShowExcelRecalculations = l_Store.ReadEnum(Of OptimizerShowRecalculations)(SETTINGID_VIEW_SETTINGS_SHOW_EXCEL_RECALCULATIONS, Nothing, OptimizerShowRecalculations.ShowRecalcBest)
    End Sub

    ''' <summary>
    ''' Writes every setting SetToDefaults_User reads, under the same keys and to the same store, so
    ''' a later SetToDefaults_User restores this state; the macro group is not saved.
    ''' </summary>
    Friend Sub SaveAsUserDefaults()
        ' Get store
        Dim l_Store As PersistenceStore = GetSettingsStore(m_Model.Context)

        ' write values
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION, Nothing, m_RuntimeSettings.TrialCountStoppingCondition)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT, Nothing, m_RuntimeSettings.TrialCount)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN, Nothing, m_RuntimeSettings.TimeSpan)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION, Nothing, m_RuntimeSettings.TimeSpanStoppingCondition)
        ' Enum values are passed to WriteValue as they are and come back through ReadEnum.
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, m_RuntimeSettings.TimeSpanUnit)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION, Nothing, m_RuntimeSettings.ProgressStoppingCondition)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, m_RuntimeSettings.ProgressMaxChange)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, m_RuntimeSettings.ProgressMaxChangeIsPercent)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, m_RuntimeSettings.ProgressTrialCount)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_SIMULATIONS_STOP_ON_PROJECTED_CONVERGENCE, Nothing, m_RuntimeSettings.SimulationsStopOnProjectedConvergence)
        l_Store.WriteValue(SETTINGID_RUNTIME_SETTINGS_STOP_ON_ERRORS, Nothing, m_RuntimeSettings.StopOnErrors)
        l_Store.WriteValue(SETTINGID_RUNTIME_MULTICPU_COUNT, Nothing, m_RuntimeSettings.MultiCPUCount)
        l_Store.WriteValue(SETTINGID_RUNTIME_MULTICPU_MODE, Nothing, m_RuntimeSettings.MultiCPUMode)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION_ENABLED, Nothing, m_EfficientFrontierRuntimeSettings.EFTrialCountStoppingConditionEnabled)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_PER_CONSTRAINING_VALUE, Nothing, m_EfficientFrontierRuntimeSettings.EFTrialCountPerConstrainingValue)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION_ENABLED, Nothing, m_EfficientFrontierRuntimeSettings.EFTimeSpanStoppingConditionEnabled)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN, Nothing, m_EfficientFrontierRuntimeSettings.EFTimeSpan)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, m_EfficientFrontierRuntimeSettings.EFTimeSpanUnit)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION_ENABLED, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressStoppingConditionEnabled)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressMaxChange)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressMaxChangeIsPercent)
        l_Store.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressTrialCount)
        l_Store.WriteValue(SETTINGID_ENGINE_SETTINGS_GA_CROSSOVER_RATE, Nothing, m_EngineSettings.GACrossoverRate)
        l_Store.WriteValue(SETTINGID_ENGINE_SETTINGS_GA_MUTATION_RATE, Nothing, m_EngineSettings.GAMutationRate)
        l_Store.WriteValue(SETTINGID_ENGINE_SETTINGS_GA_POPULATION_SIZE, Nothing, m_EngineSettings.GAPopulationSize)
        l_Store.WriteValue(SETTINGID_ENGINE_SETTINGS_OPTIMIZATION_ENGINE, Nothing, m_EngineSettings.OptimizationEngine)
        ' When auto is on only -1 is written and the current seed is dropped; for example, auto on
        ' with seed 7 saves -1, which reads back as auto on with seed 1.
        l_Store.WriteValue(SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED, Nothing, If(m_EngineSettings.RandomNumberSeedIsAuto, -1, m_EngineSettings.RandomNumberSeed))
        l_Store.WriteValue(SETTINGID_VIEW_SETTINGS_MINIMIZE_EXCEL_AT_START, Nothing, m_ViewSettings.MinimizeExcelAtStart)
        l_Store.WriteValue(SETTINGID_VIEW_SETTINGS_SHOW_EXCEL_RECALCULATIONS, Nothing, m_ViewSettings.ShowExcelRecalculations)
    End Sub

    ''' <summary>
    ''' Builds a new store object on each call, pointing at a registry key made of the model
    ''' context's settings-defaults path (requested with False), a backslash and the subkey
    ''' constant; the path comes from m_Model.Context.
    ''' </summary>
    Private Function GetSettingsStore(p_Context As RiskContext) As PersistenceStore
        Dim l_KeyPath As String = m_Model.Context.SettingDefaults(False) & "\" & RISKOptimizerRegistry
        Return New PersistenceStore(PersistenceStore.StorageLocation.Registry, l_KeyPath)
    End Function

    ''' <summary>
    ''' Copies group by group, including the macro group, by calling each group's own CopyFrom with
    ''' the source's matching group; the source must have all five groups assigned.
    ''' </summary>
    Public Sub CopyFrom(p_Settings As OptOptimizationSettings)
        m_RuntimeSettings.CopyFrom(p_Settings.Runtime)
        m_EfficientFrontierRuntimeSettings.CopyFrom(p_Settings.EfficientFrontierRuntime)
        m_EngineSettings.CopyFrom(p_Settings.Engine)
        m_MacroSettings.CopyFrom(p_Settings.Macro)
        m_ViewSettings.CopyFrom(p_Settings.ViewSettings)
    End Sub


End Class
