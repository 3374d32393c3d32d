using System;
using System.Collections.Generic;
using Galvator.DT.CoreUI;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRAModelDefinitionDialog
    {
        #region events

        /// <summary>
        /// Fired when the Set As Defaults button is clicked
        /// </summary>
        event EventHandler SetAsDefaults;
        
        /// <summary>
        /// Fired when the Resets To Default button is clicked
        /// </summary>
        event EventHandler ResetToDefaults;

        #endregion
        #region properties
        /// <summary>
        /// Gets the dialog configuration.
        /// </summary>
        SRAModelDefinitionDialogConfiguration DialogConfiguration { get; }
        #endregion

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
