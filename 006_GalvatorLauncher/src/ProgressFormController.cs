/*
 * Drives one ProgressForm through a launcher run: Initialize builds it, ShowProgressWindow sets
 * the product icon, positions, optionally reparents and shows it, and the status methods pass
 * localized text and dots to it. KillProgressWindow disposes and nulls the form, after which those
 * methods return early; KillLauncher also shows an optional message and drops the context. A user
 * close triggers KillLauncher.
 */
using DevExpress.XtraEditors;
using Microsoft.VisualBasic;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.Launcher.Properties;
using System;
using System.Windows.Forms;


namespace Galvator.Launcher
{
    internal class ProgressFormController
    {
        /// <summary>
        /// The form is created first so the constructor can subscribe to its FormClosed event.
        /// </summary>
        public static ProgressFormController Initialize(LauncherContext p_LauncherContext)
        {
            return new ProgressFormController(new ProgressForm(p_LauncherContext), p_LauncherContext);

        }

        private ProgressForm           m_Form;
        private LauncherContext        m_LauncherContext;

        private ProgressFormController(ProgressForm p_Form, LauncherContext launcherContext)
        {
            this.m_Form = p_Form;
            m_LauncherContext = launcherContext;

            // Watch for time to clean up
            m_Form.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.formClosedEventHandler);

        }

        /// <summary>
        /// p_XlHwnd is the parent handle; 0 skips reparenting in StartProgressWindow.
        /// </summary>
        public void ShowProgressWindow(int p_XlHwnd)
        {
            this.m_LauncherContext.DebugLog.WriteText($"InitializeProgressWindow", false);

            this.StartProgressWindow(p_XlHwnd);

            // AppActivate finds the window by its title, the form's Text.
            Interaction.AppActivate(m_Form.Text);
        }

        private void StartProgressWindow(int p_ParentHwnd)
        {

            // Products without their own icon fall to the default case, which clears the image set
            // in the designer.
            switch (this.m_LauncherContext.Product)
            {
                case Product.Risk:
                    this.m_Form.PictureBox1.Image = Resources._RISK_v8_48x48;
                    break;
                case Product.TopRank:
                    this.m_Form.PictureBox1.Image = Resources.TopRank_v8_48x48;
                    break;
                case Product.StatTools:
                    this.m_Form.PictureBox1.Image = Resources.StatTools_v8_48x48;
                    break;
                case Product.Evolver:
                    this.m_Form.PictureBox1.Image = Resources.Evolver_v8_48x48;
                    break;
                case Product.NeuralTools:
                    this.m_Form.PictureBox1.Image = Resources.NeuralTools_v8_48x48;
                    break;
                case Product.PrecisionTree:
                    this.m_Form.PictureBox1.Image = Resources.PrecisionTree_v8_48x48;
                    break;
                default:
                    this.m_Form.PictureBox1.Image = null;
                    break;
            }

            // Position is applied before Show, so the form is first drawn where FormPosition
            // places it relative to the parent.
            FormPosition position = new FormPosition
            (
                new IntPtr(p_ParentHwnd),
                this.m_Form,
                FormPosition.AnchorPoint.UpperLeft
            );

            position.ApplyToForm(this.m_Form);

            if (p_ParentHwnd != 0)
            {
                WindowAPI.ChangeParent(this.m_Form.Handle, new IntPtr(p_ParentHwnd));
            }

            this.m_Form.Show();
            this.m_Form.Refresh();
        }

        public void SetProgressText(string p_ExtraContextID, string p_SubstitutionArg0 = null, string p_SubstitutionArg1 = null, string p_SubstitutionArg2 = null, string p_SubstitutionArg3 = null)
        {
            if (this.m_Form != null)
            {
                // Text comes from the form's localizer for the DXLabelStatus control, keyed by
                // p_ExtraContextID with up to four substitution arguments.
                string token = this.m_Form.Localizer.ControlText("DXLabelStatus", p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3);

                this.m_LauncherContext.DebugLog.WriteText("SetProgressText = " + token, false);

                // SetText also restarts the form's long-process timer, so the focus grab counts
                // from each new message.
                this.m_Form.SetText(token);
            }
        }

        public void ClearProgressText()
        {
            if (this.m_Form == null)
                return;

            this.m_Form.ClearText();
        }

        public void PingProgressTextForLongProcess()
        {
            if (this.m_Form == null)
                return;

            this.m_Form.UpdateStatusForLongProcess();
        }

        public void KillProgressWindow()
        {
            if (this.m_Form == null)
                return;

            this.m_Form.HideProgress();
            this.m_Form.Hide();

            // Close raises FormClosed as a user close, so the handler is removed first to keep it
            // from re-entering KillLauncher.
            m_Form.FormClosed -= formClosedEventHandler;
            m_Form.Close();
            m_Form.Dispose();
            // With m_Form null, this method and the status methods return early on later calls.
            m_Form = null;

        }

        public void KillLauncher( string p_ErrMessage = "", int p_XlHwnd = 0 )
        {
            // The null-conditional covers a repeat call, after the context has been cleared below.
            this.m_LauncherContext?.DebugLog.WriteText($"KillLauncher", false);

            this.KillProgressWindow();

            if ( !string.IsNullOrWhiteSpace( p_ErrMessage ) )
            {
                WindowAPI.ShowSystemModalMessageBox(new IntPtr(p_XlHwnd), p_ErrMessage, this.m_LauncherContext?.ProductName);
            }
            // After this the controller has no context, so other calls that log will fail.
            m_LauncherContext = null;
        }

        private void formClosedEventHandler(object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            // Programmatic closes from KillProgressWindow never reach here because the handler is
            // detached first.
            if (e.CloseReason == System.Windows.Forms.CloseReason.UserClosing)
            {
                // the user has manually closed the form...  Let's kill the launcher app
                KillLauncher();
            }
        }
    }
}
