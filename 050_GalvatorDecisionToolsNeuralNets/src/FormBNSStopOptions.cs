/*
 * Modal dialog asking whether to stop the whole search or only the current net's training. ShowMe
 * attaches the button handlers and blocks in ShowDialog; OK stores the radio choice in
 * _stopSearch, Cancel sets _cancelled, and both hide the form, so callers read these fields after
 * ShowMe returns.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Galvator.DecisionTools.NeuralNets
{
internal class FormBNSStopOptions : Form
{
// PUBLIC/INTERNAL DATA MEMBERS

internal bool _cancelled;
/// <summary>
/// Set only by OK: true means stop searching, false means stop the current net but keep searching.
/// </summary>
internal bool _stopSearch;

// PRIVATE DATA MEMBERS

private RadioButton radioStopTraining;
private Button buttonOK;
private Button buttonCancel;
private RadioButton radioStopSearch;

// THE USUAL WINDOWS FORM GENERATED CODE

private System.ComponentModel.Container components = null;

// PUBLIC/INTERNAL FUNCTIONALITY

public FormBNSStopOptions()
{InitializeComponent();}

protected override void Dispose( bool disposing )
{if(disposing && components != null)
components.Dispose();

base.Dispose(disposing);}

private void InitializeComponent()
{
this.radioStopSearch = new System.Windows.Forms.RadioButton();
this.radioStopTraining = new System.Windows.Forms.RadioButton();
this.buttonOK = new System.Windows.Forms.Button();
this.buttonCancel = new System.Windows.Forms.Button();
this.SuspendLayout();
// 
// radioStopSearch
// 
this.radioStopSearch.Checked = true;
this.radioStopSearch.Location = new System.Drawing.Point(16, 16);
this.radioStopSearch.Name = "radioStopSearch";
this.radioStopSearch.Size = new System.Drawing.Size(272, 24);
this.radioStopSearch.TabIndex = 0;
this.radioStopSearch.TabStop = true;
this.radioStopSearch.Text = "Stop &search";
// 
// radioStopTraining
// 
this.radioStopTraining.Location = new System.Drawing.Point(16, 40);
this.radioStopTraining.Name = "radioStopTraining";
this.radioStopTraining.Size = new System.Drawing.Size(272, 24);
this.radioStopTraining.TabIndex = 1;
this.radioStopTraining.Text = "Stop training &current net, but continue search";
// 
// buttonOK
// 
this.buttonOK.Location = new System.Drawing.Point(112, 72);
this.buttonOK.Name = "buttonOK";
this.buttonOK.Size = new System.Drawing.Size(88, 24);
this.buttonOK.TabIndex = 2;
this.buttonOK.Text = "OK";
// 
// buttonCancel
// 
this.buttonCancel.Location = new System.Drawing.Point(208, 72);
this.buttonCancel.Name = "buttonCancel";
this.buttonCancel.Size = new System.Drawing.Size(88, 24);
this.buttonCancel.TabIndex = 3;
this.buttonCancel.Text = "Cancel";
// 
// FormBNSStopOptions
// 
this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
this.ClientSize = new System.Drawing.Size(304, 102);
this.ControlBox = false;
this.Controls.Add(this.buttonCancel);
this.Controls.Add(this.buttonOK);
this.Controls.Add(this.radioStopTraining);
this.Controls.Add(this.radioStopSearch);
this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
this.Name = "FormBNSStopOptions";
this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
this.Text = "Best Net Search Options";
this.ResumeLayout(false);

}

public void ShowMe()
{this.buttonOK.Click += new EventHandler(this.OnOKClick);
this.buttonCancel.Click += new EventHandler(this.OnCancelClick);

this.ShowDialog();}

private void OnOKClick(object sender, System.EventArgs e)
{_stopSearch = this.radioStopSearch.Checked;

this.Hide();}

private void OnCancelClick(object sender, System.EventArgs e)
{_cancelled = true;

this.Hide();}

}
}
