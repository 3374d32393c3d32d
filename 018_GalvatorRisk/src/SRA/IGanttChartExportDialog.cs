using Galvator.DT.Reporting;
namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface IGanttChartExportDialog
    {
        /// <summary>
        /// Set the dialog state
        /// </summary>
        /// <param name="p_GanttOptions"></param>
        /// <param name="p_PageSettings"></param>
        void SetDialogState(GanttOptions p_GanttOptions, SRAReportPreviewPageSettings p_PageSettings);

        /// <summary>
        /// Get the state from the dialog
        /// </summary>
        /// <param name="p_PageSettings"></param>
        /// <param name="p_SRAGanttReport"></param>
        void GetDialogState(SRAReportPreviewPageSettings p_PageSettings, ref DXReportObject p_SRAGanttReport);
    }
}
