using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Forms;
using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the Gantt Chart Options dialog.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModalDialogController" />
    internal class GanttChartOptionsDialogController : AddinModalDialogController
    {
        private readonly IGanttChartOptionsDialog m_View;

        /// <summary>
        /// Displays the SRA Gantt Chart Options dialog.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_SRASchedule">The SRA schedule.</param>
        /// <param name="p_ParentForm">The parent form.</param>
        /// <returns>
        ///   <c>true</c> if the user confirmed the dialog; otherwise, <c>false</c>.
        /// </returns>
        internal static bool Display(RiskContext p_Context, SRASchedule p_SRASchedule, Form p_ParentForm)
        {
            using (var dialog = new GanttChartOptionsDialog(p_Context))
            {
                var dialogController = new GanttChartOptionsDialogController(p_Context, dialog);
                return dialogController.DisplayDialog(p_SRASchedule, p_Context, p_ParentForm);
            }
        }

        private bool DisplayDialog(SRASchedule p_SRASchedule, RiskContext p_Context, Form p_ParentForm)
        {
            var options = p_SRASchedule.Settings.GanttChartOptions;
            // The three simulation statistics are captured before the view writes into the same
            // options object, which is the only way to detect a change afterwards.
            var prevMiddlePointMarker = options.MiddlePointMarker;
            var prevLowerPTail = options.LowerPTail;
            var prevUpperPTail = options.UpperPTail;
            // initialize the dialog with the GanttOptions
            m_View.SetDialogState(options);

            if (Context.DisplayModalDialog(this, p_ParentForm) != DialogResult.OK)
            {
                return false;
            }
            // Telemetry is recorded only for confirmed edits, not for cancels.
            p_Context.Telemetry.RecordEvent_SRA_Graphing_Options_Edit();

            // save user choices
            m_View.GetDialogState(options);

            // sim stats changed...clear cached data
            if (prevMiddlePointMarker != options.MiddlePointMarker ||
                prevLowerPTail != options.LowerPTail || prevUpperPTail != options.UpperPTail)
            {
                // Cached simulation data is built from these statistics, so it is dropped only
                // when one of them actually changed; other option edits keep the cache.
                p_SRASchedule.CleanupGanttSimulationData();
            }

            // Every open chart of this schedule shares one options object, so all of them are
            // redrawn, with a notice first when there is more than one.
            var charts = p_SRASchedule.m_SRAMain.FindGanttChartsForSchedule(p_SRASchedule);
            if (charts.Count() > 1)
            {
                Context.DisplayAppMessage(Localizer.Message("UpdatingMultipleCharts"));
            }

            // The options are saved to the workbook before the charts redraw.
            options.SaveToWorkbook(p_SRASchedule.Workbook);

            foreach (var chart in charts)
            {
                chart.UpdateWindow();
            }

            return true;
        }

        #region Excluded From Testing

        /// <summary>
        /// Constructs a new controller using its view and model.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_View">The controller's view.</param>
        [ExcludeFromCodeCoverage]
        private GanttChartOptionsDialogController(RiskContext p_Context, IGanttChartOptionsDialog p_View) :
            base(p_Context, p_View)
        {
            m_View = p_View;
        }
        #endregion
    }
}
