/*
 * Defines the task record of the schedule calculation model and the read-only interfaces through
 * which the host reaches it. TaskNode stores every field as a settable auto-property. Values kept
 * in Aspose.Tasks types (Duration, TimeUnitType, ConstraintType and the like), the relationship
 * lists and the resource lists are internal. Public expression-bodied properties convert them on
 * each read, so the ITask view always reflects the current internal value. ITask repeats the
 * public members as getters only, and ITasks hands tasks out by index or by unique ID. Dispose
 * only clears the resource list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Aspose.Tasks;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// One task of the calculation model: the values read from the schedule, their original (deterministic) copies,
    /// the values of the current iteration, and the evaluation flags the calculation passes reset per iteration.
    /// Values in the schedule's own types (durations, units, links) are internal; the rest is the ITask view.
    /// </summary>
    public class TaskNode : ITask
    {
        /// <summary>
        /// Index, ID and UniqueID are three separate numbers, and nothing here links them; ITasks
        /// looks tasks up by index through Item and TaskAt, and by unique ID through
        /// ItemByUniqueID.
        /// </summary>
        public int Index { get; set; }
        public int ID { get; set; }
        public int UniqueID { get; set; }
        public int DeterministicProgress { get; set; }
        public int CalendarUid { get; set; }
        /// <summary>
        /// PercentComplete, PercentWorkComplete and PhysicalPercentComplete are independent ints;
        /// nothing here bounds them to 0 to 100 or derives one from another.
        /// </summary>
        public int PercentComplete { get; set; }
        public int PercentWorkComplete { get; set; }
        public int PhysicalPercentComplete { get; set; }
        public int Priority { get; set; }
        public int OutlineLevel { get; set; }
        /// <summary>
        /// ParentID and ParentUid are both stored, and neither is derived from the other, so a
        /// change of parent has to update both.
        /// </summary>
        public int ParentID { get; set; }
        public int ParentUid { get; set; }
        public string Name { get; set; }
        public string Guid { get; set; }
        public string Calendar { get; set; }
        /// <summary>
        /// A unit string sits beside each stored duration, e.g. DurationUnit beside
        /// DurationInternal and ActualDurationUnit beside DurationActualInternal. Nothing in this
        /// class keeps a string in step with its Duration or TimeUnitType, so code that changes a
        /// duration must update its unit text as well.
        /// </summary>
        public string DurationUnit { get; set; }
        public string ActualDurationUnit { get; set; }
        public string ActualWorkUnit { get; set; }
        public string RegularWorkUnit { get; set; }
        public string RemainingDurationUnit { get; set; }
        public string FreeSlackDurationUnit { get; set; }
        public string TotalSlackDurationUnit { get; set; }
        public string RemainingWorkUnit { get; set; }
        public string WorkUnit { get; set; }
        /// <summary>
        /// The display strings are stored text, not built from the relationship lists, so they stay
        /// as set when SuccessorUidList or PredecessorUidList change; PredecessorUids and
        /// SuccessorUids return these same strings unchanged.
        /// </summary>
        public string SuccessorDisplay { get; set; }
        public string SuccessorUidDisplay { get; set; }
        public string PredecessorDisplay { get; set; }
        public string PredecessorUidDisplay { get; set; }
        /// <summary>
        /// OutlineNumber is text and OutlineLevel an int; neither is computed from the other or
        /// from the children lists here.
        /// </summary>
        public string OutlineNumber { get; set; }
        public string SummaryName { get; set; }
        public string ActivityId { get; set; }
        public string ProjectId { get; set; }
        /// <summary>
        /// DurationUnit1 to DurationUnit10 go by number with DurationInternal1 to
        /// DurationInternal10 and the public Duration1 to Duration10.
        /// </summary>
        public string DurationUnit1 { get; set; }
        public string DurationUnit2 { get; set; }
        public string DurationUnit3 { get; set; }
        public string DurationUnit4 { get; set; }
        public string DurationUnit5 { get; set; }
        public string DurationUnit6 { get; set; }
        public string DurationUnit7 { get; set; }
        public string DurationUnit8 { get; set; }
        public string DurationUnit9 { get; set; }
        public string DurationUnit10 { get; set; }
        /// <summary>
        /// The numbered custom fields (Text, Flag, Cost, Number, Date, StartDate and FinishDate)
        /// are plain stored values with no logic, each exposed read-only through ITask.
        /// </summary>
        public string Text1 { get; set; }
        public string Text2 { get; set; }
        public string Text3 { get; set; }
        public string Text4 { get; set; }
        public string Text5 { get; set; }
        public string Text6 { get; set; }
        public string Text7 { get; set; }
        public string Text8 { get; set; }
        public string Text9 { get; set; }
        public string Text10 { get; set; }
        public string Text11 { get; set; }
        public string Text12 { get; set; }
        public string Text13 { get; set; }
        public string Text14 { get; set; }
        public string Text15 { get; set; }
        public string Text16 { get; set; }
        public string Text17 { get; set; }
        public string Text18 { get; set; }
        public string Text19 { get; set; }
        public string Text20 { get; set; }
        public string Text21 { get; set; }
        public string Text22 { get; set; }
        public string Text23 { get; set; }
        public string Text24 { get; set; }
        public string Text25 { get; set; }
        public string Text26 { get; set; }
        public string Text27 { get; set; }
        public string Text28 { get; set; }
        public string Text29 { get; set; }
        public string Text30 { get; set; }
        /// <summary>
        /// IsCriticalOriginal and IsCriticalCalculated are separate flags, and neither is derived
        /// from the other, so writing one leaves the other as it was.
        /// </summary>
        public bool IsCriticalOriginal { get; set; }
        public bool IsCriticalCalculated { get; set; }
        /// <summary>
        /// IsSummary, IsMilestone and HasNoDuration are stored flags, not computed from the
        /// children lists or the durations, so they have to be set along with the values they
        /// describe.
        /// </summary>
        public bool IsSummary { get; set; }
        public bool IsMilestone { get; set; }
        public bool HasNoDuration { get; set; }
        public bool IsActive { get; set; }
        public bool IsExternal { get; set; }
        public bool IgnoreResourceCalendar { get; set; }
        public bool LevelAssignments { get; set; }
        public bool LevelingCanSplit { get; set; }
        public bool IsOverallocated { get; set; }
        public bool IsRecurring { get; set; }
        public bool IsSubprojectReadOnly { get; set; }
        public bool IsRollup { get; set; }
        public bool HasResources { get; set; }
        public bool IsEffortDriven { get; set; }
        public bool IsEstimated { get; set; }
        public bool ActualIsElapsed { get; set; }
        public bool ActualIsEstimated { get; set; }
        public bool Flag1 { get; set; }
        public bool Flag2 { get; set; }
        public bool Flag3 { get; set; }
        public bool Flag4 { get; set; }
        public bool Flag5 { get; set; }
        public bool Flag6 { get; set; }
        public bool Flag7 { get; set; }
        public bool Flag8 { get; set; }
        public bool Flag9 { get; set; }
        public bool Flag10 { get; set; }
        public bool Flag11 { get; set; }
        public bool Flag12 { get; set; }
        public bool Flag13 { get; set; }
        public bool Flag14 { get; set; }
        public bool Flag15 { get; set; }
        public bool Flag16 { get; set; }
        public bool Flag17 { get; set; }
        public bool Flag18 { get; set; }
        public bool Flag19 { get; set; }
        public bool Flag20 { get; set; }
        public double ActualDurationTotalHours { get; set; }
        public double CV { get; set; }
        /// <summary>
        /// Simulated values are stored beside the originals rather than over them; SimulatedDelay
        /// and SimulatedAdditionalCost reach the host again through the aliases Delay and
        /// AdditionalCost.
        /// </summary>
        public double SimulatedDuration { get; set; }
        public double SimulatedDurationTotalHours { get; set; }
        public double SimulatedDelay { get; set; }
        /// <summary>
        /// TotalSlack is a stored double, separate from TotalSlackDuration, which is computed from
        /// TotalSlackDurationInternal; nothing here links the two.
        /// </summary>
        public double TotalSlack { get; set; }
        public double CriticalIndex { get; set; }
        /// <summary>
        /// Costs are decimal, so sums of money keep exact decimal fractions, unlike the double
        /// durations; e.g. 0.1m + 0.2m is exactly 0.3m, while 0.1 + 0.2 as double is not exactly
        /// 0.3.
        /// </summary>
        public decimal ActualCost { get; set; }
        public decimal FixedCost { get; set; }
        public decimal Cost { get; set; }
        public decimal RemainingCost { get; set; }
        public decimal WorkHours { get; set; }
        public decimal OvertimeWorkHours { get; set; }
        /// <summary>
        /// CostOriginal, Cost and SimulatedCost are three independent stores; none is copied from
        /// another in this class.
        /// </summary>
        public decimal CostOriginal { get; set; }
        public decimal SimulatedCost { get; set; }
        public decimal SimulatedAdditionalCost { get; set; }
        public decimal Cost1 { get; set; }
        public decimal Cost2 { get; set; }
        public decimal Cost3 { get; set; }
        public decimal Cost4 { get; set; }
        public decimal Cost5 { get; set; }
        public decimal Cost6 { get; set; }
        public decimal Cost7 { get; set; }
        public decimal Cost8 { get; set; }
        public decimal Cost9 { get; set; }
        public decimal Cost10 { get; set; }
        public decimal Number1 { get; set; }
        public decimal Number2 { get; set; }
        public decimal Number3 { get; set; }
        public decimal Number4 { get; set; }
        public decimal Number5 { get; set; }
        public decimal Number6 { get; set; }
        public decimal Number7 { get; set; }
        public decimal Number8 { get; set; }
        public decimal Number9 { get; set; }
        public decimal Number10 { get; set; }
        public decimal Number11 { get; set; }
        public decimal Number12 { get; set; }
        public decimal Number13 { get; set; }
        public decimal Number14 { get; set; }
        public decimal Number15 { get; set; }
        public decimal Number16 { get; set; }
        public decimal Number17 { get; set; }
        public decimal Number18 { get; set; }
        public decimal Number19 { get; set; }
        public decimal Number20 { get; set; }
        /// <summary>
        /// Current dates, the early and late pairs, their Original copies and the Deterministic
        /// dates are all plain values. Getting back an original value means copying it explicitly.
        /// An unset date holds default(DateTime), never null, since DateTime is a value type.
        /// </summary>
        public DateTime StartDate { get; set; }
        public DateTime FinishDate { get; set; }
        public DateTime ActualStartDate { get; set; }
        public DateTime ActualFinishDate { get; set; }
        public DateTime Created { get; set; }
        public DateTime Resume { get; set; }
        public DateTime ConstraintDate { get; set; }
        public DateTime EarlyStart { get; set; }
        public DateTime EarlyFinish { get; set; }
        public DateTime LateStart { get; set; }
        public DateTime LateFinish { get; set; }
        public DateTime EarlyStartOriginal { get; set; }
        public DateTime EarlyFinishOriginal { get; set; }
        public DateTime LateStartOriginal { get; set; }
        public DateTime LateFinishOriginal { get; set; }
        public DateTime StartDateOriginal { get; set; }
        public DateTime FinishDateOriginal { get; set; }
        public DateTime DeterministicStartDate { get; set; }
        public DateTime DeterministicFinishDate { get; set; }
        public DateTime Date1 { get; set; }
        public DateTime Date2 { get; set; }
        public DateTime Date3 { get; set; }
        public DateTime Date4 { get; set; }
        public DateTime Date5 { get; set; }
        public DateTime Date6 { get; set; }
        public DateTime Date7 { get; set; }
        public DateTime Date8 { get; set; }
        public DateTime Date9 { get; set; }
        public DateTime Date10 { get; set; }
        public DateTime StartDate1 { get; set; }
        public DateTime StartDate2 { get; set; }
        public DateTime StartDate3 { get; set; }
        public DateTime StartDate4 { get; set; }
        public DateTime StartDate5 { get; set; }
        public DateTime StartDate6 { get; set; }
        public DateTime StartDate7 { get; set; }
        public DateTime StartDate8 { get; set; }
        public DateTime StartDate9 { get; set; }
        public DateTime StartDate10 { get; set; }
        public DateTime FinishDate1 { get; set; }
        public DateTime FinishDate2 { get; set; }
        public DateTime FinishDate3 { get; set; }
        public DateTime FinishDate4 { get; set; }
        public DateTime FinishDate5 { get; set; }
        public DateTime FinishDate6 { get; set; }
        public DateTime FinishDate7 { get; set; }
        public DateTime FinishDate8 { get; set; }
        public DateTime FinishDate9 { get; set; }
        public DateTime FinishDate10 { get; set; }
        /// <summary>
        /// DurationType uses the model's own TaskTimeUnitType, while DurationTimeUnitType below
        /// holds the Aspose.Tasks TimeUnitType; both are stored, and nothing here converts one into
        /// the other.
        /// </summary>
        public TaskTimeUnitType DurationType { get; set; }
        /// <summary>
        /// From here on the members are internal and not part of ITask, so the host never reads
        /// them.
        /// </summary>
        internal bool TaskModeInternal { get; set; }
        /// <summary>
        /// Evaluation flags are plain booleans that start false on a new TaskNode; nothing in this
        /// class sets or clears them, so their meaning comes only from the passes that use them.
        /// </summary>
        internal bool DependencyEvaluated { get; set; }
        internal bool SummaryEvaluted { get; set; }
        internal bool ChildrenEvaluated_Dates { get; set; }
        internal bool ChildrenEvaluated_LateDates { get; set; }
        internal bool ParentDatesInitialized { get; set; }
        internal bool SummaryCriticalEvaluted { get; set; }
        internal bool SummaryEarlyEvaluted { get; set; }
        internal bool PredecessorMoved { get; set; }
        internal bool CriticalPredEvaluated { get; set; }
        internal bool CriticalSuccEvaluated { get; set; }
        internal bool ALAPSuccEvaluated { get; set; }
        internal bool AsLateAsPossibleEvaluated { get; set; }
        /// <summary>
        /// Durations kept in the Aspose.Tasks Duration type, each with a public double counterpart
        /// further down.
        /// </summary>
        internal Duration DurationInternal { get; set; }
        /// <summary>
        /// DurationOriginalInternal and DeterministicDurationInternal are separate stores beside
        /// DurationInternal, so assigning a new current duration leaves them as they were.
        /// </summary>
        internal Duration DurationOriginalInternal { get; set; }
        internal Duration DeterministicDurationInternal { get; set; }
        internal Duration DurationActualInternal { get; set; }
        internal Duration ActualWorkInternal { get; set; }
        internal Duration WorkInternal { get; set; }
        internal Duration RegularWorkInternal { get; set; }
        internal Duration RemainingWorkInternal { get; set; }
        internal Duration RemainingDurationInternal { get; set; }
        internal Duration FreeSlackDurationInternal { get; set; }
        internal Duration TotalSlackDurationInternal { get; set; }
        internal Duration DurationInternal1 { get; set; }
        internal Duration DurationInternal2 { get; set; }
        internal Duration DurationInternal3 { get; set; }
        internal Duration DurationInternal4 { get; set; }
        internal Duration DurationInternal5 { get; set; }
        internal Duration DurationInternal6 { get; set; }
        internal Duration DurationInternal7 { get; set; }
        internal Duration DurationInternal8 { get; set; }
        internal Duration DurationInternal9 { get; set; }
        internal Duration DurationInternal10 { get; set; }
        /// <summary>
        /// One TimeUnitType per stored duration, held beside the matching Unit string; nothing here
        /// keeps the two in step.
        /// </summary>
        internal TimeUnitType DurationTimeUnitType { get; set; }
        internal TimeUnitType ActualDurationTimeUnitType { get; set; }
        internal TimeUnitType ActualWorkTimeUnitType { get; set; }
        internal TimeUnitType WorkTimeUnitType { get; set; }
        internal TimeUnitType RegularWorkTimeUnitType { get; set; }
        internal TimeUnitType RemainingWorkTimeUnitType { get; set; }
        internal TimeUnitType RemainingDurationTimeUnitType { get; set; }
        internal TimeUnitType FreeSlackDurationTimeUnitType { get; set; }
        internal TimeUnitType TotalSlackDurationTimeUnitType { get; set; }
        /// <summary>
        /// TaskType resolves to the enum declared in this namespace rather than the one imported
        /// from Aspose.Tasks, because types of the enclosing namespace take precedence over using
        /// directives.
        /// </summary>
        internal TaskType TaskTypeInternal { get; set; }
        internal ConstraintType ConstraintTypeInternal { get; set; }
        internal EarnedValueMethodType EarnedValueMethodInternal { get; set; }
        internal CostAccrualType FixedCostAccrualInternal { get; set; }
        /// <summary>
        /// Resources may hold null entries, which ResourceNames skips; Dispose clears this list but
        /// leaves the resource value lists below untouched.
        /// </summary>
        internal List<Resource> Resources { get; set; }
        internal List<double> ResourceUnitsList { get; set; }
        internal List<double> ResourceWorkHoursList { get; set; }
        internal List<double> ResourceOvertimeWorkHoursList { get; set; }
        internal List<decimal> ResourceCostList { get; set; }
        /// <summary>
        /// Each relationship kind is kept both as a full list and as an Active list. They are
        /// separate properties, and this class never fills one from the other, so code that edits a
        /// full list must update its Active counterpart itself.
        /// </summary>
        internal List<int> SuccessorUidList { get; set; }
        internal List<int> ActiveSuccessorUidList { get; set; }
        internal List<int> PredecessorIDList { get; set; }
        internal List<int> PredecessorUidList { get; set; }
        internal List<int> ActivePredecessorUidList { get; set; }
        /// <summary>
        /// Child links are stored here and the parent link in ParentID and ParentUid; the two
        /// directions are kept separately, with no consistency check in this class.
        /// </summary>
        internal List<int> ChildrenUidList { get; set; }
        internal List<int> ActiveChildrenUidList { get; set; }
        /// <summary>
        /// RelationshipInfo lists sit beside the Uid lists of the same kind; nothing here keeps a
        /// Uid list and its info list the same length or order.
        /// </summary>
        internal List<RelationshipInfo> SuccessorInfoList { get; set; }
        internal List<RelationshipInfo> ActiveSuccessorInfoList { get; set; }
        internal List<RelationshipInfo> PredecessorInfoList { get; set; }
        internal List<RelationshipInfo> ActivePredecessorInfoList { get; set; }
        public double Duration => DurationInternal.ToDouble();
        public double DurationOriginal => DurationOriginalInternal.ToDouble();
        public double DeterministicDuration => DeterministicDurationInternal.ToDouble();
        public double DurationActual => DurationActualInternal.ToDouble();
        public double Work => WorkInternal.ToDouble();
        public double ActualWork => ActualWorkInternal.ToDouble();
        public double RegularWork => RegularWorkInternal.ToDouble();
        public double RemainingWork => RemainingWorkInternal.ToDouble();
        public double RemainingDuration => RemainingDurationInternal.ToDouble();
        public double FreeSlackDuration => FreeSlackDurationInternal.ToDouble();
        public double TotalSlackDuration => TotalSlackDurationInternal.ToDouble();
        public double Duration1 => DurationInternal1.ToDouble();
        public double Duration2 => DurationInternal2.ToDouble();
        public double Duration3 => DurationInternal3.ToDouble();
        public double Duration4 => DurationInternal4.ToDouble();
        public double Duration5 => DurationInternal5.ToDouble();
        public double Duration6 => DurationInternal6.ToDouble();
        public double Duration7 => DurationInternal7.ToDouble();
        public double Duration8 => DurationInternal8.ToDouble();
        public double Duration9 => DurationInternal9.ToDouble();
        public double Duration10 => DurationInternal10.ToDouble();
        /// <summary>
        /// IsElapsed follows the current DurationInternal, not DurationOriginalInternal, so
        /// assigning a new current duration decides its value.
        /// </summary>
        public bool IsElapsed => DurationInternal.IsElapsed;
        public TaskType TaskType => TaskTypeInternal;
        public ConstraintType ConstraintType => ConstraintTypeInternal;
        public EarnedValueMethodType EarnedValueMethod => EarnedValueMethodInternal;
        /// <summary>
        /// Converted on each read from the stored Aspose.Tasks CostAccrualType through
        /// Utility.ConvertFixedCostAccrualFromAspose, so ITask carries FixedCostAccrualType instead
        /// of the Aspose type.
        /// </summary>
        public FixedCostAccrualType FixedCostAccrual => Utility.ConvertFixedCostAccrualFromAspose(FixedCostAccrualInternal);
        /// <summary>
        /// TaskMode maps the stored bool through Utility.ConvertIsManual; Mode returns that same
        /// result under a second name.
        /// </summary>
        public TaskCalcMode TaskMode => Utility.ConvertIsManual(TaskModeInternal);
        public TaskCalcMode Mode => TaskMode;
        /// <summary>
        /// Delay and AdditionalCost are read-only aliases that return the simulated values
        /// unchanged.
        /// </summary>
        public double Delay => SimulatedDelay;
        public decimal AdditionalCost => SimulatedAdditionalCost;
        /// <summary>
        /// Each name is read from an Aspose.Tasks Resource with Get(Rsc.Name). Null entries are
        /// skipped and names are joined with a bare comma, e.g. resources named A and B plus a null
        /// entry give "A,B". An empty list gives an empty string.
        /// </summary>
        public string ResourceNames => string.Join(",", Resources.Where(r => r != null).Select(r => r.Get(Rsc.Name)));
        public string PredecessorUids => PredecessorUidDisplay;
        public string SuccessorUids => SuccessorUidDisplay;

        /// <summary>
        /// Only Resources is emptied, and the null-conditional call does nothing when the list was
        /// never set. The other lists and the Resource objects themselves are left as they are, and
        /// a second call just clears an empty list.
        /// </summary>
        public void Dispose()
        {
            Resources?.Clear();
        }
    }

    /// <summary>
    /// A task of the schedule model as the host reads it.
    /// </summary>
    public interface ITask : IDisposable
    {
        /// <summary>
        /// Every member is get-only, so code holding an ITask cannot change a task without casting
        /// to TaskNode, whose setters are public.
        /// </summary>
        int Index { get; }
        int ID { get; }
        int UniqueID { get; }
        int DeterministicProgress { get; }
        int CalendarUid { get; }
        int PercentComplete { get; }
        int PercentWorkComplete { get; }
        int PhysicalPercentComplete { get; }
        int Priority { get; }
        int OutlineLevel { get; }
        int ParentID { get; }
        int ParentUid { get; }
        string Name { get; }
        string Guid { get; }
        string Calendar { get; }
        string DurationUnit { get; }
        string ActualDurationUnit { get; }
        string ActualWorkUnit { get; }
        string RegularWorkUnit { get; }
        string RemainingDurationUnit { get; }
        string FreeSlackDurationUnit { get; }
        string TotalSlackDurationUnit { get; }
        string RemainingWorkUnit { get; }
        string WorkUnit { get; }
        string SuccessorDisplay { get; }
        string SuccessorUidDisplay { get; }
        string PredecessorDisplay { get; }
        string PredecessorUidDisplay { get; }
        string OutlineNumber { get; }
        string SummaryName { get; }
        string ActivityId { get; }
        string ProjectId { get; }
        string DurationUnit1 { get; }
        string DurationUnit2 { get; }
        string DurationUnit3 { get; }
        string DurationUnit4 { get; }
        string DurationUnit5 { get; }
        string DurationUnit6 { get; }
        string DurationUnit7 { get; }
        string DurationUnit8 { get; }
        string DurationUnit9 { get; }
        string DurationUnit10 { get; }
        string Text1 { get; }
        string Text2 { get; }
        string Text3 { get; }
        string Text4 { get; }
        string Text5 { get; }
        string Text6 { get; }
        string Text7 { get; }
        string Text8 { get; }
        string Text9 { get; }
        string Text10 { get; }
        string Text11 { get; }
        string Text12 { get; }
        string Text13 { get; }
        string Text14 { get; }
        string Text15 { get; }
        string Text16 { get; }
        string Text17 { get; }
        string Text18 { get; }
        string Text19 { get; }
        string Text20 { get; }
        string Text21 { get; }
        string Text22 { get; }
        string Text23 { get; }
        string Text24 { get; }
        string Text25 { get; }
        string Text26 { get; }
        string Text27 { get; }
        string Text28 { get; }
        string Text29 { get; }
        string Text30 { get; }
        bool IsCriticalOriginal { get; }
        bool IsCriticalCalculated { get; }
        bool IsSummary { get; }
        bool IsMilestone { get; }
        bool HasNoDuration { get; }
        bool IsActive { get; }
        bool IsExternal { get; }
        bool IgnoreResourceCalendar { get; }
        bool LevelAssignments { get; }
        bool LevelingCanSplit { get; }
        bool IsOverallocated { get; }
        bool IsRecurring { get; }
        bool IsSubprojectReadOnly { get; }
        bool IsRollup { get; }
        bool HasResources { get; }
        bool IsEffortDriven { get; }
        bool IsEstimated { get; }
        bool ActualIsElapsed { get; }
        bool ActualIsEstimated { get; }
        bool Flag1 { get; }
        bool Flag2 { get; }
        bool Flag3 { get; }
        bool Flag4 { get; }
        bool Flag5 { get; }
        bool Flag6 { get; }
        bool Flag7 { get; }
        bool Flag8 { get; }
        bool Flag9 { get; }
        bool Flag10 { get; }
        bool Flag11 { get; }
        bool Flag12 { get; }
        bool Flag13 { get; }
        bool Flag14 { get; }
        bool Flag15 { get; }
        bool Flag16 { get; }
        bool Flag17 { get; }
        bool Flag18 { get; }
        bool Flag19 { get; }
        bool Flag20 { get; }
        double ActualDurationTotalHours { get; }
        double CV { get; }
        double SimulatedDuration { get; }
        double SimulatedDurationTotalHours { get; }
        double SimulatedDelay { get; }
        double TotalSlack { get; }
        double CriticalIndex { get; }
        decimal ActualCost { get; }
        decimal FixedCost { get; }
        decimal Cost { get; }
        decimal RemainingCost { get; }
        decimal WorkHours { get; }
        decimal OvertimeWorkHours { get; }
        decimal CostOriginal { get; }
        decimal SimulatedCost { get; }
        decimal SimulatedAdditionalCost { get; }
        decimal Cost1 { get; }
        decimal Cost2 { get; }
        decimal Cost3 { get; }
        decimal Cost4 { get; }
        decimal Cost5 { get; }
        decimal Cost6 { get; }
        decimal Cost7 { get; }
        decimal Cost8 { get; }
        decimal Cost9 { get; }
        decimal Cost10 { get; }
        decimal Number1 { get; }
        decimal Number2 { get; }
        decimal Number3 { get; }
        decimal Number4 { get; }
        decimal Number5 { get; }
        decimal Number6 { get; }
        decimal Number7 { get; }
        decimal Number8 { get; }
        decimal Number9 { get; }
        decimal Number10 { get; }
        decimal Number11 { get; }
        decimal Number12 { get; }
        decimal Number13 { get; }
        decimal Number14 { get; }
        decimal Number15 { get; }
        decimal Number16 { get; }
        decimal Number17 { get; }
        decimal Number18 { get; }
        decimal Number19 { get; }
        decimal Number20 { get; }
        DateTime StartDate { get; }
        DateTime FinishDate { get; }
        DateTime ActualStartDate { get; }
        DateTime ActualFinishDate { get; }
        DateTime Created { get; }
        DateTime Resume { get; }
        DateTime ConstraintDate { get; }
        DateTime EarlyStart { get; }
        DateTime EarlyFinish { get; }
        DateTime LateStart { get; }
        DateTime LateFinish { get; }
        DateTime EarlyStartOriginal { get; }
        DateTime EarlyFinishOriginal { get; }
        DateTime LateStartOriginal { get; }
        DateTime LateFinishOriginal { get; }
        DateTime StartDateOriginal { get; }
        DateTime FinishDateOriginal { get; }
        DateTime DeterministicStartDate { get; }
        DateTime DeterministicFinishDate { get; }
        DateTime Date1 { get; }
        DateTime Date2 { get; }
        DateTime Date3 { get; }
        DateTime Date4 { get; }
        DateTime Date5 { get; }
        DateTime Date6 { get; }
        DateTime Date7 { get; }
        DateTime Date8 { get; }
        DateTime Date9 { get; }
        DateTime Date10 { get; }
        DateTime StartDate1 { get; }
        DateTime StartDate2 { get; }
        DateTime StartDate3 { get; }
        DateTime StartDate4 { get; }
        DateTime StartDate5 { get; }
        DateTime StartDate6 { get; }
        DateTime StartDate7 { get; }
        DateTime StartDate8 { get; }
        DateTime StartDate9 { get; }
        DateTime StartDate10 { get; }
        DateTime FinishDate1 { get; }
        DateTime FinishDate2 { get; }
        DateTime FinishDate3 { get; }
        DateTime FinishDate4 { get; }
        DateTime FinishDate5 { get; }
        DateTime FinishDate6 { get; }
        DateTime FinishDate7 { get; }
        DateTime FinishDate8 { get; }
        DateTime FinishDate9 { get; }
        DateTime FinishDate10 { get; }
        /// <summary>
        /// DurationType is the only unit given here as an enum, the model's own TaskTimeUnitType;
        /// every other unit reaches the host as a string.
        /// </summary>
        TaskTimeUnitType DurationType { get; }
        /// <summary>
        /// These durations are plain doubles computed in TaskNode from Aspose.Tasks Duration
        /// values, so the host reads numbers rather than Duration objects.
        /// </summary>
        double Duration { get; }
        double DurationOriginal { get; }
        double DeterministicDuration { get; }
        double DurationActual { get; }
        double Work { get; }
        double ActualWork { get; }
        double RegularWork { get; }
        double RemainingWork { get; }
        double RemainingDuration { get; }
        double FreeSlackDuration { get; }
        double TotalSlackDuration { get; }
        double Duration1 { get; }
        double Duration2 { get; }
        double Duration3 { get; }
        double Duration4 { get; }
        double Duration5 { get; }
        double Duration6 { get; }
        double Duration7 { get; }
        double Duration8 { get; }
        double Duration9 { get; }
        double Duration10 { get; }
        bool IsElapsed { get; }
        TaskType TaskType { get; }
        ConstraintType ConstraintType { get; }
        EarnedValueMethodType EarnedValueMethod { get; }
        FixedCostAccrualType FixedCostAccrual { get; }
        /// <summary>
        /// In TaskNode, Mode returns exactly what TaskMode returns.
        /// </summary>
        TaskCalcMode TaskMode { get; }
        TaskCalcMode Mode { get; }
        double Delay { get; }
        decimal AdditionalCost { get; }
        /// <summary>
        /// ResourceNames is built on each read, while PredecessorUids and SuccessorUids return
        /// stored text; none of them is a live collection.
        /// </summary>
        string ResourceNames { get; }
        string PredecessorUids { get; }
        string SuccessorUids { get; }
    }

    /// <summary>
    /// The tasks of the schedule model, in outline order.
    /// </summary>
    public interface ITasks : System.Collections.IEnumerable, IDisposable
    {
        ITask Item(int p_Index);
        /// <summary>
        /// The indexer takes the same index argument as Item. It is renamed TaskAt because an
        /// indexer's default name is Item, which would clash with the Item method declared above.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("TaskAt")] ITask this[int p_Index] { get; }
        /// <summary>
        /// Looks a task up by its UniqueID, a number that TaskNode stores separately from its
        /// Index.
        /// </summary>
        ITask ItemByUniqueID(int p_UniqueID);
        /// <summary>
        /// Count and the non-generic IEnumerable are the ways to walk all tasks; foreach over an
        /// ITasks yields object, so each item needs a cast to ITask.
        /// </summary>
        int Count { get; }
    }
}
