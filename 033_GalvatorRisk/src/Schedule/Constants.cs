using System;
using Galvator.Risk.Schedule.ASPOSE;

namespace Galvator.Risk.Schedule
{
    #region Enumerated Types
    /// <summary>
    /// These are const strings, so the text is copied into every place that uses them. Changing a
    /// value changes every name matched against it, while renaming a constant alone leaves the
    /// matched text as it was.
    /// </summary>
    internal static class Constants
    {
        #region Schedule Calculation Constants

        /// <summary>
        /// The input field names are "CalcInput" followed by an unpadded number from 1 to 16. Under
        /// ordinal string sorting "CalcInput10" comes before "CalcInput2", so put these in order by
        /// their number, not by their text.
        /// </summary>
        internal const string CALC_INPUT_FIELD1 = "CalcInput1";
        internal const string CALC_INPUT_FIELD2 = "CalcInput2";
        internal const string CALC_INPUT_FIELD3 = "CalcInput3";
        internal const string CALC_INPUT_FIELD4 = "CalcInput4";
        internal const string CALC_INPUT_FIELD5 = "CalcInput5";
        internal const string CALC_INPUT_FIELD6 = "CalcInput6";
        internal const string CALC_INPUT_FIELD7 = "CalcInput7";
        internal const string CALC_INPUT_FIELD8 = "CalcInput8";
        internal const string CALC_INPUT_FIELD9 = "CalcInput9";

        internal const string CALC_INPUT_FIELD10 = "CalcInput10";
        internal const string CALC_INPUT_FIELD11 = "CalcInput11";
        internal const string CALC_INPUT_FIELD12 = "CalcInput12";
        internal const string CALC_INPUT_FIELD13 = "CalcInput13";
        internal const string CALC_INPUT_FIELD14 = "CalcInput14";
        internal const string CALC_INPUT_FIELD15 = "CalcInput15";
        internal const string CALC_INPUT_FIELD16 = "CalcInput16";

        /// <summary>
        /// The output names follow the same unpadded 1 to 16 pattern as the inputs, so the same
        /// ordering rule applies.
        /// </summary>
        internal const string CALC_OUTPUT_FIELD1 = "CalcOutput1";
        internal const string CALC_OUTPUT_FIELD2 = "CalcOutput2";
        internal const string CALC_OUTPUT_FIELD3 = "CalcOutput3";
        internal const string CALC_OUTPUT_FIELD4 = "CalcOutput4";
        internal const string CALC_OUTPUT_FIELD5 = "CalcOutput5";
        internal const string CALC_OUTPUT_FIELD6 = "CalcOutput6";
        internal const string CALC_OUTPUT_FIELD7 = "CalcOutput7";
        internal const string CALC_OUTPUT_FIELD8 = "CalcOutput8";
        internal const string CALC_OUTPUT_FIELD9 = "CalcOutput9";

        internal const string CALC_OUTPUT_FIELD10 = "CalcOutput10";
        internal const string CALC_OUTPUT_FIELD11 = "CalcOutput11";
        internal const string CALC_OUTPUT_FIELD12 = "CalcOutput12";
        internal const string CALC_OUTPUT_FIELD13 = "CalcOutput13";
        internal const string CALC_OUTPUT_FIELD14 = "CalcOutput14";
        internal const string CALC_OUTPUT_FIELD15 = "CalcOutput15";
        internal const string CALC_OUTPUT_FIELD16 = "CalcOutput16";

        #endregion

        #region Schedule Data Constants
        /// <summary>
        /// Excel limits worksheet names to 31 characters and does not allow characters such as / \
        /// ? * [ ] and :, so any change to these names must keep within those rules.
        /// </summary>
        internal const string ORIGINAL_TASK_SHEET = "Task_Original";
        internal const string ORIGINAL_RESOURCE_SHEET = "Resource_Original";
        internal const string MODEL_TASK_SHEET = "Task_Model";
        internal const string MODEL_RESOURCE_SHEET = "Resource_Model";
        #endregion

        /// <summary>
        /// Default string equality is case-sensitive, so "duration" would not match
        /// CALCULATION_KEY_DURATION; keep the casing of these keys exactly as written.
        /// </summary>
        internal const string CALCULATION_KEY_DURATION = "Duration";
        internal const string CALCULATION_KEY_STARTDATE = "StartDate";
        internal const string CALCULATION_KEY_FINISHDATE = "FinishDate";
        internal const string CALCULATION_KEY_COST = "Cost";
        internal const string CALCULATION_KEY_COSTPERUSE = "CostPerUse";
        internal const string CALCULATION_KEY_STDRATE = "StdRate";
        internal const string CALCULATION_KEY_OVTRATE = "OvtRate";
    }

    /// <summary>
    /// Identifies the constraint type to be applied to a ScheduleTask object
    /// </summary>
    public enum ConstraintType
    {
        /// <summary>
        /// The constraint type has not been specified
        /// </summary>
        Undefined = -1,

        /// <summary>
        /// As soon as possible
        /// </summary>
        AsSoonAsPossible,

        /// <summary>
        /// As late as possible
        /// </summary>
        AsLateAsPossible,

        /// <summary>
        /// Must start on
        /// </summary>
        MustStartOn,

        /// <summary>
        /// Must finish on
        /// </summary>
        MustFinishOn,

        /// <summary>
        /// Start no earlier than
        /// </summary>
        StartNoEarlierThan,

        /// <summary>
        /// Start no later than
        /// </summary>
        StartNoLaterThan,

        /// <summary>
        /// Finish no earlier than
        /// </summary>
        FinishNoEarlierThan,

        /// <summary>
        /// Finish no later than
        /// </summary>
        FinishNoLaterThan,
    }

    /// <summary>
    /// Identifies the Earned Value Method to be applied to a 
    /// ScheduleTask object
    /// </summary>
    public enum EarnedValueMethodType
    {
        /// <summary>
        /// The earned value method has not been specified
        /// </summary>
        Undefined = -1,

        /// <summary>
        /// All of the project cost to be accrued based on
        /// the completion of a task
        /// </summary>
        PercentComplete = 0,

        /// <summary>
        /// All of the project cost to be accrued based on
        /// the physical completion of a task
        /// </summary>
        PhysicalPercentComplete = 1
    };

    /// <summary>
    /// Identifies the fixed cost accural method to be applied 
    /// to a ScheduleTask object
    /// </summary>
    public enum FixedCostAccrualType
    {
        /// <summary>
        /// The cost accural has not been specified
        /// </summary>
        Undefined = -1,

        /// <summary>
        /// The cost of the task will be accrued when the task starts
        /// </summary>
        Start = 0,

        /// <summary>
        /// The cost of the task will be accrued prorated based on time
        /// </summary>
        Prorated = 1,

        /// <summary>
        /// The cost of the task will be accrued when the task ends
        /// </summary>
        End = 2,

        /// <summary>
        /// Identifies an invalid cost accural method being
        /// applied to the ScheduleTask object
        /// </summary>
        Invalid = 3
    };

    /// <summary>
    /// Identifies the gantt chart execution state
    /// </summary>
    public enum GanttChartState
    {
        /// <summary>
        /// The original dates of a non-risk calculated schedule
        /// </summary>
        StandardOriginal = 0,

        /// <summary>
        /// The calculated dates after a simulation iteration of a non-risk schedule
        /// </summary>
        StandardIteration,

        /// <summary>
        /// The original dates of a risk calculated schedule
        /// </summary>
        ProbabilisticOriginal,

        /// <summary>
        /// The calculated dates after a simulation iteration of a simulation risk schedule
        /// </summary>
        ProbabilisticIteration
    };

    /// <summary>
    /// Identifies the gantt chart calculation mode
    /// </summary>
    public enum GanttChartMode
    {
        /// <summary>
        /// Standard is 0, so a field of this type that is never assigned reads as Standard.
        /// </summary>
        Standard = 0,
        Probabilistic = 1
    };

    /// <summary>
    /// Identifies the gantt chart mid point type
    /// </summary>
    public enum GanttChartMidPoint
    {
        /// <summary>
        /// Mean is 0, so it is the mid point of any unassigned field of this type.
        /// </summary>
        Mean = 0,
        Median = 1,
    };

    /// <summary>
    /// Identifies the schedule audit issue type
    /// </summary>
    [Flags]
    public enum AuditIssueType
    {
        /// <summary>
        /// A start to finish link exists
        /// </summary>
        StartToFinish = 1,

        /// <summary>
        /// A negative link lag exist in the project
        /// </summary>
        NegativeLags = 2,

        /// <summary>
        /// A positive link lag exist in the project
        /// </summary>
        PositiveLags = 4,

        /// <summary>
        /// A task has no predecessor
        /// </summary>
        NoPredecessor = 8,

        /// <summary>
        /// A task has no successor
        /// </summary>
        NoSuccessor = 16,

        /// <summary>
        /// A task has a Start No Earlier Than Constraint
        /// </summary>
        StartNoEarlierThan = 32,

        /// <summary>
        /// A task has a Must Start On Constraint
        /// </summary>
        MustStartOn = 64,

        /// <summary>
        /// A task has a Start No Later Than Constraint
        /// </summary>
        StartNoLaterThan = 128,

        /// <summary>
        /// A task has a Finish No Earlier Than Constraint
        /// </summary>
        FinishNoEarlierThan = 256,

        /// <summary>
        /// A task has a Finish No Later Than Constraint
        /// </summary>
        FinishNoLaterThan = 512,

        /// <summary>
        /// A task has a Must Finish On Constraint
        /// </summary>
        MustFinishOn = 1024,

        /// <summary>
        /// A task is out of sequence
        /// </summary>
        OutOfSequence = 2048,

        /// <summary>
        /// An In-Progress task has a non flat remaining loading profile
        /// </summary>
        InProgressNonFlat = 4096,

        /// <summary>
        /// The schedule contains sub-project tasks
        /// </summary>
        ContainsSubProject = 8192,

        /// <summary>
        /// The schedule contains manually scheduled tasks
        /// </summary>
        ContainsManualTask = 16384,

        // Further findings the SRA layer (018) names in its audit dialog and settings.
        LinkBetweenSummaryTasks = 1 << 15,
        NoPredecessorSummaryTask = 1 << 16,
        NoSuccessorSummaryTask = 1 << 17,
        NoSummaryTaskTasks = 1 << 18,
        MilestoneTaskWithDuration = 1 << 19,
        DateNotAMilestone = 1 << 20,
        OutMostMilestone = 1 << 21,
        FinishWorkBeforeDataDate = 1 << 22,
        ActualCostNotFinishEndDataDateTasks = 1 << 23,
        TaskResourceFactorCompleted = 1 << 24,
        TaskResourceFactorCost = 1 << 25,
        TaskResourceFactorPlanned = 1 << 26,
        UnusedHammocks = 1 << 27
    }

    /// <summary>
    /// Identifies the calculation mode of a schedule
    /// </summary>
    public enum CalculationMode
    {
        /// <summary>
        /// The schedule automatically calculates when a change is made
        /// </summary>
        Automatic = 0,

        /// <summary>
        /// The schedule is in manual calculation mode
        /// </summary>
        Manual = 1,

        /// <summary>
        /// The schedule does not calculate
        /// </summary>
        None = 2
    }

    /// <summary>
    /// The calendar date calculation type (start/ finish)
    /// </summary>
    internal enum CalendarDateCalcType
    {
        /// <summary>
        /// Start is 0 and Finish is 1 implicitly, so a default value of this type means Start.
        /// </summary>
        Start,
        Finish
    }

    /// <summary>
    /// Schedule calculation engine type
    /// </summary>
    public enum CalculationEngine
    {
        /// <summary>
        /// The standard calc engine is to be used
        /// </summary>
        Standard,

        /// <summary>
        /// The hybrid calc engine is to be used
        /// </summary>
        Hybrid
    }

    /// <summary>
    /// The data collection type
    /// </summary>
    internal enum CollectionType
    {
        /// <summary>
        /// The values are implicit: Predecessor 0, Successor 1, Child 2. Reordering the members
        /// renumbers them.
        /// </summary>
        Predecessor,
        Successor,
        Child
    }

    /// <summary>
    /// Identifies the calculation type for all tasks or resources
    /// </summary>
    public enum CalculationType
    {
        /// <summary>
        /// Field contains no data
        /// </summary>
        None,

        /// <summary>
        /// Field is an input field
        /// </summary>
        Input,

        /// <summary>
        /// Field is an output field
        /// </summary>
        Output,

        // The kinds of column the SRA layer (018) names: which sheet range of a column is meant.
        ImportExceptOutput, Simulated, Planned, Deterministic, XLFormula,
        OriginalFile, ScheduleResults, Statistics, Values, XlCalculationNone
    }

    /// <summary>
    /// No member has an explicit value, so each value is its position. Task fields run from
    /// TaskUniqueID (0) to TaskProjectId (66), task custom fields from TaskCost1 (67) to TaskText30
    /// (186), and resource fields from ResourceUniqueID (187) to ResourceCode (200). Inserting or
    /// reordering a member shifts every value after it, which changes any number that has been
    /// stored or cast from this enum.
    /// </summary>
    public enum ColumnNames
    {
        TaskUniqueID,
        TaskID,
        Index,
        OutlineLevel,
        TaskMode,
        TaskName,
        Duration,
        DurationOriginal,
        StartDate,
        StartDateOriginal,
        FinishDate,
        FinishDateOriginal,
        Predecessors,
        ResourceNames,
        Cost,
        CriticalPath,
        TaskDelay,
        TaskAdditionalCost,
        EarlyFinish,
        LateFinish,
        EarlyStart,
        LateStart,
        ActualDuration,
        IsActive,
        ActualCost,
        ActualFinish,
        ActualStart,
        ActualWork,
        Work,
        FixedCost,
        ConstraintDate,
        ConstraintType,
        Created,
        CV,
        IsExternal,
        IgnoreResourceCalendar,
        LevelAssignments,
        LevelingCanSplit,
        IsMilestone,
        OutlineNumber,
        IsOverallocated,
        PercentWorkComplete,
        PhysicalPercentComplete,
        CriticalIndex,
        Priority,
        IsRecurring,
        RemainingCost,
        PredecessorUids,
        SuccessorUids,
        Successors,
        TaskType,
        Guid,
        TaskCalendar,
        IsSummary,
        IsSubprojectReadOnly,
        IsRollup,
        EarnedValueMethod,
        FixedCostAccrual,
        FreeSlack,
        TotalSlack,
        RegularWork,
        RemainingDuration,
        RemainingWork,
        Resume,
        SummaryName,
        ActivityId,
        ProjectId,

        // Custom fields
        Cost1,
        Cost2,
        Cost3,
        Cost4,
        Cost5,
        Cost6,
        Cost7,
        Cost8,
        Cost9,
        Cost10,
        Date1,
        Date2,
        Date3,
        Date4,
        Date5,
        Date6,
        Date7,
        Date8,
        Date9,
        Date10,
        Duration1,
        Duration2,
        Duration3,
        Duration4,
        Duration5,
        Duration6,
        Duration7,
        Duration8,
        Duration9,
        Duration10,
        Finish1,
        Finish2,
        Finish3,
        Finish4,
        Finish5,
        Finish6,
        Finish7,
        Finish8,
        Finish9,
        Finish10,
        Flag1,
        Flag2,
        Flag3,
        Flag4,
        Flag5,
        Flag6,
        Flag7,
        Flag8,
        Flag9,
        Flag10,
        Flag11,
        Flag12,
        Flag13,
        Flag14,
        Flag15,
        Flag16,
        Flag17,
        Flag18,
        Flag19,
        Flag20,
        Number1,
        Number2,
        Number3,
        Number4,
        Number5,
        Number6,
        Number7,
        Number8,
        Number9,
        Number10,
        Number11,
        Number12,
        Number13,
        Number14,
        Number15,
        Number16,
        Number17,
        Number18,
        Number19,
        Number20,
        Start1,
        Start2,
        Start3,
        Start4,
        Start5,
        Start6,
        Start7,
        Start8,
        Start9,
        Start10,
        Text1,
        Text2,
        Text3,
        Text4,
        Text5,
        Text6,
        Text7,
        Text8,
        Text9,
        Text10,
        Text11,
        Text12,
        Text13,
        Text14,
        Text15,
        Text16,
        Text17,
        Text18,
        Text19,
        Text20,
        Text21,
        Text22,
        Text23,
        Text24,
        Text25,
        Text26,
        Text27,
        Text28,
        Text29,
        Text30,

        ResourceUniqueID,
        ResourceIndex,
        ResourceName,
        ResourceType,
        ResourceMaterialLabel,
        ResourceInitials,
        ResourceGroup,
        ResourceMaxUnits,
        ResourceStandardRate,
        ResourceOvertimeRate,
        ResourceCostPerUse,
        ResourceAccrueAt,
        ResourceCalendar,
        ResourceCode,

        /// <summary>
        /// Custom is 201, between the resource fields and the project-level members
        /// ProjectCurrencySymbol (203) to ProjectShowSummaryTask (205).
        /// </summary>
        Custom,
        /// <summary>
        /// TaskPercentComplete (202) sits after the resource block rather than with the other task
        /// fields, so a test that classifies members by numeric range has to handle it on its own.
        /// </summary>
        PercentComplete,
        ProjectCurrencySymbol,
        ProjectDurationFormat,
        ProjectShowSummaryTask,
        // Further columns the SRA layer (018) names: model, template, statistics, sensitivity and report columns.
        ACWP, ActDur, Active, Active1, ActivityID, ActualBackloggedDuration, ActualBackloggedWork, ActualDurationEstimate,
        ActualDurationEstimateFormula, ActualEarlyFinish, ActualEarlyStart, ActualScheduledCost, ActualScheduledDuration, ActualSpentWork, ActualStartDate, ActualWorkEstimate,
        ActualWorkEstimateFormula, AcutalOvertimeCost, AddedCost, AdditionDependency, AdditionDependencyError, AdditionDependencyFormula, AdditionDependencyUsedVariable, AlternateDelays,
        AnchorDate, BacklogRegularWork, BackloggedCost, BackloggedDuration, BackloggedWork, BaselineCalendarCost, BaselineCalendarDuration, BaselineCost,
        BaselineDuration, BaselineEarlyFinish, BaselineEarlyStart, BidOutOfBoundsDependency, BidOutOfBoundsDependencyFormula, BidOutOfBoundsErrorMessage,
        BidOutOfBoundsErrorMessageUsedVariable, BidOutOfBoundsStatus, BidOutOfBoundsStatusUsedVariable, BidOutOfBoundsTranslatedLink, BidOutOfBoundsUsedVariable, BilateralDueDate, BilateralLate, BudgetedCostOfWorkPerformed,
        BudgetedCostOfWorkScheduled, CALC_DURATION_DAYS, CA_Enabled, CalculationIndex, CalendarUID, Column41, Column42,
        Column43, Column44, Column45, Column46, Column47, Column48, Column49, Column50,
        Column51, Column52, Column53, Complete, Constraint, Constraint_Type, Contact, Contour,
        Cost11, Cost12, Cost13, Cost14, Cost15, Cost16, CostQuality, CostVariance,
        CreatedBy, CreatedDate, CritOnCurrentPath, Critical, CriticalPathII, CriticalPathIndicator, CriticalProbability, Criticality,
        CriticalityIndex, CruciticalityIndex, CurrencySymbol, CustomTaskColumn, Custom_End_Date1, Custom_End_Date10, Custom_End_Date2,
        Custom_End_Date3, Custom_End_Date4, Custom_End_Date5, Custom_End_Date6, Custom_End_Date7, Custom_End_Date8, Custom_End_Date9, Custom_Number1,
        Custom_Number10, Custom_Number2, Custom_Number3, Custom_Number4, Custom_Number5, Custom_Number6, Custom_Number7, Custom_Number8,
        Custom_Number9, Custom_Start_Date1, Custom_Start_Date10, Custom_Start_Date2, Custom_Start_Date3, Custom_Start_Date4, Custom_Start_Date5, Custom_Start_Date6,
        Custom_Start_Date7, Custom_Start_Date8, Custom_Start_Date9, Custom_Start_Finish1, Custom_Start_Finish10, Custom_Start_Finish2, Custom_Start_Finish3, Custom_Start_Finish4,
        Custom_Start_Finish5, Custom_Start_Finish6, Custom_Start_Finish7, Custom_Start_Finish8, Custom_Start_Finish9, Deadline, DeadlineDate, DeadlineType,
        Default, DelayedStart, Description, DivisionDependency, DivisionDependencyError, DivisionDependencyFormula, DivisionDependencyUsedVariable,
        DurationActual, DurationActualUnits, DurationEstimate, DurationEstimate1, DurationEstimate10, DurationEstimate2, DurationEstimate3, DurationEstimate4,
        DurationEstimate5, DurationEstimate6, DurationEstimate7, DurationEstimate8, DurationEstimate9, DurationEstimateFormula, DurationFormat, DurationRemainingUnits,
        DurationTotalUnits, DurationVariance, EF, END_DATE, ES, EVMethod, EarliestDatesErrorMessageUsedVariable,
        EarliestDatesStatusUsedVariable, EarliestStatusDependency, EarliestStatusDependencyFormula, EarliestStatusFormula, Earned_Value_Method, Estimated, Estimated_Duration, ExecutionDependency,
        ExecutionDependencyError, ExecutionDependencyFormula, ExecutionDependencyUsedVariable, ExpectedActualBackloggedCost, ExpectedActualCost, ExpectedCost, ExpectedImpactAreaExplanation, ExpectedImpactAreaIds,
        ExpectedImpactLevel, ExpectedImpactLevelExplanation, ExpectedRemainingBackloggedCost, ExpectedRemainingCost, ExpectedScheduledBackloggedCost, Ext_Alt_Font_Name, Ext_Auto_Value, Ext_Delete,
        Ext_EditSummary, Ext_Edit_Array_Button, Ext_Edit_Lines_Up, Ext_Edit_Mask, Ext_Image_Size, Ext_Language_dependent, Ext_Max_Length, Ext_Project_Phase,
        Ext_Resource_Code_dependent, Ext_Resource_Group_dependent, Ext_ShowChildren, Ext_ShowInMenu, Ext_Style_dependent, Ext_Visible, Ext_Word_Wrap, External,
        ExternalFeedRisks, ExternalID, Finish, FinishConfidence, FinishCov, FinishDate1, FinishDate10, FinishDate2,
        FinishDate3, FinishDate4, FinishDate5, FinishDate6, FinishDate7, FinishDate8, FinishDate9, FinishKurtosis,
        FinishLikely, FinishPercentile, FinishSensitivities1, FinishSensitivities10, FinishSensitivities2, FinishSensitivities3, FinishSensitivities4, FinishSensitivities5,
        FinishSensitivities6, FinishSensitivities7, FinishSensitivities8, FinishSensitivities9, FinishSkewness, FinishSlack, FinishVariance, Fixed,
        Fixed_Cost_Accrual, FlattenOutput, FreeFloatDays, FreeSlackDuration, FreeSlackDurationEstimate, FreeSlackDurationEstimateFormula, GUID, HammockWbsFinishDateFrom,
        HammockWbsFinishDateTo, HammockWbsStartDateFrom, HammockWbsStartDateTo, HideBar, Hyperlink, Ignore_Resource_Calendar, Impact,
        IndexInternalTask, Information, IsCriticalOriginal, IsOverAllocated, IsReprioritizable, IsUserGeneratedUID, LF,
        LS, Lag, LagReferenceProjectName, Late, LatestDatesErrorMessageUsedVariable, LatestDatesStatusUsedVariable, LatestStatusDependency,
        LatestStatusDependencyFormula, LatestStatusFormula, LevelingEnabled, Leveling_Can_split, Leveling_Delay_Calculation, Leveling_Predecessors, Leveling_Who_Adjusts, LftStart,
        LifeControlled, Lock, Manual, Marked, Milestone, MultiplicationDependency, MultiplicationDependencyError,
        MultiplicationDependencyFormula, MultiplicationDependencyUsedVariable, NamedCriterion, Number21, Number22, Number23, Number24, Number25,
        Number26, Number27, Number28, Number29, Number30, Numbering, NumericalConstraintDateDependency, NumericalConstraintDateDependencyFormula,
        NumericalConstraintDateFormula, NumericalConstraintErrorMessageUsedVariable, NumericalConstraintStatusUsedVariable, NumericalStatusDependency, NumericalStatusDependencyFormula, NumericalStatusFormula, OBSElement, Optimistic,
        OriginalDuration, OriginalFinishDate, OriginalStartDate, OriginalSummary, OriginalUID, OtherPercentComplete, OutputRangesCount, Overallocated,
        OvertimeCost, OvertimeCost1, OvertimeCost10, OvertimeCost2, OvertimeCost3, OvertimeCost4, OvertimeCost5, OvertimeCost6,
        OvertimeCost7, OvertimeCost8, OvertimeCost9, Overtime_Work, PeakImpactDateSensitivities1, PeakImpactDateSensitivities10, PeakImpactDateSensitivities2, PeakImpactDateSensitivities3,
        PeakImpactDateSensitivities4, PeakImpactDateSensitivities5, PeakImpactDateSensitivities6, PeakImpactDateSensitivities7, PeakImpactDateSensitivities8, PeakImpactDateSensitivities9, PercentCompleteDuration, PercentCompleteDurationEarnedValueReporting,
        PercentCompletePhysical, PercentCompleteWork, PercentCritical, PercentWork, PercentageComplete, PercentageWorkComplete, PersistFinish,
        PredecessorList, PredecessorUIDs, Probability, ProbabilityImpact, Project, ProjectID, ProjectName,
        RecalcOutlineCodes, Recurring, RegularCost, RegularWorkEstimate, RegularWorkEstimateFormula, RelationshipType, RemainingDurationEstimate, RemainingDurationEstimateFormula,
        RemainingEarlyFinish, RemainingEarlyStart, RemainingScheduledCost, RemainingScheduledDuration, RemainingStandardDeviationDuration, RemainingStandardDeviationWork, RemainingWorkEstimate, RemainingWorkEstimateFormula,
        ReporcalDependency, ReporcalDependencyError, ReporcalDependencyFormula, ReporcalDependencyUsedVariable, Resource, Resource2, Resource3,
        Resources, ResponsiblePersons, ResumeDate, RiskCriticalIndex, RiskCriticality, RiskCriticalityWeighted, RiskDistType, RiskDuration,
        RiskIndex, Rollup, SENSITIVITYCriticality, SENSITIVITYCriticality_Output, SENSITIVITYCruciality, SENSITIVITYIndex,
        SENSITIVITYRankCorrelation, SENSITIVITYSpearmans, SRATemplatePercentDone, START_DATE, Schedule, ScheduledCost, ScheduledDuration, ScheduledRemainingBackloggedCost,
        ScheduledRemainingBackloggedDuration, ScheduledRemainingBackloggedWork, ScheduledStandardDeviationCost, ScheduledStandardDeviationDuration, ScheduledStandardDeviationWork, ScheduledWork, Sensitivity, SensitivityIndex,
        ShowProjectSummaryTask, SimulationSensitivityIndex, Start, StartColumns, StartConfidence, StartCov, StartDate1, StartDate10,
        StartDate2, StartDate3, StartDate4, StartDate5, StartDate6, StartDate7, StartDate8, StartDate9,
        StartDelay, StartKurtosis, StartLikely, StartPercentile, StartSensitivities1, StartSensitivities10, StartSensitivities2, StartSensitivities3,
        StartSensitivities4, StartSensitivities5, StartSensitivities6, StartSensitivities7, StartSensitivities8, StartSensitivities9, StartSkewness, StartSlack,
        StartVariance, Statistic, SubstractionDependency, SubstractionDependencyError, SubstractionDependencyFormula, SubstractionDependencyUsedVariable,
        SuccessorUIDs, Summary, Suspended, TargetDate, TaskAddedCost, TaskBaselineDuration, TaskBaselineFinish, TaskBaselineStart,
        TaskCriticality, TaskCriticalityWeighted, Title, TotalCost, TotalFloatDays, TotalSlackDuration, TotalSlackDurationEstimate, TotalSlackDurationEstimateFormula,
        TruncationMax, TruncationMin, Unique_ID, Unused, UsedInSimulation, VarianceAtCompletion, WBS,
        WBSCode, WBSElement, WBSLevel, WorkComplete, WorkEstimate, WorkEstimateFormula, iSep,
        AdditionalCost, Calendar, Delay, ID, Mode, Name, Type, UniqueID
    }

    /// <summary>
    /// The groups here run Cost, Date, Finish, Start, Number, Text, Duration, Flag, which is not
    /// the order used in ColumnNames, so one enum cannot be turned into the other by adding a fixed
    /// offset. Cost1 (0) and TaskCost1 (67) differ by 67, and Date1 (10) and TaskDate1 (77) still
    /// do, but Duration1 is 90 here while TaskDuration1 is 87 there. Map members by name instead.
    /// </summary>
    public enum CustomFieldNames
    {
        Cost1,
        Cost2,
        Cost3,
        Cost4,
        Cost5,
        Cost6,
        Cost7,
        Cost8,
        Cost9,
        Cost10,
        Date1,
        Date2,
        Date3,
        Date4,
        Date5,
        Date6,
        Date7,
        Date8,
        Date9,
        Date10,
        Finish1,
        Finish2,
        Finish3,
        Finish4,
        Finish5,
        Finish6,
        Finish7,
        Finish8,
        Finish9,
        Finish10,
        Start1,
        Start2,
        Start3,
        Start4,
        Start5,
        Start6,
        Start7,
        Start8,
        Start9,
        Start10,
        Number1,
        Number2,
        Number3,
        Number4,
        Number5,
        Number6,
        Number7,
        Number8,
        Number9,
        Number10,
        Number11,
        Number12,
        Number13,
        Number14,
        Number15,
        Number16,
        Number17,
        Number18,
        Number19,
        Number20,
        Text1,
        Text2,
        Text3,
        Text4,
        Text5,
        Text6,
        Text7,
        Text8,
        Text9,
        Text10,
        Text11,
        Text12,
        Text13,
        Text14,
        Text15,
        Text16,
        Text17,
        Text18,
        Text19,
        Text20,
        Text21,
        Text22,
        Text23,
        Text24,
        Text25,
        Text26,
        Text27,
        Text28,
        Text29,
        Text30,
        Duration1,
        Duration2,
        Duration3,
        Duration4,
        Duration5,
        Duration6,
        Duration7,
        Duration8,
        Duration9,
        Duration10,
        Flag1,
        Flag2,
        Flag3,
        Flag4,
        Flag5,
        Flag6,
        Flag7,
        Flag8,
        Flag9,
        Flag10,
        Flag11,
        Flag12,
        Flag13,
        Flag14,
        Flag15,
        Flag16,
        Flag17,
        Flag18,
        Flag19,
        Flag20,
    }

    /// <summary>
    /// None is 0, so an unassigned style is None.
    /// </summary>
    public enum ColumnStyle
    {
        None,
        Currency
    }

    /// <summary>
    /// None is 0, so an unassigned format is None.
    /// </summary>
    public enum ColumnFormat
    {
        None,
        ScheduleDateFormat
    }
    #endregion
}
