Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula.Common
Imports Galvator.DT.XLUtil
Imports XL = Microsoft.Office.Interop.Excel

Partial Public Class OptHiddenSheet
    Private m_Parent As OptModelInWorkbook
    Private m_Context As RiskContext
    ''' "ro_HiddenInfo" seems cryptic, but matches RISKOptimizer_Old, and allows backward compatibility with RISKOptimizer_Old.
    ''' all RISKOptimizer_Old models have a hidden worksheet of this name to hold model defintition. So, our "current version" model must have
    ''' a hidden worksheet of this name so that RISKOptimizer_Old can recognize it as a legitimate RISKOptimizer model, and backward 
    ''' compatibility will be retained.
    Friend Const HIDDEN_SHEET_NAME As String = "ro_HiddenInfo"

    ' have to write things in the xls file to be able to keep them, so this marks this variable
    Private Const LEGACY_AUTO_SIM_STOPPING_TOLERANCE As Integer = 0

    ' -1 was code for Evolver Library to use "auto-knob".
    ' From a Genetic Engine perspective -1 means "auto-knob": mutation will occur with same frequency as natural selection (~50% probability).
    ' to allow this behaviour (in genetic engine), we translate it into double value of 0.00
    Private Const AUTO_MUTATION_EVLIB_CODE As Double = -1

    ' We write to the hidden sheet a "model required version" indicating the oldest version of the product 
    ' that should attempt to open this model.   It needs to keep older versions for degradation but exclude 
    ' very old RISKOptimizer_Old files that would load wrong or get confused by the new hidden sheet conventions.
    ' The version number we choose is the earliest version with the infrastructure to recognize the "better"
    ' hidden sheet signature.  It is the first release of RISKOptimizer where we aligned the RO signature with
    ' @RISK, so that all @RISK versions can gracefully degrade to Monitor.
    ' The choice of "6" for the required version corresponds with "RISK 6".
    Private Const MIN_FORWARD_COMPATIBLE_VERSION As Integer = 6
    ''' <summary>
    ''' These codes match the RISKOptimizer_S3100/S3101 resource names used in the constructor.
    ''' </summary>
    Private Const S3100_ErrorMessage_ForwardCompatibility As Integer = 3100
    Private Const S3101_Warning_ForwardCompatibility As Integer = 3101

    ' number of rows before first chromosome entry in hidden sheet.
    Private Const CHROMROWOFFSET As Short = 15
    'last column where there is chromosome data
    Private Const maxChromCol As Short = 30
    ' Last column where there is chromosome adjustable range data
    Private Const MAX_ADJUSTABLE_RANGE_COLUMN As Short = 20
    'last column where there is "hardcoded" constraint info, i.e. constraint data accompanying adjustable ranges.
    Private Const hardConstCol As Short = 50
    'last column where there is constraint info
    Private Const maxConstCol As Short = 150
    ' the hidden sheet has statistics about the initial state of the optimization 
    ' (not the best solutions found)  These are the columns for those statistics
    Private Const hsOutStatCol As Short = 16
    ''' Version.version GUI Number
    ''' 5.5.0   110
    ''' 5.5.5   111
    ''' 5.6.0   300
    ''' 6.0.0   400 <- Important threshold for v6 changes hidden sheet
    ''' 7.0.0   500
    ''' 7.6.0   501
    ''' 7.6.1   600
    Private Const VERSION_TO_WRITE_TO_KEEP_EV4_RO1_FROM_READING_MODEL As Integer = 4

    ''' <summary>
    ''' Row 15 is CHROMROWOFFSET, the header row directly above the first chromosome at row 16.
    ''' </summary>
    Private Const CHROMOSOME_HEADER_RANGE As String = "A15:K15"
    ''' <summary>
    ''' AX is column 50 and BU is column 73, the first and last constraint columns listed below.
    ''' </summary>
    Private Const CONSTRAINT_HEADER_RANGE As String = "AX15:BU15"

    Private Const EVOLVER_SETTINGS_COLOR_INDEX As Integer = 32768
    Private Const RISKOPT_SETTINGS_COLOR_INDEX As Integer = 65535
    Private Const UTILITY_CELLS_COLOR_INDEX As Integer = 9109643

    Private Const UTILITY_RO_FORMULA_TO_OPTIMIZE_CELL As String = "E1"

    Private Const UTILITY_FORMULA_COVERSION_CELL As String = "J2"
    Private Const UTILITY_NUMBER_FORMATTING_CELL As String = "J3"

    Private Const UTILITY_OUT_STATS_MEAN_CELL As String = "P2"
    Private Const UTILITY_OUT_STATS_STD_DEV_CELL As String = "P3"
    Private Const UTILITY_OUT_STATS_MIN_CELL As String = "P4"
    Private Const UTILITY_OUT_STATS_MAX_CELL As String = "P5"
    Private Const UTILITY_RISKOPT_TAG_CELL As String = "M1"
    Private Const UTILITY_NUM_CHROMOSOMES_CELL As String = "B14"
    ''' <summary>
    ''' The constructor's starting-row loop depends on B14 for the chromosome count. A wrong count
    ''' gives wrong starting rows for every later chromosome.
    ''' </summary>
    Private Const UTILITY_NUM_CONSTRAINTS_CELL As String = "AY14"  ' count of constraints with data atomized into the hidden sheet
    Private Const UTILITY_OLD_APP_VERSIONS_COMPATIBILITY_CELL As String = "J1" 'stores version string with previous important signature change major version string (3 or 5 for now)

    Private Const UTILITY_CREATION_VERSION_CELL As String = "S2"
    Private Const UTILITY_REQUIRED_VERSION_CELL As String = "S3"
    Private Const UTILITY_RECOMMENDED_VERSION_CELL As String = "S4"
    Private Const UTILITY_LAST_MODIFIED_BY_VERSION_CELL As String = "S5"
    Private Const UTILITY_GENETIC_ALGORITHM_DISCRETE_VARIABLE_WARNING_SHOWN As String = "S6"
    Private Const UTILITY_COLOR_OPTIMIZATION_CELLS_CALLED As String = "S7"

    ' To be able to retain warning "number of LH stratifications is greater than number of chromosomes"
    Private Const UTILITY_SOLVER_NUM_LH_STRATIFICATIONS As String = "V2"
    ' To be able to retain warning "The number of adjustable cells is greater than the initial population size"
    Private Const UTILITY_SOLVER_ADJUSTABLE_CELL_TOTAL As String = "V3"

    'Model Page
    'Goals
    Private Const MODEL_GOAL_CELL_TO_OPTIMIZE_CELL As String = "B1"
    Private Const MODEL_GOAL_GOAL_TYPE_CELL As String = "B2"
    Private Const MODEL_GOAL_TARGET_VALUE_CELL As String = "C2"
    Private Const MODEL_GOAL_STATISTIC_TO_OPTIMIZE_CELL As String = "C1"
    Private Const MODEL_GOAL_STATISTIC_PARAMETER_CELL As String = "D1"
    'Engines
    Private Const MODEL_ENGINE_OPTIMIZATION_ENGINE As String = "Y2"
    ''' <summary>
    ''' When Y3 or Y4 is empty, the model predates these cells. That triggers migration from the
    ''' legacy chromosome columns.
    ''' </summary>
    Private Const MODEL_ENGINE_GA_MUTATION_RATE As String = "Y3"
    Private Const MODEL_ENGINE_GA_CROSSOVER_RATE As String = "Y4"
    ''' <summary>
    ''' An empty Y5 causes the operators to be reset to default on load.
    ''' </summary>
    Private Const MODEL_ENGINE_GA_OPERATORS As String = "Y5"
    ' Runtime Settings
    ' 2021: this code is dead... taken out everywhere else but we need
    ' to keep writing it to the hidden sheet because RISKOptRunner still
    ' uses it. FWIW, we no longer have the simulation stopping setting
    ' on Model|Runtime now that any optimization with a MCSampling
    ' engine uses simulation (no simulation stopping concept anymore)
    Private Const MODEL_RUNTIME_SIM_PROJECTED_CONVERGENCE_V6 As String = "Y6"

    'Efficient Frontier start
    Private Const MODEL_ANALYSIS_TYPE As String = "AB2"
    ''' This is the single cell in the optimization worksheet that shows the currently active constaint cell.
    ''' Convert infix formula to CellAddresses, only one cell in this context, but there could be many cells
    Private Const UTILITY_EF_CELL_WITH_FORMULA_TO_CONSTRAIN As String = "AB3"
    ''' Constraint left and right values come from the original cells in AX:BU in optimizations worksheet that hold a constraint
    ''' and make it active (turn on checkbox) as opposed to a model config (*.ro1) that is constrained but not active
    ''' for Efficient Frontier we don't use these constraints but like @RISK Industrial we calculate our own
    ''' constraint values for each "frontier point" Infix values are transcribed to the hidden sheet as the "required"
    ''' minimum and maximum values produced by the EF(i)
    Private Const UTILITY_EF_CONSTRAINT_MINIMUM As String = "AB4"
    Private Const UTILITY_EF_CONSTRAINT_MAXIMUM As String = "AB5"
    ''' The formula that comes from the cells pointed to in Pop_EV_Model as built skeletonized constraint formula i.e. <$G$3 =$J3
    Private Const UTILITY_EF_FORMULA_FOR_DTOOLS As String = "AB6"

    ' Settings Column
    Private Const MODEL_SETTINGS_POP_SIZE_CELL As String = "B7"
    Private Const MODEL_SETTINGS_RANDOM_SEED_CELL As String = "H8"
    Private Const MODEL_SETTINGS_RANDOM_AUTO_CELL As String = "G8"
    Private Const MODEL_SETTINGS_RANDOM_SAME_CELL As String = "M4"
    Private Const MODEL_SETTINGS_SAMPLING_TYPE_CELL As String = "M5"
    ' Runtime Settings
    Private Const MODEL_RUNTIME_STOP_ON_ERRORS_CELL As String = "B10"
    Private Const MODEL_RUNTIME_TRIAL_ENABLED_CELL As String = "B3"
    Private Const MODEL_RUNTIME_TRIAL_COUNT_CELL As String = "C3"
    Private Const MODEL_RUNTIME_FORMULA_ENABLED_CELL As String = "B6"
    Private Const MODEL_RUNTIME_FORMULA_CELL As String = "C6"
    Private Const MODEL_RUNTIME_TIMESPAN_ENABLED_CELL As String = "B4"
    Private Const MODEL_RUNTIME_TIMESPAN_CELL As String = "C4"
    Private Const MODEL_RUNTIME_TIMESPAN_UNIT_CELL As String = "D4"
    Private Const MODEL_RUNTIME_PROGRESS_ENABLED_CELL As String = "B5"
    Private Const MODEL_RUNTIME_PROGRESS_TRIAL_COUNT_CELL As String = "C5"
    Private Const MODEL_RUNTIME_PROGRESS_MAX_CHANGE_CELL As String = "D5"
    Private Const MODEL_RUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL As String = "E5"
    ' keep obsolete 
    Private Const MODEL_RUNTIME_SIM_MODE_CELL As String = "M3"
    Private Const MODEL_RUNTIME_SIM_NUM_ITERATIONS_CELL As String = "M2"
    Private Const MODEL_RUNTIME_SIM_TOLERANCE_CELL As String = "N3"
    ' MultiCPU
    Private Const MODEL_RUNTIME_MULTI_CPU_MODE As String = "AH2"
    Private Const MODEL_RUNTIME_MULTI_CPU_COUNT As String = "AH3"


    Private Const MODEL_EFRUNTIME_TRIAL_ENABLED_CELL As String = "AE2"
    Private Const MODEL_EFRUNTIME_TRIAL_COUNT_CELL As String = "AE3"
    Private Const MODEL_EFRUNTIME_TIMESPAN_ENABLED_CELL As String = "AE4"
    Private Const MODEL_EFRUNTIME_TIMESPAN_CELL As String = "AE5"
    Private Const MODEL_EFRUNTIME_TIMESPAN_UNIT_CELL As String = "AE6"
    Private Const MODEL_EFRUNTIME_PROGRESS_ENABLED_CELL As String = "AE7"
    Private Const MODEL_EFRUNTIME_PROGRESS_TRIAL_COUNT_CELL As String = "AE8"
    Private Const MODEL_EFRUNTIME_PROGRESS_MAX_CHANGE_CELL As String = "AE9"
    Private Const MODEL_EFRUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL As String = "AE10"
    'Efficient Frontier end


    ' View Page
    Private Const MODEL_VIEW_KEEP_LOG_CELL As String = "B11"
    Private Const MODEL_VIEW_MINIMIZE_EXCEL_CELL As String = "G9"
    Private Const GRAPH_PROGRESS_EV4_RO1_CELL As String = "B12"
    Private Const MODEL_VIEW_SHOW_RECALCS_CELL As String = "G12"

    Private Const UPDATE_DISPLAY_EV4_RO1_CELL As String = "B9"

    ' Macros
    Private Const MODEL_MACRO_START_ENABLED_CELL As String = "G2"
    Private Const MODEL_MACRO_START_CELL As String = "H2"

    Private Const MODEL_MACRO_BEFORE_RECALC_ENABLED_CELL As String = "G3"
    Private Const MODEL_MACRO_BEFORE_RECALC_CELL As String = "H3"

    Private Const MODEL_MACRO_AFTER_RECALC_ENABLED_CELL As String = "G4"
    Private Const MODEL_MACRO_AFTER_RECALC_CELL As String = "H4"

    Private Const MODEL_MACRO_AFTER_STORAGE_ENABLED_CELL As String = "G5"
    Private Const MODEL_MACRO_AFTER_STORAGE_CELL As String = "H5"

    Private Const MODEL_MACRO_FINISH_ENABLED_CELL As String = "G6"
    Private Const MODEL_MACRO_FINISH_CELL As String = "H6"

    Private Const MODEL_MACRO_BEFORE_SIM_ENABLED_CELL As String = "M6"
    Private Const MODEL_MACRO_BEFORE_SIM_CELL As String = "N6"

    Private Const MODEL_MACRO_AFTER_SIM_ENABLED_CELL As String = "M7"
    Private Const MODEL_MACRO_AFTER_SIM_CELL As String = "N7"
    ''' <summary>
    '''  Chromosome columns here.
    ''' </summary>
    Private Const CHR_SOLVING_METHOD_AND_OPERATOR_COLUMN As Integer = 1
    ''' <summary>
    ''' This column is still read on load to migrate the mutation rate from older models. A value of
    ''' -1 here means auto.
    ''' </summary>
    Private Const CHR_MUTATION_RATE_LEGACY_COLUMN As Integer = 2 ' no longer needed, was legacy for Galvator Evolver
    ''' <summary>
    ''' This column is still read on load to migrate the crossover rate from older models.
    ''' </summary>
    Private Const CHR_CROSSOVER_RATE_LEGACY_COLUMN As Integer = 3  ' no longer needed, was legacy for Galvator Evolver
    Private Const CHR_DESCRIPTION_COLUMN As Integer = 4
    Private Const CHR_TIME_BLOCK_ALL_GROUPS_PRESENT_COLUMN As Integer = 5 ' no longer needed, experimental legacy
    Private Const CHR_CONSTRAINT_RANGE_COLUMN As Integer = 6
    Private Const CHR_NUM_ADJ_RANGES_COLUMN As Integer = 7
    Private Const ADJ_RANGE_COLUMN As Integer = 8
    Private Const ADJ_RANGE_MIN_COLUMN As Integer = 9
    Private Const ADJ_RANGE_MAX_COLUMN As Integer = 10
    Private Const ADJ_RANGE_FLAGS_COLUMN As Integer = 11
    Private Const ADJ_RANGE_DISCRETE_STEP_SIZE_COLUMN As Integer = 12
    Private Const ADJ_RANGE_IS_DISABLED_COLUMN As Integer = 13

    ' Constraint columns here.
    Private Const CONSTRAINT_TYPE_COLUMN As Integer = 50
    Private Const CONSTRAINT_ENTRY_MODE_COLUMN As Integer = 51
    Private Const CONSTRAINT_FORMULA_COLUMN As Integer = 52
    Private Const CONSTRAINT_DESCRIPTION_COLUMN As Integer = 53
    Private Const CONSTRAINT_LEFT_VAL_OR_RANGE_COLUMN As Integer = 54
    Private Const CONSTRAINT_LEFT_OPER_COLUMN As Integer = 55
    Private Const CONSTRAINT_CONSTRAINED_CELLS_COLUMN As Integer = 56
    Private Const CONSTRAINT_RIGHT_OPER_COLUMN As Integer = 57
    Private Const CONSTRAINT_RIGHT_VAL_OR_RANGE_COLUMN As Integer = 58
    Private Const CONSTRAINT_PENALTY_FUNCTION_COLUMN As Integer = 59    ' OBSOLETE 9/14/07
    Private Const CONSTRAINT_RO_EVAL_TIME_COLUMN As Integer = 60    ' OBSOLETE 9/14/07
    Private Const CONSTRAINT_RO_STATISTIC_COLUMN As Integer = 61    ' OBSOLETE 9/17/07
    Private Const CONSTRAINT_RO_STATISTIC_PARAMETER_COLUMN As Integer = 62    ' OBSOLETE 9/17/07
    Private Const CONSTRAINT_PRECISION_COLUMN As Integer = 63    ' OBSOLETE 9/17/07
    Private Const CONSTRAINT_RO_EVAL_TIME_IS_AUTO_COLUMN As Integer = 64    ' OBSOLETE 9/17/07
    Private Const CONSTRAINT_IS_DISABLED_COLUMN As Integer = 65
    Private Const CONSTRAINT_USE_FOR_EFFICIENT_FRONTIER_COLUMN As Integer = 66
    Private Const CONSTRAINT_EF_SETTINGS_HAVE_BEEN_DEFINED As Integer = 67
    Private Const CONSTRAINT_EF_LOCATION_OF_CONSTRAINING_VALUES_COLUMN As Integer = 68
    Private Const CONSTRAINT_EF_MINIMUM_CONSTRAINING_VALUE_COLUMN As Integer = 69
    Private Const CONSTRAINT_EF_MAXIMUM_CONSTRAINING_VALUE_COLUMN As Integer = 70
    Private Const CONSTRAINT_EF_NUMBER_OF_CONSTRAINING_VALUES_BETWEEN_MIN_AND_MAX_COLUMN As Integer = 71
    Private Const CONSTRAINT_EF_RANGE_WITH_CONSTRAINING_VALUES_COLUMN As Integer = 72
    Private Const CONSTRAINT_EF_NUMBER_OF_CONSTRAINING_VALUES_LISTED_COLUMN As Short = 73

    ' also we need "atomic constraint formulas" each constraint may in turn have components
    ' e.g. E1 < (AO4 + AO5 + AO6), this formula has three components.
    Private Const ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW As Integer = 15
    ''' <summary>
    ''' Atomic constraint formulas start at row 15, column 201, which is to the right of maxConstCol
    ''' (150).
    ''' </summary>
    Private Const ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN As Integer = 201

    ''' <summary>
    ''' Column 101 lies between the end of the constraint columns (73) and maxConstCol, so lists
    ''' written here cannot overlap constraint data.
    ''' </summary>
    Private Const EF_CONSTRAINING_VALUE_LIST_BASE_COLUMN As Integer = 101


    ' locations where each chromosome starts on the HS, inits after data is filled in GetSettingsFromExcelWorksheet
    ' to be used by private methods
    Private m_ChromosomeStartingRows() As Integer

    Private m_ExcelWorksheet As XL.Worksheet


#Region "Constructor / Destructor"


    ''' <summary>
    ''' Opens an existing hidden sheet. The version checks run before anything is written, so a
    ''' model refused for needing a newer product is left untouched. After that, the order is:
    ''' formatting, filling in missing defaults, the required-version stamp, and finally the
    ''' last-modified stamp.
    ''' </summary>
    Public Sub New(ByVal p_Parent As OptModelInWorkbook, ByVal ws As XL.Worksheet)
        If ws Is Nothing Then
            Throw New ArgumentNullException("ws")
        End If

        ' Make sure this is the right kind of worksheet.
        If StrComp(ws.Name, OptHiddenSheet.HIDDEN_SHEET_NAME, CompareMethod.Text) <> 0 Then
            ' The name comparison uses CompareMethod.Text, so a sheet that differs only by letter
            ' case is accepted.
            Throw New InvalidOperationException("Worksheet " & ws.Name &
                                                " is not a valid hidden data sheet name.")
        End If

        m_Parent = p_Parent
        m_Context = p_Parent.Context

        ' Here, we assume that this is an existing
        ' hidden data worksheet. We do not change any of the
        ' existing property values except for running any
        ' conversions on bad property values to make them
        ' compatible with the current version.
        m_ExcelWorksheet = ws
        ' The workbook is used only for its name in the two messages below.
        Dim wb As XL.Workbook = ws.Parent

        ' A negative result means the running product is older than the model requires. The model
        ' is refused outright.
        If m_Context.Version.CompareTo(Me.ModelRequiredVersion) < 0 Then
            Throw New PalDisplayableException(m_Context.ResourceString(
                LocalizedStringCategory.Optimization,
                "RISKOptimizer_S3100_ErrorMessage_ForwardCompatibility",
                wb.Name, Nothing, Nothing, Nothing))
        End If

        ' The running product can open the model but is older than recommended. The user is warned
        ' and loading continues.
        If m_Context.Version.CompareTo(Me.ModelRecommendedVersion) < 0 Then
            m_Context.DisplayAppMessage(m_Context.ResourceString(
                LocalizedStringCategory.Optimization,
                "RISKOptimizer_S3101_Warning_ForwardCompatibility",
                wb.Name, Nothing, Nothing, Nothing), False, Nothing)
        End If

        ' to reduce excel interaction, retrieve starting points only once after sheet is loaded
        If Me.Chromosomes_Count > 0 Then
            ' create room for starting rows
            ReDim Preserve Me.m_ChromosomeStartingRows(Me.Chromosomes_Count - 1)
            ' The first chromosome (if it exists) will always be located at row index 16
            m_ChromosomeStartingRows(0) = 16
            ' iterate for rest of chromosomes (two or larger).
            For i As Integer = 2 To Me.Chromosomes_Count
                ' the next one is the previous + number of rows of previous
                m_ChromosomeStartingRows(i - 1) = m_ChromosomeStartingRows(i - 2) + Me.Chromosomes_NumWorksheetRows(i - 1)
            Next
        End If


        ' Don't change existing defaults with a current version when unpersisting an existing model.
        If Me.ModelLastModifiedByVersion Is Nothing OrElse (Me.ModelLastModifiedByVersion.CompareTo(m_Context.Version) < 0) Then
            ' Formatting is applied only when the model was never stamped or was last saved by an
            ' older version. A model last saved by this or a newer version keeps its formatting.
            ApplyFormattingToSheet()
        End If

        'Corrects missing info in the hidden sheet
        WriteDefaults_NewOnesInVersion5()
        'Needed to be able to work with legacy Genetic parameters: GA Crossover rate, GA Mutation rate, GA Operators
        HandleVersion6SettingsWithExistingHiddenSheet()
        ' This, and every WriteDefaults_ and SetXxxIfMissing helper below, writes only into empty
        ' cells. Running them on every load therefore leaves settings the user already has.
        WriteDefaults_EfficientFrontier()

        WriteDefaults_MultiCPU()

        KeepOlderVersionsFromTouchingModel(New ProductVersion(MIN_FORWARD_COMPATIBLE_VERSION, 0, 0, 0, ""))

        ' The flag starts False. Only an exact version match leaves it False.
        Dim flagChangedModelVersion As Boolean

        'flagChangedModelVersion is to verify modification to the hidden sheet
        'if the file is being opened with last version,
        'then the hidden sheet shouldn't be modified
        If (Me.ModelLastModifiedByVersion Is Nothing) Then
            flagChangedModelVersion = True
        ElseIf (Me.ModelLastModifiedByVersion.CompareTo(m_Context.Version) < 0) Then
            flagChangedModelVersion = True
        ElseIf (Me.ModelLastModifiedByVersion.CompareTo(m_Context.Version) > 0) Then
            ' A model last saved by a newer version is also restamped with the current, older
            ' version.
            flagChangedModelVersion = True
        End If

        If flagChangedModelVersion Then
            ' Since we have adjusted things for the current version, 
            ' remember that this is the last version to change hidden sheet info.
            Me.ModelLastModifiedByVersion = m_Context.Version
        End If


    End Sub

    ''' <summary>
    ''' Creates a new hidden sheet with defaults. This throws if the workbook already holds one,
    ''' rather than overwriting it.
    ''' </summary>
    Public Sub New(ByVal p_Parent As OptModelInWorkbook, ByVal ParentWorkbook As XL.Workbook)
        If ParentWorkbook Is Nothing Then
            Throw New ArgumentNullException("ParentWorkbook")
        End If

        If XLWorksheet.Exists(ParentWorkbook, OptHiddenSheet.HIDDEN_SHEET_NAME) Then
            Throw New PalException("Hidden sheet already exists.")
        End If

        ' Any failure deletes the partly built sheet. If it were left behind, a retry would stop
        ' at the Exists check above.
        Try
            m_Parent = p_Parent
            m_Context = p_Parent.Context

            ' Create an actual hidden sheet and add all the default data into it.
            m_ExcelWorksheet = (CType(ParentWorkbook.Worksheets.Add,
                                       XL.Worksheet))
            m_ExcelWorksheet.Name = OptHiddenSheet.HIDDEN_SHEET_NAME
            ' xlSheetHidden still lets the user unhide the sheet from Excel.
            m_ExcelWorksheet.Visible = XL.XlSheetVisibility.xlSheetHidden

            ' Create the data and formatting for this new model.
            ApplyFormattingToSheet()
            ' Defaults are written before the counts. The counts must start at zero so the
            ' starting-row logic in the other constructor sees no chromosomes.
            WriteDefaults()

            ' currently the settings MUST start out with zero chromosomes and constraints.
            m_ExcelWorksheet(UTILITY_NUM_CHROMOSOMES_CELL).Value = 0
            m_ExcelWorksheet(UTILITY_NUM_CONSTRAINTS_CELL).Value = 0


            ' Since we have just added the defaults, 
            ' remember that this is the version that created these values.
            Me.ModelCreationVersion = m_Context.Version

            KeepOlderVersionsFromTouchingModel(New ProductVersion(MIN_FORWARD_COMPATIBLE_VERSION, 0, 0, 0, ""))

            '  This is the "minimum forward compatible version" - make that version our "recommended" version.
            ' Not an exact science. Our ideal is to be able to gracefully degrade to the minimum
            ' forward compatible version.
            Me.ModelRecommendedVersion = New ProductVersion(MIN_FORWARD_COMPATIBLE_VERSION, 0, 0, 0, "")

            ' Stamped last so that a model whose creation failed is never marked as modified.
            Me.ModelLastModifiedByVersion = m_Context.Version

        Catch ex As Exception
            If (m_ExcelWorksheet IsNot Nothing) Then XLWorksheet.DeleteSilently(m_ExcelWorksheet)

            Throw New PalException("Failure while creating worksheet to store optimization settings.")
        End Try
    End Sub

#End Region


#Region "Writing defaults into the hidden sheet"
    ''' <summary>
    ''' This method is used to initialize the default writing the hidden sheet from scratch
    ''' Use this method for the readonly properties of the hidden sheet to write the defaults
    ''' at once (call to SET methods)
    ''' </summary>
    Private Sub WriteDefaults()
        ' These values match the fallbacks used by the getters and the IfMissing helpers. Changing
        ' one without the other makes old and new models start differently.
        Me.Goal_GoalType = OptimizerGoalType.Maximize
        Me.Goal_TargetValue = 0



        Me.Goal_StatisticToOptimize = OptimizerStatistic.Mean
        ' Mean has just been written, so this always writes 0.5. A parameter of 0 is written only
        ' when the statistic is ForcePercentile.
        If (Me.Goal_StatisticToOptimize = OptimizerStatistic.ForcePercentile) Then
            Me.Goal_StatisticParameter = 0
        Else
            Me.Goal_StatisticParameter = 0.5
        End If

        Me.RuntimeSettings_FormulaStoppingCondition = False
        Me.RuntimeSettings_Formula = ""
        Me.RuntimeSettings_ProgressStoppingCondition = False
        Me.RuntimeSettings_ProgressMaxChange = 0.01
        Me.RuntimeSettings_ProgressMaxChangeIsPercent = True
        Me.RuntimeSettings_ProgressTrialCount = 100
        Me.RuntimeSettings_TimeSpanStoppingCondition = False
        Me.RuntimeSettings_TimeSpan = 5
        Me.RuntimeSettings_TimeSpanUnit = OptimizerTimeSpanUnit.Minutes

        Me.RuntimeSettings_TrialCountStoppingCondition = True
        Me.RuntimeSettings_TrialCount = 1000
        Me.RuntimeSettings_StopOnErrors = False


        ' This still goes to Y6 although nothing here reads it back. See the note on
        ' MODEL_RUNTIME_SIM_PROJECTED_CONVERGENCE_V6.
        Me.RuntimeSettings_SimulationsStopOnProjectedConvergence_V6 = True

        Me.Settings_PopulationSize = 50
        ' default value of the optimization engine
        Me.Engine_OptimizationEngine = OptimizerEngine.Automatic


        ' this block was copied from  OptHiddenSheethidden sheet property set/get defaults worksheet

        Me.Engine_GACrossoverRate = 0.5
        ' These are the same 0.5 and 0.1 used as fallbacks in SetCrossoverRateIfMissing and
        ' SetMutationRateIfMissing.
        Me.Engine_GAMutationRate = 0.1
        Engine_GAOperatorsSetToDefault()


        Me.MacroSettings_AfterStorageMacroEnabled = False
        Me.MacroSettings_FinishMacroEnabled = False
        Me.MacroSettings_StartMacroEnabled = False
        ' On a fresh sheet the guard cells are empty, so these always write their full defaults
        ' here.
        WriteDefaults_EfficientFrontier()
        WriteDefaults_MultiCPU()

    End Sub

    ''' <summary>
    ''' This method is used to initialize the default values in case the model is being open from a 5.X version
    ''' </summary>
    Private Sub WriteDefaults_NewOnesInVersion5()
        ' Only the time-span unit is back-filled for 5.x models. Other runtime cells are read as
        ' they are.
        If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_RUNTIME_TIMESPAN_UNIT_CELL)) Then
            Me.RuntimeSettings_TimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        End If
    End Sub


    ''' <summary>
    ''' This method is used to initialized settings that may be missing from the V5 version of the hidden sheet
    ''' </summary>
    Private Sub HandleVersion6SettingsWithExistingHiddenSheet()
        ' A failure in any step silently skips the steps after it. Engine, crossover, mutation,
        ' operators and replication run in that order.
        Try
            If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_ENGINE_OPTIMIZATION_ENGINE)) Then
                Me.Engine_OptimizationEngine = OptimizerEngine.Automatic
            End If
            SetCrossoverRateIfMissing()
            SetMutationRateIfMissing()
            SetGeneticOperatorsIfMissing()
            GAReplicateSharedSettingsForPreV6UsersIfDifferent()

        Catch
        End Try
    End Sub

#Region "Efficient Frontier"

    Private Sub WriteDefaults_EfficientFrontier()

        If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_ANALYSIS_TYPE)) Then
            Me.Model_AnalysisType = OptimizerAnalysisType.Standard
        End If

        ' AE2 alone guards all nine Efficient Frontier runtime settings. If AE2 is filled but
        ' another AE cell is blank, that cell stays blank.
        If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_EFRUNTIME_TRIAL_ENABLED_CELL)) Then
            Me.EFRuntimeSettings_TrialCountStoppingConditionEnabled = True
            Me.EFRuntimeSettings_TrialCountPerConstrainingValue = 250

            Me.EFRuntimeSettings_TimeSpanStoppingConditionEnabled = False
            Me.EFRuntimeSettings_TimeSpan = 15
            Me.EFRuntimeSettings_TimeSpanUnit = OptimizerTimeSpanUnit.Minutes

            Me.EFRuntimeSettings_ProgressStoppingConditionEnabled = False
            Me.EFRuntimeSettings_ProgressMaxChange = 0.01
            Me.EFRuntimeSettings_ProgressMaxChangeIsPercent = True
            Me.EFRuntimeSettings_ProgressTrialCount = 100

        End If

    End Sub

#End Region

#Region "MultiCPU"

    Private Sub WriteDefaults_MultiCPU()

        ' AH2 alone guards both the mode and the count.
        If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_RUNTIME_MULTI_CPU_MODE)) Then
            Me.RuntimeSettings_MultiCPUMode = OptimizerMultiCPUMode.Enabled
            Me.RuntimeSettings_MultiCPUCount = -1
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The rate is migrated from the legacy crossover column of the first chromosome (row 16). This
    ''' happens only when Y4 is empty.
    ''' </summary>
    Private Sub SetCrossoverRateIfMissing()
        Dim cr As Double

        cr = 0.5

        If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_ENGINE_GA_CROSSOVER_RATE)) Then
            Try
                If (Me.Chromosomes_Count > 0) Then
                    ' Row CHROMROWOFFSET + 1 = 16 is the first chromosome row, the same row the
                    ' constructor assigns to chromosome 1.
                    cr = XLRange.CellToDouble(Me.m_ExcelWorksheet, CHROMROWOFFSET + 1, CHR_CROSSOVER_RATE_LEGACY_COLUMN, Double.NaN)

                    ' Values from 0.01 to 1.0 are kept, so 0.8 stays 0.8. Anything outside that
                    ' range, such as 0.005 or 1.5, falls back to 0.5. With no chromosomes, the
                    ' value is 0.5.
                    If Double.IsNaN(cr) OrElse (cr < 0.01) OrElse (cr > 1.0) Then
                        cr = 0.5
                    End If

                End If
            Catch ex As Exception
                cr = 0.5
            End Try
            Me.Engine_GACrossoverRate = cr
        End If
    End Sub
    ''' <summary>
    ''' The rate is migrated from the legacy mutation column of the first chromosome. This happens
    ''' only when Y3 is empty.
    ''' </summary>
    Private Sub SetMutationRateIfMissing()
        Dim mr As Double
        mr = 0.1
        If XLRange.IsEmpty(m_ExcelWorksheet(MODEL_ENGINE_GA_MUTATION_RATE)) Then
            Try
                If (Me.Chromosomes_Count > 0) Then
                    mr = XLRange.CellToDouble(Me.m_ExcelWorksheet, CHROMROWOFFSET + 1, CHR_MUTATION_RATE_LEGACY_COLUMN, Double.NaN)
                    ' Values greater than 0 and up to 1 are kept. -1 (the auto code) is also kept.
                    ' Anything else becomes 0.1, so 0 becomes 0.1 and 1.5 becomes 0.1.
                    If Double.IsNaN(mr) Or (mr <= 0) Or (mr > 1) Then
                        'annoying code. To make the auto-mutation work, I return the value "-1" when the mutation rate is auto (both mutation and crossover)
                        'HOWEVER some of these models already have the value "0" in the excel sheet. 
                        ' We cannot always convert "0" to auto
                        ' we leave the mutation rate with "0" when the crossover rate!="auto" (that's the "safe" option)
                        If mr <> AUTO_MUTATION_EVLIB_CODE Then
                            mr = 0.1
                        End If
                    End If
                End If
            Catch ex As Exception
                mr = 0.1
            End Try
            Me.Engine_GAMutationRate = mr
        End If
    End Sub
    Private Sub SetGeneticOperatorsIfMissing()
        Try
            ' Operators are reset to default only when the stored string is null or empty. Errors
            ' leave the cell as it is.
            If String.IsNullOrEmpty(Engine_GAOperatorsString) _
            Then
                Me.Engine_GAOperatorsSetToDefault()
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region


#Region "Worksheet cell accessors -- Goal Info"
    ''' <summary>
    ''' A pointer to the goal cell on the optimizer worksheet.
    ''' </summary>
    Public Property Goal_CellToOptimize() As XL.Range
        Get
            ' B1 holds a formula whose text is parsed as a US-English reference relative to this
            ' sheet. Formula text is read rather than the value, so the target cell is not
            ' evaluated.
            Return XLRange.FromUSEnglishString(m_ExcelWorksheet(MODEL_GOAL_CELL_TO_OPTIMIZE_CELL).Formula.ToString(), Me.m_ExcelWorksheet)
        End Get

        Set(ByVal Value As XL.Range)
            ' The address is written as an external reference that includes workbook and sheet.
            ' This lets the formula on the hidden sheet point at the goal cell on another sheet.
            ' Value must not be Nothing.
            m_ExcelWorksheet(MODEL_GOAL_CELL_TO_OPTIMIZE_CELL).Formula = "=" & Value.Address(External:=True, ReferenceStyle:=XL.XlReferenceStyle.xlA1)
        End Set
    End Property

    Public Property Goal_GoalType() As OptimizerGoalType
        Get
            Try
                ' B2 holds the enum as an integer. If the cell reads as NaN, CInt raises
                ' OverflowException and the getter returns Maximize.
                Return CType(CInt(Galvator.DT.XLUtil.XLRange.CellToDouble(m_ExcelWorksheet(MODEL_GOAL_GOAL_TYPE_CELL), Double.NaN)), OptimizerGoalType)
            Catch ex As Exception
                Return OptimizerGoalType.Maximize
            End Try
        End Get
        Set(ByVal Value As OptimizerGoalType)
            m_ExcelWorksheet(MODEL_GOAL_GOAL_TYPE_CELL).Value = CInt(Value)
        End Set
    End Property

    Public Property Goal_TargetValue() As Double
        Get
            ' NaN is returned when C2 does not hold a number. Callers must test for it.
            Return Galvator.DT.XLUtil.XLRange.CellToDouble(m_ExcelWorksheet(MODEL_GOAL_TARGET_VALUE_CELL), Double.NaN)
        End Get
        Set(ByVal Value As Double)
            m_ExcelWorksheet(MODEL_GOAL_TARGET_VALUE_CELL).Value = Value
        End Set
    End Property

#End Region

    Public ReadOnly Property ExcelWorksheet() As XL.Worksheet
        Get
            Return m_ExcelWorksheet
        End Get
    End Property

End Class
