namespace Galvator.Risk.SRA.Forms
{
    partial class SRAScheduleAuditDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if ( disposing && ( components != null ) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( SRAScheduleAuditDialog ) );
            this.DXGridControl = new DevExpress.XtraGrid.GridControl();
            this.DXGridViewMain = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.DXDropDownButtonSettings = new DevExpress.XtraEditors.DropDownButton();
            this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
            this.DXDropDownButtonExport = new DevExpress.XtraEditors.DropDownButton();
            this.TLPMain = new System.Windows.Forms.TableLayoutPanel();
            this.DXLabelErrorDescription = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelHeader = new DevExpress.XtraEditors.LabelControl();
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelBottom ) ).BeginInit();
            this.DXPanelBottom.SuspendLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelMain ) ).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelRoot ) ).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.DXGridControl ) ).BeginInit();
            ( (System.ComponentModel.ISupportInitialize)( this.DXGridViewMain ) ).BeginInit();
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelSeparator3 ) ).BeginInit();
            this.TLPMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Controls.Add( this.DXDropDownButtonExport );
            this.DXPanelBottom.Controls.Add( this.DXDropDownButtonSettings );
            this.DXPanelBottom.Controls.Add( this.DXPanelSeparator3 );
            this.DXPanelBottom.Location = new System.Drawing.Point( 5, 438 );
            this.DXPanelBottom.Margin = new System.Windows.Forms.Padding( 2 );
            this.DXPanelBottom.Size = new System.Drawing.Size( 638, 24 );
            this.DXPanelBottom.TabIndex = 15;
            this.DXPanelBottom.Controls.SetChildIndex( this.DXPanelSeparator3, 0 );
            this.DXPanelBottom.Controls.SetChildIndex( this.DXDropDownButtonSettings, 0 );
            this.DXPanelBottom.Controls.SetChildIndex( this.DXDropDownButtonExport, 0 );
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add( this.TLPMain );
            this.DXPanelMain.Margin = new System.Windows.Forms.Padding( 2 );
            this.DXPanelMain.Size = new System.Drawing.Size( 638, 429 );
            this.DXPanelMain.TabIndex = 5;
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Margin = new System.Windows.Forms.Padding( 2 );
            this.DXPanelRoot.Size = new System.Drawing.Size( 648, 468 );
            this.DXPanelRoot.TabIndex = 4;
            // 
            // DXGridControl
            // 
            this.DXGridControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXGridControl.EmbeddedNavigator.Margin = new System.Windows.Forms.Padding( 2 );
            this.DXGridControl.Location = new System.Drawing.Point( 2, 31 );
            this.DXGridControl.MainView = this.DXGridViewMain;
            this.DXGridControl.Margin = new System.Windows.Forms.Padding( 2 );
            this.DXGridControl.Name = "DXGridControl";
            this.DXGridControl.Size = new System.Drawing.Size( 634, 311 );
            this.DXGridControl.TabIndex = 8;
            this.DXGridControl.ViewCollection.AddRange( new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.DXGridViewMain} );
            // 
            // DXGridViewMain
            // 
            this.DXGridViewMain.DetailHeight = 182;
            this.DXGridViewMain.GridControl = this.DXGridControl;
            this.DXGridViewMain.LevelIndent = 0;
            this.DXGridViewMain.Name = "DXGridViewMain";
            this.DXGridViewMain.PreviewIndent = 0;
            this.DXGridViewMain.CustomDrawEmptyForeground += new DevExpress.XtraGrid.Views.Base.CustomDrawEventHandler( this.DXGridViewMain_CustomDrawEmptyForeground );
            this.DXGridViewMain.FocusedRowObjectChanged += new DevExpress.XtraGrid.Views.Base.FocusedRowObjectChangedEventHandler( this.DXGridViewMain_FocusedRowObjectChanged );
            this.DXGridViewMain.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler( this.DXGridViewMain_CustomUnboundColumnData );
            this.DXGridViewMain.CustomColumnDisplayText += new DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventHandler( this.DXGridViewMain_CustomColumnDisplayText );
            // 
            // DXDropDownButtonSettings
            // 
            this.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonSettings.Location = new System.Drawing.Point( 28, 0 );
            this.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings";
            this.DXDropDownButtonSettings.Size = new System.Drawing.Size( 24, 24 );
            this.DXDropDownButtonSettings.TabIndex = 18;
            this.DXDropDownButtonSettings.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler( this.DXDropDownButtonSettings_ShowDropDownControl );
            // 
            // DXPanelSeparator3
            // 
            this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXPanelSeparator3.Location = new System.Drawing.Point( 24, 0 );
            this.DXPanelSeparator3.Name = "DXPanelSeparator3";
            this.DXPanelSeparator3.Size = new System.Drawing.Size( 4, 24 );
            this.DXPanelSeparator3.TabIndex = 17;
            // 
            // DXDropDownButtonExport
            // 
            this.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right;
            this.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.DXDropDownButtonExport.Location = new System.Drawing.Point( 527, 0 );
            this.DXDropDownButtonExport.Name = "DXDropDownButtonExport";
            this.DXDropDownButtonExport.Size = new System.Drawing.Size( 24, 24 );
            this.DXDropDownButtonExport.TabIndex = 19;
            this.DXDropDownButtonExport.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler( this.DXDropDownButtonExport_ShowDropDownControl );
            // 
            // TLPMain
            // 
            this.TLPMain.ColumnCount = 1;
            this.TLPMain.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.TLPMain.Controls.Add( this.DXGridControl, 0, 2 );
            this.TLPMain.Controls.Add( this.DXLabelErrorDescription, 0, 4 );
            this.TLPMain.Controls.Add( this.DXLabelHeader, 0, 0 );
            this.TLPMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TLPMain.Location = new System.Drawing.Point( 0, 0 );
            this.TLPMain.Name = "TLPMain";
            this.TLPMain.RowCount = 5;
            this.TLPMain.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.TLPMain.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 10F ) );
            this.TLPMain.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.TLPMain.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 10F ) );
            this.TLPMain.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 75F ) );
            this.TLPMain.Size = new System.Drawing.Size( 638, 429 );
            this.TLPMain.TabIndex = 6;
            // 
            // DXLabelErrorDescription
            // 
            this.DXLabelErrorDescription.Appearance.Options.UseTextOptions = true;
            this.DXLabelErrorDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top;
            this.DXLabelErrorDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.DXLabelErrorDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXLabelErrorDescription.Location = new System.Drawing.Point( 3, 357 );
            this.DXLabelErrorDescription.Name = "DXLabelErrorDescription";
            this.DXLabelErrorDescription.Size = new System.Drawing.Size( 632, 69 );
            this.DXLabelErrorDescription.TabIndex = 14;
            this.DXLabelErrorDescription.Text = resources.GetString( "DXLabelErrorDescription.Text" );
            this.DXLabelErrorDescription.UseMnemonic = false;
            // 
            // DXLabelHeader
            // 
            this.DXLabelHeader.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXLabelHeader.Location = new System.Drawing.Point( 3, 3 );
            this.DXLabelHeader.Name = "DXLabelHeader";
            this.DXLabelHeader.Size = new System.Drawing.Size( 632, 13 );
            this.DXLabelHeader.TabIndex = 7;
            this.DXLabelHeader.Text = "Items which could impact risk analysis results were found:";
            this.DXLabelHeader.UseMnemonic = false;
            // 
            // SRAScheduleAuditDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size( 648, 468 );
            this.Location = new System.Drawing.Point( 0, 0 );
            this.Margin = new System.Windows.Forms.Padding( 2 );
            this.Name = "SRAScheduleAuditDialog";
            this.Text = "SRAScheduleAudit";
            this.Controls.SetChildIndex( this.DXPanelRoot, 0 );
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelBottom ) ).EndInit();
            this.DXPanelBottom.ResumeLayout( false );
            this.DXPanelBottom.PerformLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelMain ) ).EndInit();
            this.DXPanelMain.ResumeLayout( false );
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelRoot ) ).EndInit();
            this.DXPanelRoot.ResumeLayout( false );
            ( (System.ComponentModel.ISupportInitialize)( this.DXGridControl ) ).EndInit();
            ( (System.ComponentModel.ISupportInitialize)( this.DXGridViewMain ) ).EndInit();
            ( (System.ComponentModel.ISupportInitialize)( this.DXPanelSeparator3 ) ).EndInit();
            this.TLPMain.ResumeLayout( false );
            this.TLPMain.PerformLayout();
            this.ResumeLayout( false );
            this.PerformLayout();
        }

        #endregion

        private DevExpress.XtraGrid.GridControl DXGridControl;
        private DevExpress.XtraGrid.Views.Grid.GridView DXGridViewMain;
        internal DevExpress.XtraEditors.DropDownButton DXDropDownButtonSettings;
        internal DevExpress.XtraEditors.PanelControl DXPanelSeparator3;
        internal DevExpress.XtraEditors.DropDownButton DXDropDownButtonExport;
        private System.Windows.Forms.TableLayoutPanel TLPMain;
        private DevExpress.XtraEditors.LabelControl DXLabelErrorDescription;
        private DevExpress.XtraEditors.LabelControl DXLabelHeader;
    }
}
