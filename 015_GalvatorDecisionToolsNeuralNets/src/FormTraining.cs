/*
 * Modeless progress window for one neural net training run, or for one net of a best net search.
 * The constructor fills the fixed labels from the net and the training input. Training code writes
 * elapsed time, trial count, error and stopping message through the write-only properties, and
 * reads StopTrainingClicked and _BNSSearchStopped to learn of a stop. A pause keeps the Pause
 * click handler running in a loop that pumps window messages until the same button, now labelled
 * Restart, is clicked again.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    [ComVisible(false)]
	internal class FormTraining : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button ButtonStopTraining;
		private System.Windows.Forms.Label LabelStoppingMessage;
		private System.ComponentModel.Container components = null;

		bool  _stopTrainingClicked = false;
		bool  _stoppingMessageChanged = false;
		
		TrainingInput  _trainingInput;
		
		/// <summary>
		/// Copied from the net at construction; it decides whether Stop asks between ending the
		/// whole search and ending only this net.
		/// </summary>
		bool  _BNSTrainingMode = false;
		internal bool  _BNSSearchStopped = false;


        private System.Windows.Forms.Label LabelTypeOfNet1;
        private System.Windows.Forms.Label LabelTypeOfNet2;
        private System.Windows.Forms.Label LabelNodes2;
        private System.Windows.Forms.Label LabelNodes1;
        private System.Windows.Forms.Label LabelRms2;
        private System.Windows.Forms.Label LabelRms1;
        private System.Windows.Forms.Label labelTimeElapsed2;
        private System.Windows.Forms.Label LabelNumberOfCases2;
        private System.Windows.Forms.Label LabelNumberOfCases1;
        private System.Windows.Forms.Label labelTrialCount;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button ButtonPause;
        private System.Windows.Forms.Label labelTimeElapsed1;

        /// <summary>
        /// _paused marks that a pause loop is running; _shouldRestart is set by the second click to
        /// end that loop.
        /// </summary>
        bool _paused = false;
        bool _shouldRestart = false;
        string _dialogCaptionSavedBeforePausing;

        /// <param name="net">an instance of NeuralNet class</param>
        /// <param name="trainingInput">an instance of TrainingInput class</param>
		public FormTraining(NeuralNet net, TrainingInput trainingInput)
		{
			InitializeComponent();

			ControlBox = false;  //Don't show close button in title bar

			_trainingInput = trainingInput;
			Variable dependent = (Variable)_trainingInput.DependentVariable;
			_BNSTrainingMode = net._BNSModeTraining;
			if (_BNSTrainingMode)
			{
				// For example, net 3 of 10 gives the caption "Best Net Search: Training Net 3 of
				// 10".
				Text = "Best Net Search: Training Net " + net._BNSNetNumber.ToString() + " of " + net._BNSNetCount.ToString();
			}
			else
			{
				Text = "Neural Net Training in Progress";
			}
			LabelTypeOfNet2.Text = Utilities.TypeOfNetToName(net._info._typeOfNet);
            LabelNumberOfCases2.Text = trainingInput._toProcessCount.ToString();
			// For these net types the node label shows the first layer's count, followed by the
			// second layer's count when it is positive: layers of 5 and 3 give "5, 3", and 5 and 0
			// give "5".
			if (Utilities.IsMlfnNet(net._info._typeOfNet)) 
			{
				LabelNodes2.Text = net.Information.MlfnNumberOfNodesLayer1.ToString();
				if (net.Information.MlfnNumberOfNodesLayer2 > 0)
				{
					LabelNodes2.Text = LabelNodes2.Text + ", " + net.Information.MlfnNumberOfNodesLayer2.ToString();
				}
			}
			else    //Projection
			{
				// Any other net type hides the node labels and starts with a message that stopping
				// now gives no usable net.
				LabelStoppingMessage.Text = "It is too Early to Stop and Obtain Usable Net";
				LabelNodes1.Visible = false;
				LabelNodes2.Visible = false;
			}

			_stopTrainingClicked = false;

			_stoppingMessageChanged = false;

			ButtonStopTraining.Click += new System.EventHandler(this.OnClick);

            ButtonPause.Click += OnPauseClick;
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.ButtonStopTraining = new System.Windows.Forms.Button();
            this.LabelStoppingMessage = new System.Windows.Forms.Label();
            this.LabelTypeOfNet1 = new System.Windows.Forms.Label();
            this.LabelTypeOfNet2 = new System.Windows.Forms.Label();
            this.LabelNodes2 = new System.Windows.Forms.Label();
            this.LabelNodes1 = new System.Windows.Forms.Label();
            this.LabelRms2 = new System.Windows.Forms.Label();
            this.LabelRms1 = new System.Windows.Forms.Label();
            this.labelTimeElapsed2 = new System.Windows.Forms.Label();
            this.labelTimeElapsed1 = new System.Windows.Forms.Label();
            this.LabelNumberOfCases2 = new System.Windows.Forms.Label();
            this.LabelNumberOfCases1 = new System.Windows.Forms.Label();
            this.labelTrialCount = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.ButtonPause = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // ButtonStopTraining
            // 
            this.ButtonStopTraining.Location = new System.Drawing.Point(272, 96);
            this.ButtonStopTraining.Name = "ButtonStopTraining";
            this.ButtonStopTraining.Size = new System.Drawing.Size(60, 32);
            this.ButtonStopTraining.TabIndex = 0;
            this.ButtonStopTraining.Text = "&Stop";
            // 
            // LabelStoppingMessage
            // 
            this.LabelStoppingMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LabelStoppingMessage.Location = new System.Drawing.Point(8, 104);
            this.LabelStoppingMessage.Name = "LabelStoppingMessage";
            this.LabelStoppingMessage.Size = new System.Drawing.Size(254, 24);
            this.LabelStoppingMessage.TabIndex = 1;
            this.LabelStoppingMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // LabelTypeOfNet1
            // 
            this.LabelTypeOfNet1.Location = new System.Drawing.Point(22, 8);
            this.LabelTypeOfNet1.Name = "LabelTypeOfNet1";
            this.LabelTypeOfNet1.Size = new System.Drawing.Size(53, 16);
            this.LabelTypeOfNet1.TabIndex = 5;
            this.LabelTypeOfNet1.Text = "Net Type:";
            this.LabelTypeOfNet1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelTypeOfNet2
            // 
            this.LabelTypeOfNet2.Location = new System.Drawing.Point(80, 8);
            this.LabelTypeOfNet2.Name = "LabelTypeOfNet2";
            this.LabelTypeOfNet2.Size = new System.Drawing.Size(168, 16);
            this.LabelTypeOfNet2.TabIndex = 6;
            this.LabelTypeOfNet2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNodes2
            // 
            this.LabelNodes2.Location = new System.Drawing.Point(302, 8);
            this.LabelNodes2.Name = "LabelNodes2";
            this.LabelNodes2.Size = new System.Drawing.Size(55, 16);
            this.LabelNodes2.TabIndex = 8;
            this.LabelNodes2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNodes1
            // 
            this.LabelNodes1.Location = new System.Drawing.Point(260, 8);
            this.LabelNodes1.Name = "LabelNodes1";
            this.LabelNodes1.Size = new System.Drawing.Size(40, 16);
            this.LabelNodes1.TabIndex = 7;
            this.LabelNodes1.Text = "Nodes:";
            this.LabelNodes1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // LabelRms2
            // 
            this.LabelRms2.Location = new System.Drawing.Point(80, 40);
            this.LabelRms2.Name = "LabelRms2";
            this.LabelRms2.Size = new System.Drawing.Size(125, 16);
            this.LabelRms2.TabIndex = 10;
            this.LabelRms2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelRms1
            // 
            this.LabelRms1.Location = new System.Drawing.Point(41, 40);
            this.LabelRms1.Name = "LabelRms1";
            this.LabelRms1.Size = new System.Drawing.Size(32, 16);
            this.LabelRms1.TabIndex = 9;
            this.LabelRms1.Text = "Error:";
            this.LabelRms1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTimeElapsed2
            // 
            this.labelTimeElapsed2.Location = new System.Drawing.Point(80, 72);
            this.labelTimeElapsed2.Name = "labelTimeElapsed2";
            this.labelTimeElapsed2.Size = new System.Drawing.Size(90, 16);
            this.labelTimeElapsed2.TabIndex = 12;
            this.labelTimeElapsed2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTimeElapsed1
            // 
            this.labelTimeElapsed1.Location = new System.Drawing.Point(0, 72);
            this.labelTimeElapsed1.Name = "labelTimeElapsed1";
            this.labelTimeElapsed1.Size = new System.Drawing.Size(77, 16);
            this.labelTimeElapsed1.TabIndex = 11;
            this.labelTimeElapsed1.Text = "Elapsed Time:";
            this.labelTimeElapsed1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNumberOfCases2
            // 
            this.LabelNumberOfCases2.Location = new System.Drawing.Point(302, 40);
            this.LabelNumberOfCases2.Name = "LabelNumberOfCases2";
            this.LabelNumberOfCases2.Size = new System.Drawing.Size(55, 16);
            this.LabelNumberOfCases2.TabIndex = 14;
            this.LabelNumberOfCases2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LabelNumberOfCases1
            // 
            this.LabelNumberOfCases1.Location = new System.Drawing.Point(217, 40);
            this.LabelNumberOfCases1.Name = "LabelNumberOfCases1";
            this.LabelNumberOfCases1.Size = new System.Drawing.Size(84, 16);
            this.LabelNumberOfCases1.TabIndex = 13;
            this.LabelNumberOfCases1.Text = "Training Cases:";
            this.LabelNumberOfCases1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTrialCount
            // 
            this.labelTrialCount.Location = new System.Drawing.Point(302, 72);
            this.labelTrialCount.Name = "labelTrialCount";
            this.labelTrialCount.Size = new System.Drawing.Size(60, 16);
            this.labelTrialCount.TabIndex = 18;
            this.labelTrialCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(263, 72);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(40, 16);
            this.label2.TabIndex = 17;
            this.label2.Text = "Trials:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ButtonPause
            // 
            this.ButtonPause.Location = new System.Drawing.Point(336, 96);
            this.ButtonPause.Name = "ButtonPause";
            this.ButtonPause.Size = new System.Drawing.Size(60, 32);
            this.ButtonPause.TabIndex = 1;
            this.ButtonPause.Text = "&Pause";
            // 
            // FormTraining
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(402, 133);
            this.Controls.Add(this.ButtonPause);
            this.Controls.Add(this.labelTrialCount);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.LabelNumberOfCases2);
            this.Controls.Add(this.LabelNumberOfCases1);
            this.Controls.Add(this.labelTimeElapsed2);
            this.Controls.Add(this.labelTimeElapsed1);
            this.Controls.Add(this.LabelRms2);
            this.Controls.Add(this.LabelRms1);
            this.Controls.Add(this.LabelNodes2);
            this.Controls.Add(this.LabelNodes1);
            this.Controls.Add(this.LabelTypeOfNet2);
            this.Controls.Add(this.LabelTypeOfNet1);
            this.Controls.Add(this.LabelStoppingMessage);
            this.Controls.Add(this.ButtonStopTraining);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FormTraining";
            this.ResumeLayout(false);
		}
		#endregion

		private void OnClick(System.Object sender, System.EventArgs e)
		{
			if (_BNSTrainingMode)
			{
				FormBNSStopOptions stopOptions = new FormBNSStopOptions();
				stopOptions.ShowMe();
				// Cancel in the options dialog leaves _stopSearch false, so the search is not
				// marked as stopped.
				_BNSSearchStopped = stopOptions._stopSearch;
			}
			// Recorded in both modes; nothing in this class clears it again.
			_stopTrainingClicked = true;
		}

        private void OnPauseClick(object sender, EventArgs e)
        {
            // A click while paused arrives through the DoEvents call in the outer click's loop,
            // and it only sets the flag that ends that loop.
            if (_paused)//resume case
            {
                _shouldRestart = true;
            }
            else//Pause case
            {
                ButtonStopTraining.Enabled = false;

                _dialogCaptionSavedBeforePausing = this.Text;
                this.Text = "Neural Net Training Paused";

                ButtonPause.Text = "Restart";

                _paused = true;

                //Busy wait until hit restart again....
                while (!_shouldRestart)
                {
                    // The 100 ms sleep between message pumps keeps the wait from spinning the
                    // processor while clicks are still handled; the handler does not return until
                    // Restart is clicked.
                    System.Threading.Thread.Sleep(100);
                    System.Windows.Forms.Application.DoEvents();
                }//while

                //Reset state.
                _paused = false;
                _shouldRestart = false;

                ButtonPause.Text = "Pause";

                this.Text = _dialogCaptionSavedBeforePausing;

                ButtonStopTraining.Enabled = true;

            }//else
        }//OnPauseClick

		public void ShowMe()
		{
			// The window is placed at (10, 10) on the desktop; Show does not block, so control
			// returns to the caller at once.
			StartPosition = FormStartPosition.Manual;
			DesktopLocation = new Point(10, 10);
            this.Show();
			ButtonPause.Focus();
			this.Refresh();
			this.Activate();
		}

		public bool StopTrainingClicked 
		{
			get 
			{
				return _stopTrainingClicked;
			}
		}

		public bool StoppingMessageChanged 
		{
			get 
			{
				return _stoppingMessageChanged;
			}
		}

		public string StoppingMessage 
		{
			set 
			{
				LabelStoppingMessage.Text = value;
				// Stays true after the first assignment, telling callers that a message has been
				// written.
				_stoppingMessageChanged = true;
			}
		}

		public string TimeElapsed 
		{
			set 
			{
				labelTimeElapsed2.Text = value;
			}
		}
         
		public string TrialCount
		{
			set
			{
				labelTrialCount.Text = value;
			}
		}
         
		public string RmsString 
		{
			set 
			{
				LabelRms2.Text = value;
			}
		}

	}
}
