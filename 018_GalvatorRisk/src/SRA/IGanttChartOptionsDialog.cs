namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface IGanttChartOptionsDialog
    {
        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_GanttOptions"></param>
        void SetDialogState(GanttOptions p_GanttOptions);

        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_GanttOptions"></param>
        void GetDialogState(GanttOptions p_GanttOptions);
    }
}
