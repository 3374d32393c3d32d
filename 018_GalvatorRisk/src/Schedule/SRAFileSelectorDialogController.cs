using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using System;
using System.Windows.Forms;

namespace Galvator.Risk.Schedule
{
    internal class SRAFileSelectorDialogController
    {
        #region Constructors

        /// <summary>
        /// This will show the SRA file selector dialog.
        /// </summary>
        /// <returns>Will return true once the dialog has been closed.</returns>
        internal static bool Display(RiskContext p_Context, string p_DefaultFileName, FileSelectedDelegate p_fileNameDelegate)
            {
                // The using block disposes the dialog after the modal call returns, so the
                // controller must not touch it afterwards.
                using (SRAFileSelectorDialog dialog = new SRAFileSelectorDialog(p_Context))
                {
                    SRAFileSelectorDialogController controller = new SRAFileSelectorDialogController(p_Context, dialog, p_fileNameDelegate);
                    return controller.DisplayDialog(p_Context, p_DefaultFileName);
                }
            }

        private SRAFileSelectorDialogController(RiskContext p_Context, SRAFileSelectorDialog p_Dialog, FileSelectedDelegate p_FileSelectedDelegate)
            {
                this.m_Context = p_Context;
                this.m_Dialog = p_Dialog;
                this.m_Localizer = this.m_Dialog.Localizer;
                this.m_FileSelectedDelegate = p_FileSelectedDelegate;
                this.m_Dialog.OnOKClicked += new EventHandler<EventArgs>(this.Dialog_OKClicked);
            }

        /// <summary>
        /// This will display the dialog in modal mode.
        /// </summary>
        /// <returns></returns>
        private bool DisplayDialog(RiskContext p_Context, string p_DefaultFileName)
            {
                // The dialog elements are refreshed before the default name is set, so the refresh
                // does not overwrite the suggested file name.
                this.UpdateDialog();
                m_Dialog.SetDefaultFileName(p_DefaultFileName);

                // Blocks until the dialog closes, so the OK handler and the file name delegate run
                // before this method returns.
                p_Context.DisplayModalDialog(this.m_Dialog, null, null);
                // The result is always true and does not tell whether the user confirmed or
                // cancelled; only the delegate call signals a chosen file.
                return true;
            }

        #endregion

        #region Private Methods

        /// <summary>
        /// This function will update the elements on the dialog.
        /// </summary>
        private void UpdateDialog()
        {
            m_Dialog.UpdateDialog();
        }

        /// <summary>
        /// This function will be called when the OK button is clicked in the file selector dialog.
        /// </summary>
        private void Dialog_OKClicked(object sender, EventArgs e)
            {
                // The cast assumes the dialog raises OnOKClicked with ImportEventArgs; any other
                // EventArgs type throws InvalidCastException here.
                ImportEventArgs importEventArgs = (ImportEventArgs)e;
                m_FileSelectedDelegate(importEventArgs.FileName);
            }

        #endregion

        #region Private Members

        private readonly SRAFileSelectorDialog m_Dialog;
        private readonly RiskContext m_Context;
        private readonly FileSelectedDelegate m_FileSelectedDelegate;
        private readonly FormLocalizer m_Localizer;

        #endregion

    }
}
