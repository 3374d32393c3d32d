using System;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRASettingsDialog
    {
        /// <summary>
        /// Fired when the Set As Defaults button is clicked
        /// </summary>
        event EventHandler SetAsDefaults;
        
        /// <summary>
        /// Fired when the Resets To Default button is clicked
        /// </summary>
        event EventHandler ResetToDefaults;

        /// <summary>
        /// Fired when the active tab has changed
        /// </summary>
        event Action<SRASettingsDialogTab> ActiveTabChanged;

        /// <summary>
        /// Gets the dialog configuration.
        /// </summary>
        SRASettingsDialogConfiguration DialogConfiguration { get; }

        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_Settings"></param>
        void SetDialogState(SRASettings p_Settings);

        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_Settings"></param>
        void GetDialogState(SRASettings p_Settings);
    }
}
