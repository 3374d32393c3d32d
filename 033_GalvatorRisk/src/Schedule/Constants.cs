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
        ContainsManualTask = 16384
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
        Output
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
        TaskIndex,
        TaskOutlineLevel,
        TaskMode,
        TaskName,
        TaskDuration,
        TaskDurationOriginal,
        TaskStartDate,
        TaskStartDateOriginal,
        TaskFinishDate,
        TaskFinishDateOriginal,
        TaskPredecessors,
        TaskResourceNames,
        TaskCost,
        TaskCriticalPath,
        TaskDelay,
        TaskAdditionalCost,
        TaskEarlyFinish,
        TaskLateFinish,
        TaskEarlyStart,
        TaskLateStart,
        TaskActualDuration,
        TaskIsActive,
        TaskActualCost,
        TaskActualFinish,
        TaskActualStart,
        TaskActualWork,
        TaskWork,
        TaskFixedCost,
        TaskConstraintDate,
        TaskConstraintType,
        TaskCreated,
        TaskCV,
        TaskIsExternal,
        TaskIgnoreResourceCalendar,
        TaskLevelAssignments,
        TaskLevelingCanSplit,
        TaskIsMilestone,
        TaskOutlineNumber,
        TaskIsOverallocated,
        TaskPercentWorkComplete,
        TaskPhysicalPercentComplete,
        TaskCriticalIndex,
        TaskPriority,
        TaskIsRecurring,
        TaskRemainingCost,
        TaskPredecessorUids,
        TaskSuccessorUids,
        TaskSuccessors,
        TaskType,
        TaskGuid,
        TaskCalendar,
        TaskIsSummary,
        TaskIsSubprojectReadOnly,
        TaskIsRollup,
        TaskEarnedValueMethod,
        TaskFixedCostAccrual,
        TaskFreeSlack,
        TaskTotalSlack,
        TaskRegularWork,
        TaskRemainingDuration,
        TaskRemainingWork,
        TaskResume,
        TaskSummaryName,
        TaskActivityId,
        TaskProjectId,

        // Custom fields
        TaskCost1,
        TaskCost2,
        TaskCost3,
        TaskCost4,
        TaskCost5,
        TaskCost6,
        TaskCost7,
        TaskCost8,
        TaskCost9,
        TaskCost10,
        TaskDate1,
        TaskDate2,
        TaskDate3,
        TaskDate4,
        TaskDate5,
        TaskDate6,
        TaskDate7,
        TaskDate8,
        TaskDate9,
        TaskDate10,
        TaskDuration1,
        TaskDuration2,
        TaskDuration3,
        TaskDuration4,
        TaskDuration5,
        TaskDuration6,
        TaskDuration7,
        TaskDuration8,
        TaskDuration9,
        TaskDuration10,
        TaskFinish1,
        TaskFinish2,
        TaskFinish3,
        TaskFinish4,
        TaskFinish5,
        TaskFinish6,
        TaskFinish7,
        TaskFinish8,
        TaskFinish9,
        TaskFinish10,
        TaskFlag1,
        TaskFlag2,
        TaskFlag3,
        TaskFlag4,
        TaskFlag5,
        TaskFlag6,
        TaskFlag7,
        TaskFlag8,
        TaskFlag9,
        TaskFlag10,
        TaskFlag11,
        TaskFlag12,
        TaskFlag13,
        TaskFlag14,
        TaskFlag15,
        TaskFlag16,
        TaskFlag17,
        TaskFlag18,
        TaskFlag19,
        TaskFlag20,
        TaskNumber1,
        TaskNumber2,
        TaskNumber3,
        TaskNumber4,
        TaskNumber5,
        TaskNumber6,
        TaskNumber7,
        TaskNumber8,
        TaskNumber9,
        TaskNumber10,
        TaskNumber11,
        TaskNumber12,
        TaskNumber13,
        TaskNumber14,
        TaskNumber15,
        TaskNumber16,
        TaskNumber17,
        TaskNumber18,
        TaskNumber19,
        TaskNumber20,
        TaskStart1,
        TaskStart2,
        TaskStart3,
        TaskStart4,
        TaskStart5,
        TaskStart6,
        TaskStart7,
        TaskStart8,
        TaskStart9,
        TaskStart10,
        TaskText1,
        TaskText2,
        TaskText3,
        TaskText4,
        TaskText5,
        TaskText6,
        TaskText7,
        TaskText8,
        TaskText9,
        TaskText10,
        TaskText11,
        TaskText12,
        TaskText13,
        TaskText14,
        TaskText15,
        TaskText16,
        TaskText17,
        TaskText18,
        TaskText19,
        TaskText20,
        TaskText21,
        TaskText22,
        TaskText23,
        TaskText24,
        TaskText25,
        TaskText26,
        TaskText27,
        TaskText28,
        TaskText29,
        TaskText30,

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
        TaskPercentComplete,
        ProjectCurrencySymbol,
        ProjectDurationFormat,
        ProjectShowSummaryTask,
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
