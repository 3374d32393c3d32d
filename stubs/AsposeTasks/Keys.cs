// Stands in for Aspose.Tasks: typed property keys (Tsk, Prj, Asn, Rsc) and the property bag every schedule object keeps.
using System;
using System.Collections.Generic;

namespace Aspose.Tasks
{
    public sealed class TaskKey { }
    public sealed class PrjKey { }
    public sealed class AsnKey { }
    public sealed class RscKey { }

    public abstract class KeyBase<TOwner>
    {
        internal readonly string Name;
        internal KeyBase(string p_Name) { Name = p_Name; }
        internal abstract Type ValueType { get; }
        public override string ToString() => Name;
    }

    public sealed class Key<T, TOwner> : KeyBase<TOwner>
    {
        internal Key(string p_Name) : base(p_Name) { }
        internal override Type ValueType => typeof(T);
    }

    /// <summary>Values by key. Get&lt;T&gt; with a key of another value type converts the value (an enum by member
    /// name, else by number), as the engine reads some values through its own enums of the same names.</summary>
    public abstract class PropertyHolder<TOwner>
    {
        private readonly Dictionary<KeyBase<TOwner>, object> m_Values = new Dictionary<KeyBase<TOwner>, object>();

        public T Get<T>(Key<T, TOwner> p_Key) => (T)ConvertValue(GetRaw(p_Key), typeof(T));
        public T Get<T>(KeyBase<TOwner> p_Key) => (T)ConvertValue(GetRaw(p_Key), typeof(T));
        public void Set<T>(Key<T, TOwner> p_Key, T p_Value) => m_Values[p_Key] = p_Value;
        internal void SetRaw(KeyBase<TOwner> p_Key, object p_Value) => m_Values[p_Key] = p_Value;
        internal bool Has(KeyBase<TOwner> p_Key) => m_Values.ContainsKey(p_Key);
        internal virtual object DefaultValue(KeyBase<TOwner> p_Key) => null;

        internal object GetRaw(KeyBase<TOwner> p_Key)
        {
            return m_Values.TryGetValue(p_Key, out object value) ? value : DefaultValue(p_Key) ?? DefaultOf(p_Key.ValueType);
        }

        private static object DefaultOf(Type p_Type) => p_Type.IsValueType ? Activator.CreateInstance(p_Type) : null;

        internal static object ConvertValue(object p_Value, Type p_Type)
        {
            if (p_Value == null) return DefaultOf(p_Type);
            if (p_Type.IsInstanceOfType(p_Value)) return p_Value;
            if (p_Value is NullableBool nb) p_Value = nb.Value;
            if (p_Type == typeof(NullableBool)) return new NullableBool(Convert.ToBoolean(p_Value));
            if (p_Type.IsEnum)
            {
                string name = p_Value is Enum ? p_Value.ToString() : null;
                if (name != null && Enum.IsDefined(p_Type, name)) return Enum.Parse(p_Type, name);
                return Enum.ToObject(p_Type, Convert.ToInt32(p_Value));
            }
            if (p_Value is Duration d && p_Type == typeof(TimeSpan)) return d.TimeSpan;
            return Convert.ChangeType(p_Value, p_Type);
        }
    }

    public static class Tsk
    {
        private static Key<T, TaskKey> K<T>(string n) => new Key<T, TaskKey>(n);
        public static readonly Key<int, TaskKey> Uid = K<int>("UID"), Id = K<int>("ID"), PercentComplete = K<int>("PercentComplete"),
            OutlineLevel = K<int>("OutlineLevel"), Priority = K<int>("Priority"), PercentWorkComplete = K<int>("PercentWorkComplete"),
            PhysicalPercentComplete = K<int>("PhysicalPercentComplete");
        public static readonly Key<string, TaskKey> Name = K<string>("Name"), OutlineNumber = K<string>("OutlineNumber"),
            SubprojectName = K<string>("SubprojectName"), Guid = K<string>("GUID"), ActivityId = K<string>("ActivityId");
        public static readonly Key<Duration, TaskKey> Duration = K<Duration>("Duration"), ActualDuration = K<Duration>("ActualDuration"),
            RemainingDuration = K<Duration>("RemainingDuration"), Work = K<Duration>("Work"), ActualWork = K<Duration>("ActualWork"),
            RegularWork = K<Duration>("RegularWork"), RemainingWork = K<Duration>("RemainingWork"), OvertimeWork = K<Duration>("OvertimeWork");
        public static readonly Key<DateTime, TaskKey> Start = K<DateTime>("Start"), Finish = K<DateTime>("Finish"),
            ConstraintDate = K<DateTime>("ConstraintDate"), EarlyStart = K<DateTime>("EarlyStart"), EarlyFinish = K<DateTime>("EarlyFinish"),
            LateStart = K<DateTime>("LateStart"), LateFinish = K<DateTime>("LateFinish"), ActualStart = K<DateTime>("ActualStart"),
            ActualFinish = K<DateTime>("ActualFinish"), Created = K<DateTime>("CreateDate"), Resume = K<DateTime>("Resume");
        public static readonly Key<bool, TaskKey> IsSummary = K<bool>("Summary"), IsSubproject = K<bool>("IsSubproject"),
            IsExternalTask = K<bool>("ExternalTask");
        public static readonly Key<NullableBool, TaskKey> IsManual = K<NullableBool>("Manual"), IsActive = K<NullableBool>("Active"),
            IsCritical = K<NullableBool>("Critical"), IsMilestone = K<NullableBool>("Milestone"),
            IgnoreResourceCalendar = K<NullableBool>("IgnoreResourceCalendar"), LevelAssignments = K<NullableBool>("LevelAssignments"),
            LevelingCanSplit = K<NullableBool>("LevelingCanSplit"), IsOverallocated = K<NullableBool>("OverAllocated"),
            IsRecurring = K<NullableBool>("Recurring"), IsSubprojectReadOnly = K<NullableBool>("IsSubprojectReadOnly"),
            IsRollup = K<NullableBool>("Rollup"), IsEffortDriven = K<NullableBool>("EffortDriven"), IsEstimated = K<NullableBool>("Estimated");
        public static readonly Key<ConstraintType, TaskKey> ConstraintType = K<ConstraintType>("ConstraintType");
        public static readonly Key<TaskType, TaskKey> Type = K<TaskType>("Type");
        public static readonly Key<TimeUnitType, TaskKey> DurationFormat = K<TimeUnitType>("DurationFormat");
        public static readonly Key<Calendar, TaskKey> Calendar = K<Calendar>("Calendar");
        public static readonly Key<decimal, TaskKey> Cost = K<decimal>("Cost"), ActualCost = K<decimal>("ActualCost"),
            RemainingCost = K<decimal>("RemainingCost");
        public static readonly Key<double, TaskKey> FixedCost = K<double>("FixedCost"), CV = K<double>("CV");
        public static readonly Key<TimeSpan, TaskKey> FreeSlackTimeSpan = K<TimeSpan>("FreeSlack"), TotalSlackTimeSpan = K<TimeSpan>("TotalSlack");
        public static readonly Key<EarnedValueMethodType, TaskKey> EarnedValueMethod = K<EarnedValueMethodType>("EarnedValueMethod");
        public static readonly Key<CostAccrualType, TaskKey> FixedCostAccrual = K<CostAccrualType>("FixedCostAccrual");
    }

    public static class Prj
    {
        public static readonly Key<string, PrjKey> Name = new Key<string, PrjKey>("Name"), CurrencySymbol = new Key<string, PrjKey>("CurrencySymbol");
        public static readonly Key<TimeUnitType, PrjKey> DurationFormat = new Key<TimeUnitType, PrjKey>("DurationFormat");
        public static readonly Key<bool, PrjKey> ShowProjectSummaryTask = new Key<bool, PrjKey>("ShowProjectSummaryTask");
        public static readonly Key<NullableBool, PrjKey> ScheduleFromStart = new Key<NullableBool, PrjKey>("ScheduleFromStart");
        public static readonly Key<Calendar, PrjKey> Calendar = new Key<Calendar, PrjKey>("Calendar");
    }

    public static class Asn
    {
        public static readonly Key<WorkContourType, AsnKey> WorkContour = new Key<WorkContourType, AsnKey>("WorkContour");
        public static readonly Key<Resource, AsnKey> Resource = new Key<Resource, AsnKey>("Resource");
        public static readonly Key<Duration, AsnKey> Work = new Key<Duration, AsnKey>("Work"), OvertimeWork = new Key<Duration, AsnKey>("OvertimeWork");
        public static readonly Key<double, AsnKey> Units = new Key<double, AsnKey>("Units");
        public static readonly Key<decimal, AsnKey> Cost = new Key<decimal, AsnKey>("Cost");
    }

    public static class Rsc
    {
        private static Key<T, RscKey> K<T>(string n) => new Key<T, RscKey>(n);
        public static readonly Key<int, RscKey> Uid = K<int>("UID"), Id = K<int>("ID");
        public static readonly Key<string, RscKey> Name = K<string>("Name"), MaterialLabel = K<string>("MaterialLabel"),
            Initials = K<string>("Initials"), Group = K<string>("Group"), Code = K<string>("Code");
        public static readonly Key<ResourceType, RscKey> Type = K<ResourceType>("Type");
        public static readonly Key<double, RscKey> MaxUnits = K<double>("MaxUnits");
        public static readonly Key<decimal, RscKey> StandardRate = K<decimal>("StandardRate"), OvertimeRate = K<decimal>("OvertimeRate"),
            CostPerUse = K<decimal>("CostPerUse");
        public static readonly Key<CostAccrualType, RscKey> AccrueAt = K<CostAccrualType>("AccrueAt");
        public static readonly Key<Calendar, RscKey> Calendar = K<Calendar>("Calendar");
        public static readonly Key<Duration, RscKey> Work = K<Duration>("Work");
        public static readonly Key<decimal, RscKey> Cost = K<decimal>("Cost");
        public static readonly Key<DateTime, RscKey> Start = K<DateTime>("Start"), Finish = K<DateTime>("Finish");
    }

    /// <summary>A yes/no that may be unset (read as false).</summary>
    public struct NullableBool
    {
        public NullableBool(bool p_Value) { Value = p_Value; }
        /// <summary>
        /// This stub has no IsDefined, so a false that was read cannot be told apart from a value
        /// never set, while Aspose.Tasks' NullableBool reports that through IsDefined.
        /// </summary>
        public bool Value { get; }
        public static implicit operator NullableBool(bool p_Value) => new NullableBool(p_Value);
        public static explicit operator bool(NullableBool p_Value) => p_Value.Value;
        public override string ToString() => Value.ToString();
    }
}
