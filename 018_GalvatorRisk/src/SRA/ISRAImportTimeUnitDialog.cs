namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface ISRAImportTimeUnitDialog
    {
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
