using System;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRACopySpecialDialog
    {
        /// <summary>
        /// Fired when the Set As Defaults button is clicked
        /// </summary>
        event EventHandler SetAsDefaults;

        /// <summary>
        /// Fired when the Resets To Default button is clicked
        /// </summary>
        event EventHandler ResetToDefaults;

        #region methods
        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_Settings"></param>
        void SetDialogState(CopySettings p_Settings);

        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_Settings"></param>
        void GetDialogState(CopySettings p_Settings);
        #endregion
    }
}
