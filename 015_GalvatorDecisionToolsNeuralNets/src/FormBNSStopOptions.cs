/*
 * Modal dialog that asks whether a stop request ends the whole best net search or only the current
 * net's training. ShowMe attaches the button handlers and then blocks in ShowDialog until one of
 * the handlers hides the form. The caller then reads _stopSearch, and _cancelled tells it that
 * Cancel was pressed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// This is the dialog that asks the user what they want to
	/// do when the user clicks the Stop button during the search.
	/// </summary>
	internal class FormBNSStopOptions : System.Windows.Forms.Form
	{
		private System.Windows.Forms.RadioButton radioStopTraining;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.RadioButton radioStopSearch;
		private System.ComponentModel.Container components = null;
		
		/// <summary>
		/// Set only by Cancel, which leaves _stopSearch at its default of false.
		/// </summary>
		internal bool  _cancelled;
		internal bool  _stopSearch;

		public FormBNSStopOptions()
		{
			InitializeComponent();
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
			radioStopSearch = new System.Windows.Forms.RadioButton();
			radioStopTraining = new System.Windows.Forms.RadioButton();
			buttonOK = new System.Windows.Forms.Button();
			buttonCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// radioStopSearch
			// 
			radioStopSearch.Checked = true;
			radioStopSearch.Location = new System.Drawing.Point(16, 16);
			radioStopSearch.Name = "radioStopSearch";
			radioStopSearch.Size = new System.Drawing.Size(272, 24);
			radioStopSearch.TabIndex = 0;
			radioStopSearch.TabStop = true;
			radioStopSearch.Text = "Stop &search";
			// 
			// radioStopTraining
			// 
			radioStopTraining.Location = new System.Drawing.Point(16, 40);
			radioStopTraining.Name = "radioStopTraining";
			radioStopTraining.Size = new System.Drawing.Size(272, 24);
			radioStopTraining.TabIndex = 1;
			radioStopTraining.Text = "Stop training &current net, but continue search";
			// 
			// buttonOK
			// 
			buttonOK.Location = new System.Drawing.Point(112, 72);
			buttonOK.Name = "buttonOK";
			buttonOK.Size = new System.Drawing.Size(88, 24);
			buttonOK.TabIndex = 2;
			buttonOK.Text = "OK";
			// 
			// buttonCancel
			// 
			buttonCancel.Location = new System.Drawing.Point(208, 72);
			buttonCancel.Name = "buttonCancel";
			buttonCancel.Size = new System.Drawing.Size(88, 24);
			buttonCancel.TabIndex = 3;
			buttonCancel.Text = "Cancel";
			// 
			// FormBNSStopOptions
			// 
			AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			ClientSize = new System.Drawing.Size(304, 102);
			ControlBox = false;
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.radioStopTraining);
			this.Controls.Add(this.radioStopSearch);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Name = "FormBNSStopOptions";
			StartPosition = FormStartPosition.CenterParent;
			Text = "Best Net Search Options";
			this.ResumeLayout(false);

		}
		#endregion

		public void ShowMe()
		{
			buttonOK.Click += new System.EventHandler(this.OnOKClick);
			buttonCancel.Click += new System.EventHandler(this.OnCancelClick);
			// Hiding the form from either click handler is what returns control from this call.
			ShowDialog();
		}

		private void OnOKClick(System.Object sender, System.EventArgs e)
		{
			// True when "Stop search", the default choice, is still selected.
			_stopSearch = radioStopSearch.Checked;
			this.Hide();
		}

		private void OnCancelClick(System.Object sender, System.EventArgs e)
		{
			_cancelled = true;
			this.Hide();
		}

	}
}
