/*
 * Runs the Gantt chart export flow. The static Display entry builds the export dialog and a
 * controller around it. It snapshots the Gantt control's timescale count, unit and scroll
 * position, calls DisplayDialog, then puts those view values back and clears the print date
 * limits. DisplayDialog loads stored preview page settings, shows the modal dialog and reads the
 * user's choices back into a report object. It then either writes a PDF after a save-file prompt
 * or sends the report to a printer, and stores the page settings afterwards. The page settings are
 * kept in a field because the print-start handler reads the custom page range from them while
 * printing.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Reporting;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Controls;
using Galvator.Risk.SRA.Forms;
using DevExpress.XtraGantt;
using DevExpress.XtraPrinting;
using DevExpress.XtraReports.UI;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the Gantt chart export dialog.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModalDialogController" />
    internal class GanttChartExportDialogController : AddinModalDialogController
    {
        private readonly IGanttChartExportDialog m_View;
        /// <summary>
        /// Created anew on each DisplayDialog call and also read by
        /// SRAReport_PrintingSystem_StartPrint, which does nothing while this is still null.
        /// </summary>
        private SRAReportPreviewPageSettings m_PreviewPageSettings;

        /// <summary>
        /// Displays the Gantt chart export dialog.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_SRASchedule">The SRA schedule.</param>
        /// <param name="p_ParentForm">The parent form.</param>
        /// <param name="p_ReportDestination">The report destination type.</param>
        /// <param name="p_GanttControl">The Gantt Control.</param>
        /// <returns>
        ///   <c>true</c> if saving was completed without errors; otherwise, <c>false</c>.
        /// </returns>
        internal static bool Display(RiskContext p_Context, SRASchedule p_SRASchedule, Form p_ParentForm, ReportDestinationType p_ReportDestination,
            SRAGanttUserControl p_GanttControl)
        {
            // Only the file-name part of the import location reaches the dialog; a null, empty or
            // whitespace location gives null instead.
            var wbFileName = string.IsNullOrWhiteSpace(p_SRASchedule.ImportSettings.FileLocation) ? null : Path.GetFileName(p_SRASchedule.ImportSettings.FileLocation);
            using (var dialog = new GanttChartExportDialog(p_Context, p_GanttControl, p_ReportDestination, wbFileName))
            {
                var dialogController = new GanttChartExportDialogController(p_Context, dialog);
                // export dialog changes the timescale count, unit and scroll position, so we need to restore it
                var previousTimeScaleCount = p_GanttControl.GanttTimeRulerCount;
                var previousGanttTimeRulerUnit = p_GanttControl.GanttTimeRulerUnit;
                // The scroll snapshot may be null; the restore below is then skipped by the
                // null-conditional call.
                var previousScrollingInfo = p_GanttControl.GetScrollingInfo();

                // The current unit is passed so stored page settings can be restored against it.
                var bRetVal = dialogController.DisplayDialog(p_Context, p_SRASchedule, p_ParentForm, p_ReportDestination, previousGanttTimeRulerUnit);

                // Restoration runs after OK, cancel and every false return alike, but an exception
                // escaping DisplayDialog skips it, since there is no finally block.
                p_GanttControl.GanttTimeRulerCount = previousTimeScaleCount;
                p_GanttControl.GanttTimeRulerUnit = previousGanttTimeRulerUnit;
                previousScrollingInfo?.RestoreScrolling(true);
                ((GanttControl)p_GanttControl.GetGanttChartControl()).OptionsPrint.ChartStartDate = null;
                ((GanttControl)p_GanttControl.GetGanttChartControl()).OptionsPrint.ChartFinishDate = null;
                // Invalidate followed by Update repaints the control at once with the restored
                // timescale and scrolling.
                p_GanttControl.Invalidate();
                p_GanttControl.Update();

                return bRetVal;
            }
        }

        private bool DisplayDialog(RiskContext p_Context, SRASchedule p_Schedule, Form p_ParentForm,
            ReportDestinationType p_ReportDestination, GanttTimescaleUnit p_GanttTimescaleUnit)
        {
            // Restore stored settings
            m_PreviewPageSettings = new SRAReportPreviewPageSettings();
            // Stored settings are reloaded every time the dialog opens, keyed to the timescale
            // unit in use when it was opened.
            m_PreviewPageSettings.RestoreStoredSettings(p_Context, p_GanttTimescaleUnit);

            try
            {
                m_View.SetDialogState(p_Schedule.Settings.GanttChartOptions, m_PreviewPageSettings);
                // Display the dialog form.
                if (Context.DisplayModalDialog(this, p_ParentForm) != DialogResult.OK)
                {
                    // Cancel returns false before any report is built, so nothing is exported and
                    // no settings are stored.
                    return false;
                }
            }
            catch (OperationCanceledException)
            {
                // A cancellation raised while showing the dialog is treated the same as pressing
                // Cancel.
                return false;
            }

            // Save dialog state & create SRA report
            DXReportObject report = null;
            // GetDialogState fills both the page settings and the report; the report is null until
            // this call and is used without a check below.
            m_View.GetDialogState(m_PreviewPageSettings, ref report);

            try
            {
                if (p_ReportDestination == ReportDestinationType.PDF)
                {
                    var ganttChartWindowPdfExtension = p_Context.ResourceString(LocalizedStringCategory.MiscText, "SRA_GanttChartWindow_MiscText_PDFExtension");
                    using (
                        var saveFileDialog = new SaveFileDialog
                        {
                            FileName = report.PrintingSystem.Document.Name
                        })
                    {
                        saveFileDialog.Title = p_Context.ResourceString(LocalizedStringCategory.MiscText, "SRA_GanttChartWindow_MiscText_SavePDFFile");
                        // The filter pairs the localized label with *.pdf, followed by an
                        // all-files entry.
                        saveFileDialog.Filter = ganttChartWindowPdfExtension + @"|*.pdf|All files (*.*)|*.*";

                        // Restore the directory, prior to closing.
                        saveFileDialog.RestoreDirectory = true;

                        if (saveFileDialog.ShowDialog() != DialogResult.OK)
                        {
                            return false;
                        }
                        var o = new PdfExportOptions();
                        // For a custom range, start 3 and end 3 give "3", while start 2 and end 5
                        // give "2-5"; any other pages-to-export type leaves PageRange at its
                        // default.
                        if (m_PreviewPageSettings.PagesToExportType == ReportPagesToExportType.CustomRange)
                        {
                            if (m_PreviewPageSettings.CustomStartPage == m_PreviewPageSettings.CustomEndPage)
                            {
                                o.PageRange = $"{m_PreviewPageSettings.CustomStartPage}";
                            }
                            else
                            {
                                o.PageRange = $"{m_PreviewPageSettings.CustomStartPage}-{m_PreviewPageSettings.CustomEndPage}";
                            }
                        }
                        report.ExportToPdf(saveFileDialog.FileName, o);
                    }
                }
                else if (p_ReportDestination == ReportDestinationType.Print)
                {
                    using (var printTool = new PrintTool(report.PrintingSystem))
                    {
                        // The handler is attached only around PrintDialog, so the custom page
                        // range applies to this print alone and later prints of the same printing
                        // system do not run it.
                        report.PrintingSystem.StartPrint += SRAReport_PrintingSystem_StartPrint;
                        printTool.PrintDialog(p_ParentForm);
                        report.PrintingSystem.StartPrint -= SRAReport_PrintingSystem_StartPrint;
                    }
                }
                else
                {
                    // Any destination other than PDF or Print ends here and the exception is
                    // rethrown to the caller by the general catch below.
                    throw new InvalidOperationException("Unsupported export format.");
                }
            }
            catch (IOException ioex)
            {
                // After the message is shown, execution falls through to storing the settings and
                // returns true.
                Context.DisplayAppException(ioex, "The selected file is beign used by other process.", false);
            }
            catch (Exception eAll)
            {
                throw eAll;
            }

            // Store settings for later restore
            m_PreviewPageSettings.StoreSettings(p_Context);
            // Reached after a finished PDF export, after a print dialog, or after an IOException
            // was reported.
            return true;
        }
        private void SRAReport_PrintingSystem_StartPrint(object sender, PrintDocumentEventArgs e)
        {
            if (m_PreviewPageSettings == null) return;

            // Only a custom range changes the printer settings; for example, start 2 and end 4 set
            // SomePages with FromPage 2 and ToPage 4, and other types keep the printer's own
            // range.
            if (m_PreviewPageSettings.PagesToExportType == ReportPagesToExportType.CustomRange)
            {
                e.PrintDocument.PrinterSettings.PrintRange = PrintRange.SomePages;
                e.PrintDocument.PrinterSettings.FromPage = m_PreviewPageSettings.CustomStartPage;
                e.PrintDocument.PrinterSettings.ToPage = m_PreviewPageSettings.CustomEndPage;
            }
        }

        #region Excluded From Testing

        /// <summary>
        /// Constructs a new controller using its view and model.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_View">The controller's view.</param>
        [ExcludeFromCodeCoverage]
        private GanttChartExportDialogController(RiskContext p_Context, IGanttChartExportDialog p_View) :
            base(p_Context, p_View)
        {
            // The base controller receives the same view; this typed copy is kept so
            // SetDialogState and GetDialogState can be called on it.
            m_View = p_View;
        }

        #endregion
    }
}
