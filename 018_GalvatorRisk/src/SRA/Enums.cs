using System;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Indicates whether operations are in progress by the user or whether operations
    /// are internal to the DT system.
    /// </summary>
    public enum OperationState
    {
        /// <summary>
        /// No operations are in progress
        /// </summary>
        Standard,
        /// <summary>
        /// A simulation is in progress.
        /// Operations should disable internal events
        /// </summary>
        SimulationInProgress,
        /// <summary>
        /// An import operation is in progress.
        /// Operations should disable internal events
        /// </summary>
        ImportInProgress,
        /// <summary>
        /// The UI was told to update its settings.  Ignore any UI events.
        /// </summary>
        SettingsUpdate,
        /// <summary>
        /// Generating a report.  In this state, events should not call UX messages.
        /// </summary>
        GeneratingReport
    }

    /// <summary>
    /// A Row / Column category.
    /// </summary>
    public enum TaskColumnCategory
    {
        /// <summary>
        /// The default category.
        /// </summary>
        Default = 0,
        /// <summary>
        /// Columns relating to Costs
        /// </summary>
        Costs,
        /// <summary>
        /// Columns relating to Dates
        /// </summary>
        Dates,
        /// <summary>
        /// Columns relating to Durations
        /// </summary>
        Durations,
        /// <summary>
        /// Columns which contain flags.
        /// </summary>
        Flags,
        /// <summary>
        /// General, unspecified columns
        /// </summary>
        General,
        /// <summary>
        /// Percentages (of an estimate, cost increase rates etc.)
        /// </summary>
        Percentages,
        /// <summary>
        /// User defined columns, which can be categorized
        /// </summary>
        UserDefined
    }

    /// <summary>
    /// Provides a list of all possible Distribution types
    /// </summary>
    public enum TaskTemplateDistributionType
    {
        /// <summary>
        /// No Distribution Type
        /// </summary>
        None = 0,
        /// <summary>
        /// Pert
        /// </summary>
        Pert = 1,
        /// <summary>
        /// Pert Alternate
        /// </summary>
        PertAlt = 2,
        /// <summary>
        /// Triangular
        /// </summary>
        Triang = 3,
        /// <summary>
        /// Triangular Alternate
        /// </summary>
        TriangAlt = 4,
        /// <summary>
        /// Lognormal
        /// </summary>
        Lognorm = 5,
        /// <summary>
        /// Lognormal Alternate
        /// </summary>
        LognormAlt = 6,
        /// <summary>
        /// Uniform
        /// </summary>
        Uniform = 7,
        /// <summary>
        /// Uniform Alternate
        /// </summary>
        UniformAlt = 8,
        /// <summary>
        /// Normal
        /// </summary>
        Normal = 9,
        /// <summary>
        /// Normal Alternate
        /// </summary>
        NormalAlt = 10,
        /// <summary>
        /// Trigen
        /// </summary>
        Trigen = 11,
        /// <summary>
        /// Beta General
        /// </summary>
        BetaGeneral = 12,
        /// <summary>
        /// Manual
        /// </summary>
        Manual = 13,
        /// <summary>
        /// Keeps each task's own distribution (offered when a model is modified).
        /// </summary>
        Nondefault = 14
    }

    /// <summary>
    /// Provides a list of all possible modeling types
    /// </summary>
    public enum TaskTemplateType
    {
        /// <summary>
        /// Percent of Task Duration, PERT distribution specified
        /// </summary>
        PercOfOriginalDuration = 0,
        /// <summary>
        /// Percent Change in Task Duration, PERT Distribution specified
        /// </summary>
        PercChangeFromOriginalDuration = 1,
        /// <summary>
        /// Explicit Time Estimation, as per the distribution type specified
        /// </summary>
        ExplicitTimeEstimation = 2,
        /// <summary>
        /// +/- Time Estimation around duration distribution specified
        /// </summary>
        PlusMinusExplicitTimeEstimation = 3,
        // Template types whose three-point columns take plain numbers.
        Beta, TruncGammaProb, StepLowHigh, StepLowHighProb
    }

    /// <summary>
    /// Indicates the type of the SRA Settings Dialog Tab
    /// </summary>
    public enum SRASettingsDialogTab
    {
        General,
        ScheduleAudit,
        Columns
    }

    /// <summary>
    /// The type of available display modes for the Import Changes Preview dialog
    /// </summary>
    public enum SRAImportChangesPreviewDialogDisplayMode
    {
        UpdatedTasks,
        CreatedTasks,
        DeletedTasks
    }

    public enum SRAModelDefinitionDialogDisplayMode
    {
        NewModel,
        ModifyModel,
        NewTasks
    }

    /// <summary>
    /// Specifies options for the report date range type
    /// </summary>
    public enum ReportDateRangeType
    {
        /// <summary>
        /// Entire project is -1, leaving 0 and above free for custom values.
        /// </summary>
        CustomRange = 0,
        EntireProject = -1
    }

    /// <summary>
    /// Specifies options for the pages to export type.
    /// </summary>
    public enum ReportPagesToExportType
    {
        /// <summary>
        /// All is -1, with 0 used for a custom page range.
        /// </summary>
        CustomRange = 0,
        All = -1
    }

    /// <summary>
    /// Index and unique ID values of re-import change records that stand for no task: a side where the task does not
    /// exist (added or deleted task), and the record of the project's own properties. Tasks use 0 and up.
    /// </summary>
    enum PlaceHolders
    {
        NoIndexUniqueID = -1,
        ProjectPropertiesIndex = -2,
        ProjectPropertiesUniqueID = -2
    }

    /// <summary>
    /// Specifies options for the schedule placement
    /// </summary>
    enum SchedulePlacement
    {
        /// <summary>
        /// The values are explicit, so numbers that are already stored keep their meaning.
        /// </summary>
        ActiveWorkbook=0,
        NewWorkbook=1
    }

    /// <summary>
    /// Specifies options for the schedule worksheet type
    /// </summary>
    enum ScheduleWorksheetType
    {
        /// <summary>
        /// Internal sheet is 0 and the user-facing template sheet is 1.
        /// </summary>
        TaskInternal=0,
        TaskTemplate=1
    }
}
