using Main = Galvator.Risk.Main;
namespace Galvator.Risk.SRA;

/// <summary>
/// Configuration to the display of the field list to be displayed in the SRA Schedule Audit dialog.
/// </summary>
public class SRAScheduleAuditDialogConfiguration
{
    #region Public Properties

    /// <summary>
    /// Gets or sets the list of <see cref="Main.RiskFieldInfoCollection"/> to display in the list.
    /// </summary>
    public Main.RiskFieldInfoCollection Fields { get; set; }

    #endregion
}
