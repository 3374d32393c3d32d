/*
 * Declares the contracts for a schedule model and its calculation. ISchedule loads a
 * workbook-backed schedule, runs a calculation over column-described numeric arrays, and returns
 * probabilistic, Gantt and audit results. IGanttTask is the read-only row shape of the Gantt
 * lists, IResource and IResources describe resources, and ICalculationEngine performs the
 * calculation itself. CalculateProject and ICalculationEngine.CalculateSchedule take the same
 * parameters in the same order. Every interface here except IGanttTask extends IDisposable, so the
 * holder of an instance is responsible for disposing it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

using Exc = Microsoft.Office.Interop.Excel;
using Galvator.Risk.Schedule.ASPOSE;
using static Galvator.Risk.Schedule.ASPOSE.ScheduleExtensions;
using static Galvator.Risk.Schedule.Constants;
using static Galvator.Risk.Schedule.Utilities.Constants;

namespace Galvator.Risk.Schedule
{
    public interface ISchedule : IDisposable
    {
        /// <summary>
        /// For a reference type such as the workbook, 'in' only stops the callee from reassigning
        /// the caller's variable; the workbook itself can still be changed. Progress goes out
        /// through the count and text delegates, and cancellation is read through
        /// GetProgressCancelledDelegate.
        /// </summary>
        void AsposeSchedule_Finalize(in Microsoft.Office.Interop.Excel.Workbook p_Workbook, string p_UniqueKey, TaskTimeUnitType p_TimeUnitType, string p_FileName, bool p_MultiThreadCostCalc,
            ReconstituteScheduleFileDelegate p_ReconstituteScheduleFileDelegate,
            SettingsAttributeDelegate p_SettingsDelegate, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationWrapperDelegate, UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate, UpdateProgressTextDelegate p_TextDelegate,
            GetProgressCancelledDelegate p_GetCanceledDelegate, bool p_IsNewModel, string p_OriginalFileLocation);

        /// <summary>
        /// Each ColumnAttribute array describes the columns of the double[,] that follows it.
        /// Because the results are 'out', an implementation must assign all four arrays, the
        /// invalid flag and the message on every path that returns, including a failed iteration.
        /// </summary>
        void CalculateProject(QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, ColumnAttribute[] p_TaskColumnListInputs, in double[,] p_inputTaskArray, ColumnAttribute[] p_ResourceColumnListInputs, in double[,] p_inputResourceArray,
            ColumnAttribute[] p_TaskColumnListOutputs, out double[,] p_outputTaskArray, ColumnAttribute[] p_ResourceColumnListOutputs, out double[,] p_outputResourceArray, out bool p_InvalidIteration, out string p_ErrorMessage);

        /// <summary>
        /// p_SimIndex selects the simulation. The tail and middle-point arguments match those of
        /// GanttTasks, and the out flag reports when the simulation data cannot be used.
        /// </summary>
        List<ProbabilisticData> GetProbabilisticResults(int p_SimIndex, out bool p_InvalidSimulationData, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker,
            object p_UpperMiddlePointMarker);

        ScheduleStatistics ScheduleStatistics { get; set; }

        string ProjectName { get; set; }

        string CurrencySymbol { get; set; }

        string DurationFormat { get; set; }

        /// <summary>
        /// Unlike the neighbouring properties this one is read-only, so callers cannot toggle it.
        /// </summary>
        bool ShowProjectSummaryTask { get; }

        bool ShouldDisplayProgressWindow();

        /// <summary>
        /// The settings object is opaque to the schedule. For each AuditIssueType, the evaluate
        /// delegate decides whether that check applies.
        /// </summary>
        List<ScheduleAuditNode> GetScheduleAuditResults(object p_ScheduleAuditSettings,EvaluateAuditSettingsDelegate p_EvaluateAuditSettingsDelegate,RetrieveLagThresholdDelegate p_RetrieveLagThresholdDelegate,
            TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate,PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate);

        /// <summary>
        /// SetCalculationMode is paired with GetCalculationMode; CalculationMode.None means the
        /// schedule does not calculate.
        /// </summary>
        void SetCalculationMode(CalculationMode p_CalculationMode);

        CalculationMode GetCalculationMode();

        ITasks Tasks { get; }

        AvailableCustomFields AvailableCustomFields { get; }

        /// <summary>
        /// p_ChartState picks original or iteration dates, for either a standard or a probabilistic
        /// schedule. The remaining arguments are only meaningful for the probabilistic states.
        /// </summary>
        List<IGanttTask> GanttTasks(GanttChartState p_ChartState, out bool p_InvalidSimulationData, int p_SimIndex,
                            double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker);

        List<IGanttTask> GanttTasksReport(int p_SimIndex, out bool p_InvalidSimulationData, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker);

         DataTable DependencySource { get; set; }

        void CleanupGanttIterationData();

        void CleanupGanttSimulationData();

    }

    /// <summary>
    /// IGanttTask carries three date sets: Original, Iteration and Alt. Only the Alt mid-point and
    /// percentile dates are nullable, so they may be absent.
    /// </summary>
    public interface IGanttTask
    {
        string IdName { get;  }

        int Id { get; }

        int Sequence { get; }

        string Name { get; }

        int ParentId { get; }

        DateTime OriginalStartDate { get; }

        DateTime IterationStartDate { get; }

        DateTime OriginalFinishDate { get; }

        DateTime IterationFinishDate { get; }

        String OriginalDisplayDuration { get; }

        String IterationDisplayDuration { get; }

        DateTime AltStartDate { get; }

        DateTime AltFinishDate { get; }

        DateTime? AltStartMid { get; }

        DateTime? AltFinishMid { get; }

        DateTime? AltPStartDate { get; }

        DateTime? AltPFinishDate { get; }

        String AltDisplayDuration { get; }

        String PredecessorDisplay { get; }

        /// <summary>
        /// The property is get-only, but the BindingList it returns can still be edited by callers.
        /// </summary>
        System.ComponentModel.BindingList<int> PredecessorsIds { get; }

        bool OriginalCriticalYN { get; }

        bool IterationCriticalYN { get; }

        double CriticalIndex { get; }

        bool IsSummary { get; }

        int OutlineLevel { get; }

        bool IsActive { get; }
    }


    /// <summary>
    /// Only MaxUnits and the three decimal rates can be set; identity, type and grouping are
    /// read-only.
    /// </summary>
    public interface IResource : IDisposable
    {
        int ID { get; }
        int CalendarUid { get; }
        string Name { get; }
        ResourceType Type { get; }
        string MaterialLabel { get; }
        string Initials { get; }
        string Group { get; }
        double MaxUnits { get; set; }
        decimal StandardRate { get; set; }
        decimal OvertimeRate { get; set; }
        decimal CostPerUse { get; set; }
        ResourceAccrualType AccrueAt { get; }
        string Code { get; }
        int UniqueID { get; }
    }

    /// <summary>
    /// Access is by index through Item. The non-generic IEnumerable means foreach yields object, so
    /// each element must be cast to IResource.
    /// </summary>
    public interface IResources : IEnumerable, IDisposable
    {
        IResource Item(int p_Index);
        int Count { get; }
    }

    public interface ICalculationEngine : IDisposable
    {
        ITasks GetCalculationResults();

        /// <summary>
        /// This has the same shape as ISchedule.CalculateProject, so a schedule can pass its
        /// arguments straight through to the engine.
        /// </summary>
        void CalculateSchedule(QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, ColumnAttribute[] p_TaskColumnListInputs, in double[,] p_InputTaskData,
            ColumnAttribute[] p_ResourceColumnListInputs, in double[,] p_InputResourceData, ColumnAttribute[] p_TaskColumnListOutputs, out double[,] p_OutputTaskData,
            ColumnAttribute[] p_ResourceColumnListOutputs, out double[,] p_OutputResourceData, out bool p_InvalidIteration,
            out string p_ErrorMessage);
    }

    /// <summary>
    /// Identifies a function delegate for customized debug logging.
    /// </summary>
    /// <param name="p_Context">The context of the log entry (typically a function).</param>
    /// <param name="p_Text">The log text.</param>
    public delegate void DebugLogDelegate(object p_Context, string p_Text = "");

    /// <summary>
    /// Identifies a function delegate for evaluating audit settings.  Returns true if
    /// the issue types are to be evaluated.
    /// </summary>
    /// <param name="p_ScheduleAuditSettings">The audit settings of the calling application.</param>
    /// <param name="p_AuditIssueType">The AuditIssueType.</param>
    /// <returns></returns>
    public delegate bool EvaluateAuditSettingsDelegate(object p_ScheduleAuditSettings, AuditIssueType p_AuditIssueType);

    /// <summary>
    /// Takes no arguments; a true result means the user cancelled the progress operation.
    /// </summary>
    public delegate bool GetProgressCancelledDelegate();
}
