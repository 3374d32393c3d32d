using System;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRAProbabilisticReportOptionsDialog
    {
        #region events
        /// <summary>
        /// Handlers store the current options as defaults or reload them.
        /// </summary>
        event EventHandler SetAsDefaults;
        event EventHandler ResetToDefaults;
        #endregion
        #region methods
        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_ReportSettings"></param>
        void SetDialogState(ReportSettings p_ReportSettings);

        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_ReportSettings"></param>
        void GetDialogState(ref ReportSettings p_ReportSettings);
        #endregion
    }
}
