using System;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Check out the comments on the ISRAImportSettingsDialog interface.
    /// </summary>
    internal interface ISRAReimportSettingsDialog
    {
        /// <summary>
        /// Gets fired when the user requests to display the Schedule Settings dialog
        /// </summary>
        event EventHandler DisplayScheduleSettingsDialog;

        /// <summary>
        /// The same set and get contract as ISRAImportSettingsDialog.
        /// </summary>
        void SetDialogState(SRAImportSettings p_ImportSettings);
        void GetDialogState(ref SRAImportSettings p_ImportSettings);
    }
}
