using Main = Galvator.Risk.Main;
namespace Galvator.Risk.SRA;

/// <summary>
/// Configuration to the display of the field list to be displayed in the SRA Schedule Audit dialog.
/// </summary>
public class SRAScheduleAuditDialogConfiguration
{
    /// <summary>
    /// The audit grid's columns: the finding's type (grouped), the task, the value found, the related task, and the
    /// type's general description (shown in reports).
    /// </summary>
    public SRAScheduleAuditDialogConfiguration()
    {
        Fields = new Main.RiskFieldInfoCollection("ScheduleAudit", "Schedule Audit");
        Fields.Add(new Main.RiskFieldInfo("IssueType", "Issue", 0));
        Fields.Add(new Main.RiskFieldInfo("ID", "ID"));
        Fields.Add(new Main.RiskFieldInfo("Name", "Task"));
        Fields.Add(new Main.RiskFieldInfo("Value", "Value"));
        Fields.Add(new Main.RiskFieldInfo("RelatedTaskName", "Related Task"));
        Fields.Add(new Main.RiskFieldInfo("ErrorDescription", "Description") { Visible = false });
    }

    #region Public Properties

    /// <summary>
    /// Gets or sets the list of <see cref="Main.RiskFieldInfoCollection"/> to display in the list.
    /// </summary>
    public Main.RiskFieldInfoCollection Fields { get; set; }

    #endregion
}
