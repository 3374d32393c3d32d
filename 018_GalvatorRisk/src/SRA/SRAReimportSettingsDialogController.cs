using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the SRA Reimport Settings dialog.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModalDialogController" />
    internal partial class SRAReimportSettingsDialogController : AddinModalDialogController
    {
        private readonly ISRAReimportSettingsDialog m_View;
        private readonly SRASettings m_Settings;     // Schedule settings.
        private readonly SRAImportSettings m_ImportSettings;

        /// <summary>
        /// Displays the SRA Reimport Settings dialog.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_Settings">The model settings to use for initializing dialog.</param>
        /// <param name="p_ImportSettings">The reimport stetting to use for initializing dialog.</param>
        /// <returns>
        ///   <c>true</c> if the user confirmed the dialog; otherwise, <c>false</c>.
        /// </returns>
        internal static bool Display(RiskContext p_Context, ref SRAImportSettings p_ImportSettings, ref SRASettings p_Settings)
        {
            using (var dialog = new SRAReimportSettingsDialog(p_Context))
            {
                var dialogController = new SRAReimportSettingsDialogController(p_Context, dialog, p_ImportSettings, p_Settings);
                return dialogController.DisplayDialog(ref p_ImportSettings);
            }
        }

        private bool DisplayDialog(ref SRAImportSettings p_ImportSettings)
        {
            // Settings are reread from the workbook first, so the dialog shows stored values and
            // not unsaved changes in memory.
            p_ImportSettings.ReadFromWorkbook();

            // Initialize the dialog with the document settings
            m_View.SetDialogState(p_ImportSettings);

            // Display the dialog, and if the user cancels, exit.
            if (Context.DisplayModalDialog(this, null) != DialogResult.OK)
            {
                return false;
            }

            // Update: import settings
            m_View.GetDialogState(ref p_ImportSettings);
            return true;
        }

        /// <summary>
        /// Action that handles the display of the settings dialog when user clicks on "Schedule Properties" button.
        /// </summary>
        private void m_View_DisplayScheduleSettingsDialog(object sender, EventArgs e)
        {
            // Make sure settings are re-initialized after possible changes!
            CloseTemporarily(
                delegate ()
                {
                    // Read the current import settings from the dialog.
                    var importSettings = new SRAImportSettings(m_Settings.m_SRAMain, m_ImportSettings.TempFileLocation);

                    // A fresh object holds the unsaved choices so that the schedule type still
                    // being edited picks the right settings page, leaving the stored import
                    // settings untouched.
                    m_View.GetDialogState(ref importSettings);
                    // Display the main settings
                    SRASettingsDialogController.Display((RiskContext)Context, m_Settings, importSettings.ScheduleType, SRASettingsDialogTab.General, true);
                }
            );
        }
    }
}
