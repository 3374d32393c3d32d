/*
 * Describes one schedule audit finding: the task it concerns, the issue type, the flagged value
 * and field contents, and an optional related task.
 */
namespace Galvator.Risk.Schedule
{
	public class ScheduleAuditNode
	{
		public int UniqueID { get; set; }
		public int ID { get; set; }
		public string Name { get; set; }
		public AuditIssueType IssueType { get; set; }
		public string Value { get; set; }
		public string FieldContents { get; set; }
		public int? RelatedTaskID { get; set; }
		public string RelatedTaskName { get; set; }
	}
}
