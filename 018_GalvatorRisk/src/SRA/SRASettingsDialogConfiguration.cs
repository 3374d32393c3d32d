using Schedule =Galvator.Risk.Schedule;
namespace Galvator.Risk.SRA;

    /// <summary>
    /// Communication within dialog and UI about what the dialog settings state should be.
    /// </summary>
    public class SRASettingsDialogConfiguration
    {
        /// <summary>
        /// Constructor. Creates a new instance of a <see cref="SRASettingsDialogConfiguration"/> class with the given <paramref name="p_ActiveTab"/>.
        /// </summary>
        /// <param name="p_ActiveTab">Specifies which <see cref="SRASettingsDialogTab"/> will be selected.</param>
        public SRASettingsDialogConfiguration(SRASettingsDialogTab p_ActiveTab)
        {
            // ActiveTab is also settable afterwards; ScheduleType is not set here and keeps its
            // enum default until assigned.
            ActiveTab = p_ActiveTab;
        }

        #region Public Properties

        /// <summary>
        /// Gets or sets which <see cref="SRASettingsDialogTab"/> will be selected.
        /// </summary>
        public SRASettingsDialogTab ActiveTab { get; set; }

        /// <summary>
        /// Gets or sets which <see cref="Schedule.ScheduleType"/> the workbook is set to.
        /// </summary>
        public Schedule.ScheduleType ScheduleType { get; set; }

        #endregion
    }
