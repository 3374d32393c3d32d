/*
 * Shows one status line that callers replace with SetText and extend by a dot on each
 * UpdateStatusForLongProcess call. SetText restarts a tick-count clock; the first ping after more
 * than 2000 ms brings the window to the foreground, once per text.
 */
using System;
using Galvator.DT.CoreUI;


namespace Galvator.Launcher
{
    public partial class ProgressForm : GalvatorForm
    {
        private bool m_GrabFocusFlag;
        private int m_StartingTickCount;

        public ProgressForm(LauncherContext p_LauncherContext) : base(p_LauncherContext)
        {
            this.InitializeComponent();
            this.ClearText();
        }

        public void HideProgress()
        {
            this.Hide();
        }

        public void ClearText()
        {
            DXLabelStatus.Text = String.Empty;
        }


        public void SetText(string p_ProgressText)
        {
            DXLabelStatus.Text = p_ProgressText;

            this.m_GrabFocusFlag = false;
            // Unchecked int subtraction still yields elapsed milliseconds after TickCount wraps to
            // negative.
            this.m_StartingTickCount = System.Environment.TickCount;
        }

        public void UpdateStatusForLongProcess()
        {
            DXLabelStatus.Text = DXLabelStatus.Text + ".";

            // Take focus on the FIRST FOR LONG PROCESS.
            if ((this.m_GrabFocusFlag == false) && 
                ((System.Environment.TickCount - this.m_StartingTickCount) > 2000) )
            {
                // DoEvents on both sides processes pending messages, such as the new dot's
                // repaint.
                System.Windows.Forms.Application.DoEvents();
                WindowAPI.SetForegroundWindow(this.Handle, false);                   
                System.Windows.Forms.Application.DoEvents();

                this.m_GrabFocusFlag = true;
            }
        }
    }
}
