using System.Collections.Generic;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRAClearModelDialog
    {
        #region methods
        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_Settings"></param>
        /// <param name="p_VisibleColumns"></param>
        void SetDialogState(TaskTemplateSettings p_Settings, IEnumerable<ColumnNames> p_VisibleColumns);

        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_ReportType"></param>
        void GetDialogState(TaskTemplateSettings p_ReportType);
        #endregion
    }
}
