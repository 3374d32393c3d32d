using System;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRAImportSettingsDialog
    {
        /// <summary>
        /// Gets fired when the user requests to display the Schedule Settings dialog
        /// </summary>
        event EventHandler DisplayScheduleSettingsDialog;
        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_ImportSettings"></param>
        void SetDialogState(SRAImportSettings p_ImportSettings);
        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_ImportSettings"></param>
        void GetDialogState(ref SRAImportSettings p_ImportSettings);
    }
}
