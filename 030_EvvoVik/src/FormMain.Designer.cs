namespace EvvoVik
{
	partial class FormMain
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
            this.groupBoxTests = new System.Windows.Forms.GroupBox();
            this.labelStatus = new System.Windows.Forms.Label();
            this.buttonRunTests = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBoxLogging = new System.Windows.Forms.GroupBox();
            this.checkBoxLogging = new System.Windows.Forms.CheckBox();
            this.label3 = new System.Windows.Forms.Label();
            this.groupBoxTests.SuspendLayout();
            this.groupBoxLogging.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxTests
            // 
            this.groupBoxTests.Controls.Add(this.labelStatus);
            this.groupBoxTests.Controls.Add(this.buttonRunTests);
            this.groupBoxTests.Controls.Add(this.label1);
            this.groupBoxTests.Location = new System.Drawing.Point(7, 8);
            this.groupBoxTests.Name = "groupBoxTests";
            this.groupBoxTests.Size = new System.Drawing.Size(562, 109);
            this.groupBoxTests.TabIndex = 1;
            this.groupBoxTests.TabStop = false;
            this.groupBoxTests.Text = "Diagnostic Tests";
            // 
            // labelStatus
            // 
            this.labelStatus.Location = new System.Drawing.Point(114, 58);
            this.labelStatus.Name = "labelStatus";
            this.labelStatus.Size = new System.Drawing.Size(422, 41);
            this.labelStatus.TabIndex = 2;
            // 
            // buttonRunTests
            // 
            this.buttonRunTests.Location = new System.Drawing.Point(20, 54);
            this.buttonRunTests.Name = "buttonRunTests";
            this.buttonRunTests.Size = new System.Drawing.Size(88, 24);
            this.buttonRunTests.TabIndex = 1;
            this.buttonRunTests.Text = "Run Tests";
            this.buttonRunTests.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(17, 21);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(539, 36);
            this.label1.TabIndex = 0;
            this.label1.Text = "Clicking the button below will run a set of queries on your system, and tests of " +
    "various Galvator software components.  It will generate an output file which you" +
    " can then send to Galvator via email.";
            // 
            // groupBoxLogging
            // 
            this.groupBoxLogging.Controls.Add(this.checkBoxLogging);
            this.groupBoxLogging.Controls.Add(this.label3);
            this.groupBoxLogging.Location = new System.Drawing.Point(6, 120);
            this.groupBoxLogging.Name = "groupBoxLogging";
            this.groupBoxLogging.Size = new System.Drawing.Size(562, 109);
            this.groupBoxLogging.TabIndex = 2;
            this.groupBoxLogging.TabStop = false;
            this.groupBoxLogging.Text = "Runtime Logging";
            // 
            // checkBoxLogging
            // 
            this.checkBoxLogging.Location = new System.Drawing.Point(26, 70);
            this.checkBoxLogging.Name = "checkBoxLogging";
            this.checkBoxLogging.Size = new System.Drawing.Size(520, 18);
            this.checkBoxLogging.TabIndex = 1;
            this.checkBoxLogging.Text = "Enable Runtime Logging of DecisionTools Applications";
            this.checkBoxLogging.UseVisualStyleBackColor = true;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(21, 21);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(535, 66);
            this.label3.TabIndex = 0;
            this.label3.Text = resources.GetString("label3.Text");
            // 
            // FormMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(574, 235);
            this.Controls.Add(this.groupBoxLogging);
            this.Controls.Add(this.groupBoxTests);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMain";
            this.Text = "Product Diagnostics";
            this.groupBoxTests.ResumeLayout(false);
            this.groupBoxLogging.ResumeLayout(false);
            this.ResumeLayout(false);

		}

        #endregion

        private System.Windows.Forms.GroupBox groupBoxTests;
        private System.Windows.Forms.Button buttonRunTests;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label labelStatus;
        private System.Windows.Forms.GroupBox groupBoxLogging;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox checkBoxLogging;
	}
}
