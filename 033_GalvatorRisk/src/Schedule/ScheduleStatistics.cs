/*
 * Collects counts and attributes that describe a loaded schedule. It also exposes three settings
 * flags, which are looked up through a supplied delegate rather than stored.
 */
namespace Galvator.Risk.Schedule
{
    public class ScheduleStatistics
    {
        /// <summary>
        /// The delegate is kept and called on every read of the flags below.
        /// </summary>
        private readonly SettingsAttributeDelegate m_SettingsDelegate;
        public ScheduleStatistics(SettingsAttributeDelegate p_SettingsDelegate)
        {
            m_SettingsDelegate = p_SettingsDelegate;
        }

        /// <summary>
        /// These flags are re-evaluated on each read, so they reflect the settings at that moment,
        /// not at construction.
        /// </summary>
        public bool PercentCompleteChecked => m_SettingsDelegate.Invoke(SettingsAttribute.UsePercentComplete);
        public bool CalculateCriticalIndexChecked => m_SettingsDelegate.Invoke(SettingsAttribute.CalculateCriticalPath);
        public bool CalculateCostChecked => m_SettingsDelegate.Invoke(SettingsAttribute.CalculateTaskCost);

        /// <summary>
        /// Only code in the same assembly can set this count; callers outside it can only read it.
        /// </summary>
        public int ScheduleAuditIssueCount { get; internal set; }
        public ScheduleType ScheduleType { get; set; }
        public string FileExtension { get; set; }
        public int SummaryCount { get; set; }
        public int TaskCount { get; set; }
        public int ResourceCount { get; set; }
        public int LinkCount { get; set; }
        public int FinishToStartCount { get; set; }
        public int StartToStartCount { get; set; }
        public int FinishToFinishCount { get; set; }
        public int StartToFinishCount { get; set; }
        public int NonFlatWorkContourInProgressCount { get; set; }
        public int InProgressTaskCount { get; set; }
    }
}
