using System;
using System.Windows.Forms;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the SRA Import Settings dialog: the schedule file, its placement and whether to audit it.
    /// </summary>
    internal class SRAImportSettingsDialogController : AddinModalDialogController
    {
        private readonly ISRAImportSettingsDialog m_View;
        private readonly SRASettings m_Settings;

        /// <summary>
        /// Displays the dialog on the given import and model settings; true when the user confirmed it, and then
        /// p_ImportSettings holds the choices.
        /// </summary>
        internal static bool Display(RiskContext p_Context, ref SRAImportSettings p_ImportSettings, ref SRASettings p_Settings)
        {
            using (var dialog = new SRAImportSettingsDialog(p_Context, p_Settings))
            {
                var dialogController = new SRAImportSettingsDialogController(p_Context, dialog, p_Settings);
                return dialogController.DisplayDialog(ref p_ImportSettings);
            }
        }

        private SRAImportSettingsDialogController(RiskContext p_Context, ISRAImportSettingsDialog p_View, SRASettings p_Settings) :
            base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            m_Settings = p_Settings;
            m_View.DisplayScheduleSettingsDialog += m_View_DisplayScheduleSettingsDialog;
        }

        private bool DisplayDialog(ref SRAImportSettings p_ImportSettings)
        {
            m_View.SetDialogState(p_ImportSettings);
            if (Context.DisplayModalDialog(this, null) != DialogResult.OK)
            {
                return false;
            }
            m_View.GetDialogState(ref p_ImportSettings);
            return true;
        }

        /// <summary>
        /// The Schedule Settings button: the dialog is hidden while the settings dialog shows the choices made so far.
        /// </summary>
        private void m_View_DisplayScheduleSettingsDialog(object sender, EventArgs e)
        {
            CloseTemporarily(delegate ()
            {
                var importSettings = new SRAImportSettings(m_Settings.m_SRAMain, string.Empty);
                m_View.GetDialogState(ref importSettings);
                SRASettingsDialogController.Display((RiskContext)Context, m_Settings, importSettings.ScheduleType, SRASettingsDialogTab.General, true);
            });
        }
    }
}
