/*
 * A modeless progress dialog for neural net training. The constructor fills in the net type, the
 * number of training cases and, for MLFN nets, the node counts. Callers then push the error,
 * elapsed time and trial count through write-only properties, and read StopTrainingClicked to
 * learn whether the user asked to stop. In Best Net Search mode the caption shows which net of the
 * search is training, and Stop also asks whether to end the whole search. Pause blocks inside its
 * click handler, pumping messages until Restart is clicked.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
namespace Galvator.DecisionTools.NeuralNets
{
    [ComVisible(false)]
    internal class FormTraining : Form
    {
        private bool _stopTrainingClicked, _stoppingMessageChanged;
        private TrainingInput _trainingInput;
        private bool _BNSTrainingMode;
        internal bool _BNSSearchStopped;
        private bool _paused, _shouldRestart;
        private string _dialogCaptionSavedBeforePausing;
        private Button ButtonStopTraining;
        private Label LabelStoppingMessage;
        private Container components = null;
        private Label LabelTypeOfNet1, LabelTypeOfNet2, LabelNodes2, LabelNodes1, LabelRms2, LabelRms1, labelTimeElapsed2;
        private Label LabelNumberOfCases2, LabelNumberOfCases1, labelTrialCount, label2;
        private Button ButtonPause;
        private Label labelTimeElapsed1;
        public FormTraining(NeuralNet net, TrainingInput trainingInput)
        {
            InitializeComponent();
            ControlBox = false;  // user must click Stop Training button
            _trainingInput = trainingInput;
            Variable v = (Variable)_trainingInput.DependentVariable;
            _BNSTrainingMode = net._BNSModeTraining;
            if (_BNSTrainingMode) this.Text = "Best Net Search: Training Net " + net._BNSNetNumber + " of " + net._BNSNetCount;
            else this.Text = "Neural Net Training in Progress";
            LabelTypeOfNet2.Text = Utilities.TypeOfNetToName(net._info._typeOfNet);
            LabelNumberOfCases2.Text = trainingInput._toProcessCount.ToString();
            if (Utilities.IsMlfnNet(net._info._typeOfNet))
            {
                LabelNodes2.Text = net.Information.MlfnNumberOfNodesLayer1.ToString();
                // A second hidden layer is appended only when it has nodes, so layers of 5 and 3
                // show "5, 3" and layers of 5 and 0 show "5".
                if (net.Information.MlfnNumberOfNodesLayer2 > 0)
                    LabelNodes2.Text = LabelNodes2.Text + ", " + net.Information.MlfnNumberOfNodesLayer2;
            }
            else
            {
                // Other net types get a warning up front and no node labels. This assignment
                // bypasses the StoppingMessage setter, so StoppingMessageChanged stays false.
                LabelStoppingMessage.Text = "It is too Early to Stop and Obtain Usable Net";
                LabelNodes1.Visible = false;
                LabelNodes2.Visible = false;
            }
            _stopTrainingClicked = false;
            _stoppingMessageChanged = false;
            ButtonStopTraining.Click += new EventHandler(OnClick);
            ButtonPause.Click += new EventHandler(OnPauseClick);
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            ButtonStopTraining = new System.Windows.Forms.Button();
            LabelStoppingMessage = new System.Windows.Forms.Label();
            LabelTypeOfNet1 = new System.Windows.Forms.Label();
            LabelTypeOfNet2 = new System.Windows.Forms.Label();
            LabelNodes2 = new System.Windows.Forms.Label();
            LabelNodes1 = new System.Windows.Forms.Label();
            LabelRms2 = new System.Windows.Forms.Label();
            LabelRms1 = new System.Windows.Forms.Label();
            labelTimeElapsed2 = new System.Windows.Forms.Label();
            labelTimeElapsed1 = new System.Windows.Forms.Label();
            LabelNumberOfCases2 = new System.Windows.Forms.Label();
            LabelNumberOfCases1 = new System.Windows.Forms.Label();
            labelTrialCount = new System.Windows.Forms.Label();
            label2 = new System.Windows.Forms.Label();
            ButtonPause = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // ButtonStopTraining
            // 
            ButtonStopTraining.Location = new System.Drawing.Point(272, 96);
            ButtonStopTraining.Name = "ButtonStopTraining";
            ButtonStopTraining.Size = new System.Drawing.Size(60, 32);
            ButtonStopTraining.TabIndex = 0;
            ButtonStopTraining.Text = "&Stop";
            // 
            // LabelStoppingMessage
            // 
            LabelStoppingMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            LabelStoppingMessage.Location = new System.Drawing.Point(8, 104);
            LabelStoppingMessage.Name = "LabelStoppingMessage";
            LabelStoppingMessage.Size = new System.Drawing.Size(254, 24);
            LabelStoppingMessage.TabIndex = 1;
            LabelStoppingMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // LabelTypeOfNet1
            // 
            LabelTypeOfNet1.Location = new System.Drawing.Point(22, 8);
            LabelTypeOfNet1.Name = "LabelTypeOfNet1";
            LabelTypeOfNet1.Size = new System.Drawing.Size(53, 16);
            LabelTypeOfNet1.TabIndex = 5;
            LabelTypeOfNet1.Text = "Net Type:";
            LabelTypeOfNet1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelTypeOfNet2
            // 
            LabelTypeOfNet2.Location = new System.Drawing.Point(80, 8);
            LabelTypeOfNet2.Name = "LabelTypeOfNet2";
            LabelTypeOfNet2.Size = new System.Drawing.Size(168, 16);
            LabelTypeOfNet2.TabIndex = 6;
            LabelTypeOfNet2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNodes2
            // 
            LabelNodes2.Location = new System.Drawing.Point(302, 8);
            LabelNodes2.Name = "LabelNodes2";
            LabelNodes2.Size = new System.Drawing.Size(55, 16);
            LabelNodes2.TabIndex = 8;
            LabelNodes2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNodes1
            // 
            LabelNodes1.Location = new System.Drawing.Point(260, 8);
            LabelNodes1.Name = "LabelNodes1";
            LabelNodes1.Size = new System.Drawing.Size(40, 16);
            LabelNodes1.TabIndex = 7;
            LabelNodes1.Text = "Nodes:";
            LabelNodes1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // LabelRms2
            // 
            LabelRms2.Location = new System.Drawing.Point(80, 40);
            LabelRms2.Name = "LabelRms2";
            LabelRms2.Size = new System.Drawing.Size(125, 16);
            LabelRms2.TabIndex = 10;
            LabelRms2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelRms1
            // 
            LabelRms1.Location = new System.Drawing.Point(41, 40);
            LabelRms1.Name = "LabelRms1";
            LabelRms1.Size = new System.Drawing.Size(32, 16);
            LabelRms1.TabIndex = 9;
            LabelRms1.Text = "Error:";
            LabelRms1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTimeElapsed2
            // 
            labelTimeElapsed2.Location = new System.Drawing.Point(80, 72);
            labelTimeElapsed2.Name = "labelTimeElapsed2";
            labelTimeElapsed2.Size = new System.Drawing.Size(90, 16);
            labelTimeElapsed2.TabIndex = 12;
            labelTimeElapsed2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTimeElapsed1
            // 
            labelTimeElapsed1.Location = new System.Drawing.Point(0, 72);
            labelTimeElapsed1.Name = "labelTimeElapsed1";
            labelTimeElapsed1.Size = new System.Drawing.Size(77, 16);
            labelTimeElapsed1.TabIndex = 11;
            labelTimeElapsed1.Text = "Elapsed Time:";
            labelTimeElapsed1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNumberOfCases2
            // 
            LabelNumberOfCases2.Location = new System.Drawing.Point(302, 40);
            LabelNumberOfCases2.Name = "LabelNumberOfCases2";
            LabelNumberOfCases2.Size = new System.Drawing.Size(55, 16);
            LabelNumberOfCases2.TabIndex = 14;
            LabelNumberOfCases2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNumberOfCases1
            // 
            LabelNumberOfCases1.Location = new System.Drawing.Point(217, 40);
            LabelNumberOfCases1.Name = "LabelNumberOfCases1";
            LabelNumberOfCases1.Size = new System.Drawing.Size(84, 16);
            LabelNumberOfCases1.TabIndex = 13;
            LabelNumberOfCases1.Text = "Training Cases:";
            LabelNumberOfCases1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTrialCount
            // 
            labelTrialCount.Location = new System.Drawing.Point(302, 72);
            labelTrialCount.Name = "labelTrialCount";
            labelTrialCount.Size = new System.Drawing.Size(60, 16);
            labelTrialCount.TabIndex = 18;
            labelTrialCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label2
            // 
            label2.Location = new System.Drawing.Point(263, 72);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(40, 16);
            label2.TabIndex = 17;
            label2.Text = "Trials:";
            label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ButtonPause
            // 
            ButtonPause.Location = new System.Drawing.Point(336, 96);
            ButtonPause.Name = "ButtonPause";
            ButtonPause.Size = new System.Drawing.Size(60, 32);
            ButtonPause.TabIndex = 1;
            ButtonPause.Text = "&Pause";
            // 
            // FormTraining
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(402, 133);
            this.Controls.Add(ButtonPause);
            this.Controls.Add(labelTrialCount);
            this.Controls.Add(label2);
            this.Controls.Add(LabelNumberOfCases2);
            this.Controls.Add(LabelNumberOfCases1);
            this.Controls.Add(labelTimeElapsed2);
            this.Controls.Add(labelTimeElapsed1);
            this.Controls.Add(LabelRms2);
            this.Controls.Add(LabelRms1);
            this.Controls.Add(LabelNodes2);
            this.Controls.Add(LabelNodes1);
            this.Controls.Add(LabelTypeOfNet2);
            this.Controls.Add(LabelTypeOfNet1);
            this.Controls.Add(LabelStoppingMessage);
            this.Controls.Add(ButtonStopTraining);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FormTraining";
            this.ResumeLayout(false);

        }
        #endregion
        private void OnClick(Object sender, EventArgs e)
        {
            // In Best Net Search mode a modal options dialog records whether the whole search
            // should end. The current net's training is flagged to stop either way.
            if (_BNSTrainingMode)
            {
                FormBNSStopOptions dlg = new FormBNSStopOptions();
                dlg.ShowMe();
                _BNSSearchStopped = dlg._stopSearch;
            }
            _stopTrainingClicked = true;
        }
        private void OnPauseClick(Object sender, EventArgs e)
        {
            // A click while paused arrives through the DoEvents loop of the earlier, still-running
            // invocation of this handler. This nested call only sets the flag and returns, and the
            // outer call then finishes the restart.
            if (_paused)
            {
                _shouldRestart = true;// restart training
                return;
            }
            // Stop is disabled for the pause. The caption is saved so it can be put back exactly,
            // including a Best Net Search net number.
            ButtonStopTraining.Enabled = false;
            _dialogCaptionSavedBeforePausing = this.Text;
            this.Text = "Neural Net Training Paused";
            ButtonPause.Text = "Restart";
            _paused = true;
            // The handler does not return until Restart is clicked. It sleeps 100 ms per pass and
            // pumps messages so that click can be delivered. Whatever code dispatched the Pause
            // click stays suspended for the whole pause.
            while (!_shouldRestart)
            {
                Thread.Sleep(100);
                Application.DoEvents();
            }
            // Both flags are cleared so the next Pause starts a fresh wait rather than exiting at
            // once.
            _paused = false;
            _shouldRestart = false;
            ButtonPause.Text = "Pause";
            this.Text = _dialogCaptionSavedBeforePausing;
            ButtonStopTraining.Enabled = true;
        }
        /// <summary>
        /// The form is shown modelessly at a fixed desktop position and refreshed so its labels
        /// paint before training work begins.
        /// </summary>
        public void ShowMe()
        {
            StartPosition = FormStartPosition.Manual;
            DesktopLocation = new System.Drawing.Point(10, 10);
            Show();
            ButtonPause.Focus();
            this.Refresh();
            Activate();
        }
        public bool StopTrainingClicked { get { return _stopTrainingClicked; } }
        public bool StoppingMessageChanged { get { return _stoppingMessageChanged; } }
        /// <summary>
        /// The setter is the only place that marks the message as changed.
        /// </summary>
        public string StoppingMessage { set { LabelStoppingMessage.Text = value; _stoppingMessageChanged = true; } }
        public string TimeElapsed { set { labelTimeElapsed2.Text = value; } }
        public string TrialCount { set { labelTrialCount.Text = value; } }
        public string RmsString { set { LabelRms2.Text = value; } }
    }
}
