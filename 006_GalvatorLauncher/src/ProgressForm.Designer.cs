namespace Galvator.Launcher {
    partial class ProgressForm {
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
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.DXLabelStatus = new DevExpress.XtraEditors.LabelControl();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Appearance.BackColor = System.Drawing.Color.White;
            this.DXPanelRoot.Appearance.Options.UseBackColor = true;
            this.DXPanelRoot.Controls.Add(this.TableLayoutPanel1);
            this.DXPanelRoot.Size = new System.Drawing.Size(405, 66);
            this.DXPanelRoot.TabIndex = 1;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.DXLabelStatus, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.PictureBox1, 0, 0);
            this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Margin = new System.Windows.Forms.Padding(5);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(405, 66);
            this.TableLayoutPanel1.TabIndex = 2;
            // 
            // DXLabelStatus
            // 
            this.DXLabelStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.DXLabelStatus.Appearance.ForeColor = System.Drawing.Color.Black;
            this.DXLabelStatus.Appearance.Options.UseForeColor = true;
            this.DXLabelStatus.Location = new System.Drawing.Point(65, 29);
            this.DXLabelStatus.Margin = new System.Windows.Forms.Padding(8, 10, 5, 5);
            this.DXLabelStatus.Name = "DXLabelStatus";
            this.DXLabelStatus.Size = new System.Drawing.Size(47, 13);
            this.DXLabelStatus.TabIndex = 4;
            this.DXLabelStatus.Text = "Main Text";
            // 
            // PictureBox1
            // 
            this.PictureBox1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.PictureBox1.Image = global::Galvator.Launcher.Properties.Resources._RISK_v8_48x48;
            this.PictureBox1.Location = new System.Drawing.Point(6, 8);
            this.PictureBox1.Margin = new System.Windows.Forms.Padding(6, 3, 3, 3);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(48, 49);
            this.PictureBox1.TabIndex = 3;
            this.PictureBox1.TabStop = false;
            // 
            // Appearance
            // 
            this.Appearance.BackColor = System.Drawing.Color.White;
            this.Appearance.BackColor2 = System.Drawing.Color.White;
            this.Appearance.BorderColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.Appearance.Options.UseBorderColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(405, 66);
            this.ControlBox = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.IconOptions.ShowIcon = false;
            this.Location = new System.Drawing.Point(0, 0);
            this.LookAndFeel.UseDefaultLookAndFeel = false;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProgressForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "@RISK for Excel";
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal DevExpress.XtraEditors.LabelControl DXLabelStatus;
        internal System.Windows.Forms.PictureBox PictureBox1;
    }
}
