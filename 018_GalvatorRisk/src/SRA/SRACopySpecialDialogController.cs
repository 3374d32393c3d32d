using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the SRA Copy Settings dialog.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModalDialogController" />
    internal class SRACopySpecialDialogController : AddinModalDialogController
    {
        private readonly CopySettings m_Settings;
        private readonly ISRACopySpecialDialog m_View;

        /// <summary>
        /// Displays the Copy Settings dialog box and proceeds with the associated commmand.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_Settings">The settings.</param>
        /// <returns>
        ///   <c>true</c> if no errors occurred, and <c>false</c> if the user cancelled the dialog.
        /// </returns>
        internal static bool Display(RiskContext p_Context, CopySettings p_Settings)
        {
            using (var dialog = new SRACopySpecialDialog(p_Context))
            {
                var dialogController = new SRACopySpecialDialogController(p_Context, dialog, p_Settings);
                return dialogController.DisplayDialog(p_Context, p_Settings);
            }
        }

        private bool DisplayDialog(RiskContext p_Context, CopySettings p_Settings)
        {
            // initialize the dialog with the CopySettings
            m_View.SetDialogState(p_Settings);

            // Display the dialog, and if the user cancels, exit.
            if (Context.DisplayModalDialog(this, null) != DialogResult.OK)
            {
                return false;
            }

            // save user choices
            m_View.GetDialogState(p_Settings);

            p_Context.Telemetry.RecordEvent_SRA_Model_CopySpecial();

            // Returns true once the user confirms and the choices are written into the given
            // settings.
            return true;   // OnOK dismisses the dialog
        }

        /// <summary>
        /// Action method for the Save As Defaults Push Button.
        /// </summary>
        private void m_View_SetAsDefaults(object sender, EventArgs e)
        {
            // The temporary copy lets Save As Defaults take the current dialog values without
            // changing the settings the dialog was opened with.
            var settingsTemp = new CopySettings(m_Settings.m_SRAMain, p_UseInternalDefaults: false);
            m_View.GetDialogState(settingsTemp);
            settingsTemp.SaveAsDefaults();
        }

        /// <summary>
        /// Action method for the Clear User Defaults Push Button.
        /// </summary>
        private void m_View_ResetToDefaults(object sender, EventArgs e)
        {
            // Reset fills only the dialog; the caller's settings change only if the user then
            // confirms with OK.
            var settingsTemp = new CopySettings(m_Settings.m_SRAMain, p_UseInternalDefaults: true);
            settingsTemp.ReadDefaults();
            m_View.SetDialogState(settingsTemp);
        }

        #region Excluded From Testing

        /// <summary>
        /// Constructs a new controller using its view and model.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_View">The controller's view.</param>
        [ExcludeFromCodeCoverage]
        private SRACopySpecialDialogController(RiskContext p_Context, ISRACopySpecialDialog p_View, CopySettings p_Settings) :
            base(p_Context, p_View)
        {
            m_View = p_View;
            m_Settings = p_Settings;
            m_View.SetAsDefaults += m_View_SetAsDefaults;
            m_View.ResetToDefaults += m_View_ResetToDefaults;
        }
        #endregion
    }
}
