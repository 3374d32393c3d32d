using System;
using Main = Galvator.Risk.Main;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Configuration of the import changes preview dialog.
    /// </summary>
    public class SRAImportChangesDialogConfiguration
    {
        /// <summary>
        /// The grids' columns: the updated tasks one row per changed column (the task, the column, its value before and
        /// after), the created and deleted tasks their ID and name.
        /// </summary>
        public SRAImportChangesDialogConfiguration()
        {
            UpdatedTasksFields = new Main.RiskFieldInfoCollection("UpdatedTasks", "Updated Tasks");
            foreach (var f in new[] { "TaskUniqueID|ID", "TaskName|Task", "ColumnName|Column", "ValueBefore|Before", "ValueAfter|After" })
                UpdatedTasksFields.Add(new Main.RiskFieldInfo(f.Split('|')[0], f.Split('|')[1]));
            CreatedTasksFields = new Main.RiskFieldInfoCollection("CreatedTasks", "Created Tasks");
            DeletedTasksFields = new Main.RiskFieldInfoCollection("DeletedTasks", "Deleted Tasks");
            foreach (var f in new[] { "UniqueID|ID", "Name|Task" })
            {
                CreatedTasksFields.Add(new Main.RiskFieldInfo(f.Split('|')[0], f.Split('|')[1]));
                DeletedTasksFields.Add(new Main.RiskFieldInfo(f.Split('|')[0], f.Split('|')[1]));
            }
        }

        #region Public Properties

        /// <summary>
        /// Gets or sets the number of created tasks.
        /// </summary>
        public int NumCreatedTasks { get; set; }

        /// <summary>
        /// Gets or sets the number of deleted tasks.
        /// </summary>
        public int NumDeletedTasks { get; set; }

        /// <summary>
        /// Gets or sets the number of updated tasks.
        /// </summary>
        public int NumUpdatedTasks { get; set; }

        /// <summary>
        /// Gets or sets the current display mode.
        /// </summary>
        public SRAImportChangesPreviewDialogDisplayMode DisplayMode { get; set; }

        /// <summary>
        /// Gets or sets the created tasks fields.
        /// </summary>
        public Main.RiskFieldInfoCollection CreatedTasksFields { get; set; }

        /// <summary>
        /// Gets or sets the deleted tasks fields.
        /// </summary>
        public Main.RiskFieldInfoCollection DeletedTasksFields { get; set; }

        /// <summary>
        /// Gets or sets the updated tasks fields.
        /// </summary>
        public Main.RiskFieldInfoCollection UpdatedTasksFields { get; set; }

        /// <summary>
        /// Gets the fields configuration for the selected <see cref="DisplayMode"/>.
        /// </summary>
        public Main.RiskFieldInfoCollection ActiveFields => GetFieldsByDisplayMode(DisplayMode);

        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the fields for the given display mode.
        /// </summary>
        public Main.RiskFieldInfoCollection GetFieldsByDisplayMode(SRAImportChangesPreviewDialogDisplayMode p_DisplayMode)
        {
            // ActiveFields goes through this switch, so a display mode with no case here throws
            // rather than returning another mode's fields.
            switch (p_DisplayMode)
            {
                case SRAImportChangesPreviewDialogDisplayMode.CreatedTasks:
                    // Returns whatever was assigned, which is null when the caller never set the
                    // collection for this mode.
                    return CreatedTasksFields;

                case SRAImportChangesPreviewDialogDisplayMode.DeletedTasks:
                    return DeletedTasksFields;

                case SRAImportChangesPreviewDialogDisplayMode.UpdatedTasks:
                    return UpdatedTasksFields;

                default:
                    // The exception names DisplayMode even when the value came from the parameter,
                    // so the reported name may not match the argument passed.
                    throw new ArgumentOutOfRangeException(nameof(DisplayMode));
            }
        }

        #endregion
    }
}
