/*
 * Main window that starts a diagnostics run and switches runtime logging, which counts as on
 * exactly when a fixed marker file exists in the temp directory. The check box is set from that
 * file when the form is built and writes it back on each change the user makes. After a run, the
 * status label shows the log path or the returned error.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace EvvoVik
{
    public partial class FormMain : Form
    {
        public FormMain()
        {
            InitializeComponent();
            // Path.GetTempPath returns a path ending in a separator, so plain concatenation gives
            // a valid file path.
            m_TriggerFilePath = Path.GetTempPath() + "GalvatorLoggingDetail.txt";

            Utilities.MakeTopmost(this.Handle);

            this.buttonRunTests.Click += new System.EventHandler(this.buttonRunTests_Click);

            this.checkBoxLogging.CheckedChanged += new System.EventHandler(this.checkBoxLogging_CheckedChanged);

            // m_PreventEvents makes the CheckedChanged handler return while the box is set from
            // disk, so loading the state does not write it back.
            m_PreventEvents = true;
            this.checkBoxLogging.Checked = RuntimeLoggingEnabled;
            m_PreventEvents = false;
        }

        protected void buttonRunTests_Click(Object sender, EventArgs e)
        {
            // Runs synchronously on the UI thread. An empty result means success, and g_Log is
            // then set because it was created at the start of the run.
            string lErrorMessage = Diagnostics.RunDiagnostics();
            if (lErrorMessage == "")
                labelStatus.Text = "Diagnostics Completed\r\nThe log file can be found at " + Program.g_Log.LogFilePath;
            else
                labelStatus.Text = lErrorMessage;
        }

        protected void checkBoxLogging_CheckedChanged(Object sender, EventArgs e)
        {
            if (this.m_PreventEvents)
                return;
            RuntimeLoggingEnabled = this.checkBoxLogging.Checked;
        }

        private bool RuntimeLoggingEnabled
        {
            get
            {
                return File.Exists(m_TriggerFilePath);
            }
            set
            {
                // Returning early means an existing file is not recreated and a missing one is not
                // deleted.
                if (RuntimeLoggingEnabled == value)
                    return;

                if (value)
                {
                    try
                    {
                        // Only the file's existence matters, so the new empty file is closed at
                        // once. Any failure here or in the delete is rethrown as a generic
                        // exception with a fixed message.
                        FileStream f = File.Create(m_TriggerFilePath);
                        f.Dispose();
                    }
                    catch
                    {
                        throw new Exception("Could not turn on runtime logging.");
                    }
                }
                else
                {
                    try
                    {
                        File.Delete(m_TriggerFilePath);
                    }
                    catch
                    {
                        throw new Exception("Could not turn off runtime logging.");
                    }
                }
            }
        }

        public string StatusText
        {
            get
            {
                return labelStatus.Text;
            }
            set
            {
                labelStatus.Text = value;
            }
        }

        private bool m_PreventEvents;
        private string m_TriggerFilePath;
    }
}
