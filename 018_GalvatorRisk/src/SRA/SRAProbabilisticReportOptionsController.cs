using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the SRA Probabilistic Report Options dialog.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModalDialogController" />
    internal class SRAProbabilisticReportOptionsController : AddinModalDialogController
    {
        private readonly SRAProbabilisticReportOptionsDialog m_View;
        private ReportSettings m_Settings;

        /// <summary>
        /// Displays the SRA Probabilistic Report Options dialog.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_ReportSettings">The settings used to populate the dialog.</param>
        /// <returns>
        ///   <c>true</c> if the user confirmed the dialog; otherwise, <c>false</c>.
        /// </returns>
        internal static bool Display(RiskContext p_Context, ReportSettings p_ReportSettings, bool p_IncludeCriticalPathOptions)
        {
            using (var dialog = new SRAProbabilisticReportOptionsDialog(p_Context, p_IncludeCriticalPathOptions))
            {
                var dialogController = new SRAProbabilisticReportOptionsController(p_Context, dialog, p_ReportSettings);
                return dialogController.DisplayDialog(p_Context, p_ReportSettings);
            }
        }

        private bool DisplayDialog(RiskContext p_Context, ReportSettings p_ReportSettings)
        {
            m_View.SetDialogState(p_ReportSettings);
            if (p_Context.DisplayModalDialog(m_View, null) != DialogResult.OK)
            {
                return false;
            }
            // The view may replace the caller's settings object through ref, and the result is
            // saved to the workbook only on OK.
            m_View.GetDialogState(ref p_ReportSettings);       

            p_ReportSettings.SaveToWorkbook();  
            return true;
        }

        /// <summary>
        /// Action method for the Clear User Defaults Push Button.
        /// </summary>
        private void Dialog_ResetToDefaults(object sender, EventArgs e)
        {
            // Reset loads defaults straight into the settings passed at construction, so it
            // changes those settings even if the dialog is then cancelled.
            m_Settings.ReadDefaults();
            m_View.SetDialogState(m_Settings);
        }

        /// <summary>
        /// Action method for the Save As Defaults Push Button.
        /// </summary>
        private void Dialog_SetAsDefaults(object sender, EventArgs e)
        {
            // Save as Defaults writes the current dialog values into the settings passed at
            // construction before saving them, so they change even on a later cancel.
            m_View.GetDialogState(ref m_Settings);
            m_Settings.SaveAsDefaults();
        }

        #region Excluded From Testing

        /// <summary>
        /// Constructs a new controller using its view and model.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_View">The controller's view.</param>
        [ExcludeFromCodeCoverage]
        private SRAProbabilisticReportOptionsController(RiskContext p_Context, SRAProbabilisticReportOptionsDialog p_View, ReportSettings p_ReportSettings) :
            base(p_Context, p_View)
        {
            m_View = p_View;
            m_Settings = p_ReportSettings;
            m_View.SetAsDefaults += Dialog_SetAsDefaults;
            m_View.ResetToDefaults += Dialog_ResetToDefaults;
        }

        #endregion
    }
}
