Imports Galvator.DT.Core
Imports Galvator.DT.Core.PersistenceStore

Public MustInherit Class OptOptimizationSettings

#Region "Constants"
    'Runtime settings persisted to user defaults.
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

    ' EF Runtime Settings settings persisted to user defaults
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION_ENABLED As String = "RuntimeSettings_EFTrialCountStoppingConditionEnabled"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_PER_CONSTRAINING_VALUE As String = "RuntimeSettings_EFTrialCountPerConstrainingValue"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION_ENABLED As String = "RuntimeSettings_EFTimeSpanStoppingConditionEnabled"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN As String = "RuntimeSettings_EFTimeSpan"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_UNIT As String = "RuntimeSettings_EFTimeSpanUnit"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION_ENABLED As String = "RuntimeSettings_EFProgressStoppingConditionEnabled"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE As String = "RuntimeSettings_EFProgressMaxChange"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT As String = "RuntimeSettings_EFProgressMaxChangeIsPercent"
    Private Const SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT As String = "RuntimeSettings_EFProgressTrialCount"

    'Engine settings persisted to user defaults.
    Private Const SETTINGID_ENGINE_SETTINGS_OPTIMIZATION_ENGINE As String = "EngineSettings_OptimizationEngine"
    Private Const SETTINGID_ENGINE_SETTINGS_GA_POPULATION_SIZE As String = "EngineSettings_GAPopulationSize"
    Private Const SETTINGID_ENGINE_SETTINGS_GA_CROSSOVER_RATE As String = "EngineSettings_GACrossoverRate"
    Private Const SETTINGID_ENGINE_SETTINGS_GA_MUTATION_RATE As String = "EngineSettings_GAMutationRate"
    ''' <summary>
    ''' This key is public, unlike the others. Its stored value is -1 when the seed is
    ''' automatic.
    ''' </summary>
    Public Const SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED As String = "EngineSettings_RandomNumberSeed"

    'View settings persisted to user defaults.
    Private Const SETTINGID_VIEW_SETTINGS_MINIMIZE_EXCEL_AT_START As String = "ViewSettings_MinimizeExcelAtStart"
    Private Const SETTINGID_VIEW_SETTINGS_SHOW_EXCEL_RECALCULATIONS As String = "ViewSettings_ShowExcelRecalculations"

#End Region

#Region "Member Variables"
    ''' <summary>
    ''' The model the settings apply to.
    ''' </summary>
    Private m_Model As OptModel

    ''' <summary>
    ''' The Engine Settings
    ''' </summary>
    Protected m_EngineSettings As OptEngineSettings

    ''' <summary>
    ''' The Macro Settings.
    ''' </summary>
    Protected m_MacroSettings As OptMacroSettings

    ''' <summary>
    ''' The Runtime Settings.
    ''' </summary>
    Protected m_RuntimeSettings As OptRuntimeSettings

    ''' <summary>
    ''' The Efficient Frontier Runtime Settings.
    ''' </summary>
    Protected m_EfficientFrontierRuntimeSettings As OptEFRuntimeSettings

    ''' <summary>
    ''' View settings (layout, output, etc.)
    ''' </summary>
    Protected m_ViewSettings As OptViewSettings

#End Region

#Region "Constructor(s)"
    ''' <summary>
    ''' The settings groups are not created here. They are only read through these fields, so a
    ''' derived class must assign all five before any other method or property is used.
    ''' </summary>
    Protected Sub New(p_Model As OptModel)
        m_Model = p_Model
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' The Optimization Model
    ''' </summary>
    Protected ReadOnly Property Model As OptModel
        Get
            Return m_Model
        End Get
    End Property

    ''' <summary>
    ''' The Engine Settings
    ''' </summary>
    Public ReadOnly Property Engine As OptEngineSettings
        Get
            Return m_EngineSettings
        End Get
    End Property

    ''' <summary>
    ''' The Macro Settings.
    ''' </summary>
    Public ReadOnly Property Macro As OptMacroSettings
        Get
            Return m_MacroSettings
        End Get
    End Property

    ''' <summary>
    ''' The Runtime Settings.
    ''' </summary>
    Public ReadOnly Property Runtime As OptRuntimeSettings
        Get
            Return m_RuntimeSettings
        End Get
    End Property

    ''' <summary>
    ''' The Efficient Frontier Runtime Settings.
    ''' </summary>
    Public ReadOnly Property EfficientFrontierRuntime As OptEFRuntimeSettings
        Get
            Return m_EfficientFrontierRuntimeSettings
        End Get
    End Property

    ''' <summary>
    ''' ViewSettings.
    ''' </summary>
    Public ReadOnly Property ViewSettings As OptViewSettings
        Get
            Return m_ViewSettings
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Set values to factory defaults
    ''' </summary>
    Friend Sub SetToDefaults_Factory()
        ' These values are also the fallbacks in SetToDefaults_User. Change both together.
        m_EngineSettings.GACrossoverRate = 0.5
        m_EngineSettings.GAMutationRate = 0.1
        m_EngineSettings.GAPopulationSize = 50
        m_EngineSettings.OptimizationEngine = OptimizerEngine.Automatic
        ' The auto flag is set together with a seed of 1, matching the state
        ' SetToDefaults_User produces for an automatic seed.
        m_EngineSettings.RandomNumberSeedIsAuto = True
        m_EngineSettings.RandomNumberSeed = 1

        m_RuntimeSettings.TrialCount = 1000.0
        m_RuntimeSettings.TrialCountStoppingCondition = False
        ' With the unit below, this is five minutes. The time-span condition is off by
        ' default, so it has no effect until it is enabled.
        m_RuntimeSettings.TimeSpan = 5.0
        m_RuntimeSettings.TimeSpanStoppingCondition = False
        m_RuntimeSettings.TimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        m_RuntimeSettings.ProgressMaxChange = 0.01
        m_RuntimeSettings.ProgressMaxChangeIsPercent = True
        ' Of the three stopping conditions, only progress is on by default. It uses 20000
        ' trials and a maximum change of 0.01 with the percent flag set.
        m_RuntimeSettings.ProgressStoppingCondition = True
        m_RuntimeSettings.ProgressTrialCount = 20000.0
        m_RuntimeSettings.StopOnErrors = False

        m_EfficientFrontierRuntimeSettings.EFProgressMaxChange = 0.01
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChangeIsPercent = True
        ' The efficient frontier has its own defaults. Progress is on with 10000 trials, the
        ' time span is 15 minutes and disabled, and the trial count is 10000 per constraining
        ' value and disabled.
        m_EfficientFrontierRuntimeSettings.EFProgressStoppingConditionEnabled = True
        m_EfficientFrontierRuntimeSettings.EFProgressTrialCount = 10000.0
        m_EfficientFrontierRuntimeSettings.EFTimeSpan = 15.0
        m_EfficientFrontierRuntimeSettings.EFTimeSpanStoppingConditionEnabled = False
        m_EfficientFrontierRuntimeSettings.EFTimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        m_EfficientFrontierRuntimeSettings.EFTrialCountPerConstrainingValue = 10000.0
        m_EfficientFrontierRuntimeSettings.EFTrialCountStoppingConditionEnabled = False

        m_ViewSettings.MinimizeExcelAtStart = False
        m_ViewSettings.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcBest

    End Sub

    ''' <summary>
    ''' Set values to user defaults.
    ''' </summary>
    Friend Sub SetToDefaults_User()

        'Runtime settings.
        Dim l_PS As Galvator.DT.Core.PersistenceStore = GetSettingsStore(m_Model.Context, AddInSettingsCategory.RuntimeDefaults)

        ' Each fallback matches the value in SetToDefaults_Factory, so a user with no saved
        ' defaults gets factory behaviour. If a factory value changes, change its fallback
        ' here too.
        m_RuntimeSettings.TrialCountStoppingCondition = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION, Nothing, False)
        m_RuntimeSettings.TrialCount = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT, Nothing, 1000)
        m_RuntimeSettings.TimeSpan = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN, Nothing, 5.0)
        m_RuntimeSettings.TimeSpanStoppingCondition = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION, Nothing, False)
        ' Enum keys are read with ReadEnum so the stored value comes back as the enum type. A
        ' missing key falls back to Minutes, as in the factory defaults.
        m_RuntimeSettings.TimeSpanUnit = l_PS.ReadEnum(Of OptimizerTimeSpanUnit)(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, OptimizerTimeSpanUnit.Minutes)
        m_RuntimeSettings.ProgressStoppingCondition = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION, Nothing, True)
        m_RuntimeSettings.ProgressMaxChange = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, 0.01)
        m_RuntimeSettings.ProgressMaxChangeIsPercent = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, True)
        m_RuntimeSettings.ProgressTrialCount = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, 20000)
        m_RuntimeSettings.StopOnErrors = l_PS.ReadValue(SETTINGID_RUNTIME_SETTINGS_STOP_ON_ERRORS, Nothing, False)

        'EF runtime settings are saved in separate defaults
        l_PS = GetSettingsStore(m_Model.Context, AddInSettingsCategory.EFRuntimeDefaults)
        m_EfficientFrontierRuntimeSettings.EFTrialCountStoppingConditionEnabled = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION_ENABLED, Nothing, False)
        m_EfficientFrontierRuntimeSettings.EFTrialCountPerConstrainingValue = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_PER_CONSTRAINING_VALUE, Nothing, 10000)
        m_EfficientFrontierRuntimeSettings.EFTimeSpanStoppingConditionEnabled = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION_ENABLED, Nothing, False)
        m_EfficientFrontierRuntimeSettings.EFTimeSpan = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN, Nothing, 15.0)
        m_EfficientFrontierRuntimeSettings.EFTimeSpanUnit = l_PS.ReadEnum(Of OptimizerTimeSpanUnit)(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, OptimizerTimeSpanUnit.Minutes)
        m_EfficientFrontierRuntimeSettings.EFProgressStoppingConditionEnabled = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION_ENABLED, Nothing, True)
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChange = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, 0.01)
        m_EfficientFrontierRuntimeSettings.EFProgressMaxChangeIsPercent = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, True)
        m_EfficientFrontierRuntimeSettings.EFProgressTrialCount = l_PS.ReadValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, 10000)
        'engine settings.
        l_PS = GetSettingsStore(m_Model.Context, AddInSettingsCategory.EngineDefaults)
        m_EngineSettings.GACrossoverRate = l_PS.ReadValue(SETTINGID_ENGINE_SETTINGS_GA_CROSSOVER_RATE, Nothing, 0.5)
        m_EngineSettings.GAMutationRate = l_PS.ReadValue(SETTINGID_ENGINE_SETTINGS_GA_MUTATION_RATE, Nothing, 0.1)
        m_EngineSettings.GAPopulationSize = l_PS.ReadValue(SETTINGID_ENGINE_SETTINGS_GA_POPULATION_SIZE, Nothing, 50)
        m_EngineSettings.OptimizationEngine = l_PS.ReadEnum(Of OptimizerEngine)(SETTINGID_ENGINE_SETTINGS_OPTIMIZATION_ENGINE, Nothing, OptimizerEngine.Automatic)
        ' A stored seed of -1 means the seed is automatic, and a missing key also reads as -1,
        ' so a user with no saved seed gets an automatic seed.
        m_EngineSettings.RandomNumberSeedIsAuto = (l_PS.ReadValue(SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED, Nothing, -1) = -1)
        If (m_EngineSettings.RandomNumberSeedIsAuto) Then
            ' An automatic seed still gets the value 1, the same as the factory defaults, so
            ' switching auto off starts from a known seed.
            m_EngineSettings.RandomNumberSeed = 1
        Else
            ' Only reached when a seed other than -1 is stored, so the fallback of 1 here
            ' applies only if the key disappears between the two reads.
            m_EngineSettings.RandomNumberSeed = l_PS.ReadValue(SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED, Nothing, 1)
        End If
        'view settings.
        l_PS = GetSettingsStore(m_Model.Context, AddInSettingsCategory.ViewDefaults)
        m_ViewSettings.MinimizeExcelAtStart = l_PS.ReadValue(SETTINGID_VIEW_SETTINGS_MINIMIZE_EXCEL_AT_START, Nothing, False)
        m_ViewSettings.ShowExcelRecalculations = l_PS.ReadEnum(Of OptimizerShowRecalculations)(SETTINGID_VIEW_SETTINGS_SHOW_EXCEL_RECALCULATIONS, Nothing, OptimizerShowRecalculations.ShowRecalcBest)
    End Sub

    ''' <summary>
    ''' Save settings value to user defaults
    ''' </summary>
    Friend Sub SaveAsUserDefaults()
        'runtime settings.
        Dim l_PS As Galvator.DT.Core.PersistenceStore = GetSettingsStore(m_Model.Context, AddInSettingsCategory.RuntimeDefaults)

        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION, Nothing, m_RuntimeSettings.TrialCountStoppingCondition)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_TRIAL_COUNT, Nothing, m_RuntimeSettings.TrialCount)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN, Nothing, m_RuntimeSettings.TimeSpan)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION, Nothing, m_RuntimeSettings.TimeSpanStoppingCondition)
        ' The enum is written as is and read back with ReadEnum in SetToDefaults_User.
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, m_RuntimeSettings.TimeSpanUnit)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION, Nothing, m_RuntimeSettings.ProgressStoppingCondition)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, m_RuntimeSettings.ProgressMaxChange)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, m_RuntimeSettings.ProgressMaxChangeIsPercent)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, m_RuntimeSettings.ProgressTrialCount)
        l_PS.WriteValue(SETTINGID_RUNTIME_SETTINGS_STOP_ON_ERRORS, Nothing, m_RuntimeSettings.StopOnErrors)

        'EF runtime defaults
        l_PS = GetSettingsStore(m_Model.Context, AddInSettingsCategory.EFRuntimeDefaults)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_STOPPING_CONDITION_ENABLED, Nothing, m_EfficientFrontierRuntimeSettings.EFTrialCountStoppingConditionEnabled)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TRIAL_COUNT_PER_CONSTRAINING_VALUE, Nothing, m_EfficientFrontierRuntimeSettings.EFTrialCountPerConstrainingValue)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_STOPPING_CONDITION_ENABLED, Nothing, m_EfficientFrontierRuntimeSettings.EFTimeSpanStoppingConditionEnabled)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN, Nothing, m_EfficientFrontierRuntimeSettings.EFTimeSpan)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_TIME_SPAN_UNIT, Nothing, m_EfficientFrontierRuntimeSettings.EFTimeSpanUnit)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_STOPPING_CONDITION_ENABLED, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressStoppingConditionEnabled)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressMaxChange)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_MAX_CHANGE_IS_PERCENT, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressMaxChangeIsPercent)
        l_PS.WriteValue(SETTINGID_EFRUNTIME_SETTINGS_PROGRESS_TRIAL_COUNT, Nothing, m_EfficientFrontierRuntimeSettings.EFProgressTrialCount)

        'engine settings.
        l_PS = GetSettingsStore(m_Model.Context, AddInSettingsCategory.EngineDefaults)
        l_PS.WriteValue(SETTINGID_ENGINE_SETTINGS_GA_CROSSOVER_RATE, Nothing, m_EngineSettings.GACrossoverRate)
        l_PS.WriteValue(SETTINGID_ENGINE_SETTINGS_GA_MUTATION_RATE, Nothing, m_EngineSettings.GAMutationRate)
        l_PS.WriteValue(SETTINGID_ENGINE_SETTINGS_GA_POPULATION_SIZE, Nothing, m_EngineSettings.GAPopulationSize)
        l_PS.WriteValue(SETTINGID_ENGINE_SETTINGS_OPTIMIZATION_ENGINE, Nothing, m_EngineSettings.OptimizationEngine)
        ' The -1 written for an automatic seed is the value that SetToDefaults_User checks
        ' for, so these two places must agree on the sentinel.
        If (m_EngineSettings.RandomNumberSeedIsAuto) Then
            l_PS.WriteValue(SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED, Nothing, -1)
        Else
            l_PS.WriteValue(SETTINGID_ENGINE_SETTINGS_RANDOM_NUMBER_SEED, Nothing, m_EngineSettings.RandomNumberSeed)
        End If
        'view settings.
        l_PS = GetSettingsStore(m_Model.Context, AddInSettingsCategory.ViewDefaults)
        l_PS.WriteValue(SETTINGID_VIEW_SETTINGS_MINIMIZE_EXCEL_AT_START, Nothing, m_ViewSettings.MinimizeExcelAtStart)
        l_PS.WriteValue(SETTINGID_VIEW_SETTINGS_SHOW_EXCEL_RECALCULATIONS, Nothing, m_ViewSettings.ShowExcelRecalculations)
    End Sub

    Private Function GetSettingsStore(p_Context As EvolverContext, p_AddInSettingsCategory As AddInSettingsCategory) As Galvator.DT.Core.PersistenceStore

        ' Each category enum value maps to a category name in the add-in settings. Reading and
        ' saving both look it up here, so they always use the same store for a category.
        Dim l_CategoryName As String = m_Model.Context.AddinSettings.SettingsCategories.Item(p_AddInSettingsCategory)(False)
        ' Every call returns a new store at the user storage location, so each category is
        ' read or written through its own instance.
        Return New Galvator.DT.Core.PersistenceStore(Galvator.DT.Core.PersistenceStore.StorageLocation.Registry, l_CategoryName)
    End Function

    ''' <summary>
    ''' Copies each settings group through its own CopyFrom. The model reference is not copied,
    ''' so these settings stay bound to their own model. A p_Settings of Nothing raises a
    ''' NullReferenceException on the first line.
    ''' </summary>
    Public Sub CopyFrom(p_Settings As OptOptimizationSettings)
        m_RuntimeSettings.CopyFrom(p_Settings.Runtime)
        m_EfficientFrontierRuntimeSettings.CopyFrom(p_Settings.EfficientFrontierRuntime)
        m_EngineSettings.CopyFrom(p_Settings.Engine)
        ' Macro settings are copied here even though the defaults methods leave them alone.
        m_MacroSettings.CopyFrom(p_Settings.Macro)
        m_ViewSettings.CopyFrom(p_Settings.ViewSettings)
    End Sub

#End Region

End Class
