using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the SRA Import Time Unit dialog.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModalDialogController" />
    internal partial class SRAImportTimeUnitDialogController : AddinModalDialogController
    {
        private readonly ISRAImportTimeUnitDialog m_View;

        /// <summary>
        /// Displays the SRA Import Time Unit dialog.
        /// </summary>
        /// <param name="p_Context">The current context.</param>
        /// <param name="p_ImportSettings">The SRA Import settings.</param>
        /// <returns>
        ///   <c>true</c> if the user confirmed the dialog; otherwise, <c>false</c>.
        /// </returns>
        internal static bool Display(RiskContext p_Context, ref SRAImportSettings p_ImportSettings)
        {
            using (var dialog = new SRAImportTimeUnitDialog(p_Context))
            {
                var dialogController = new SRAImportTimeUnitDialogController(p_Context, dialog);
                return dialogController.DisplayDialog(ref p_ImportSettings, p_Context);
            }
        }

        private bool DisplayDialog(ref SRAImportSettings p_ImportSettings, RiskContext p_Context)
        {
            //  Initialize the dialog with the import settings.
            m_View.SetDialogState(p_ImportSettings);

            // Display the dialog, and if the user cancels, exit.
            if (Context.DisplayModalDialog(this, null) != DialogResult.OK)
            {
                return false;
            }

            // save user choices
            m_View.GetDialogState(ref p_ImportSettings);

            // Telemetry is recorded only when a time unit is actually chosen.
            if(p_ImportSettings.TaskTimeUnitType != TaskTimeUnitType.NotUsed)
            {
                p_Context.Telemetry.RecordEvent_SRA_Import_Primavera_Time_Unit(p_ImportSettings.TaskTimeUnitType.ToString());
            }

            return true;   // OnOK dismisses the dialog
        }
    }
}
