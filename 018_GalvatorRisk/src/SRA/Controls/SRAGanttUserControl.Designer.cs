namespace Galvator.Risk.SRA.Controls
{
  partial class SRAGanttUserControl
  {
    private System.ComponentModel.IContainer components;

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }

      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.DXNavigationPaneDetails = new DevExpress.XtraBars.Navigation.NavigationPane();
      this.DXNavigationPageDetails = new DevExpress.XtraBars.Navigation.NavigationPage();
      this.DXGridStats = new DevExpress.XtraGrid.GridControl();
      this.DXGridViewStats = new DevExpress.XtraGrid.Views.Grid.GridView();
      this.DXGantt = new DevExpress.XtraGantt.GanttControl();
      ((System.ComponentModel.ISupportInitialize)(this.DXNavigationPaneDetails)).BeginInit();
      this.DXNavigationPaneDetails.SuspendLayout();
      this.DXNavigationPageDetails.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridStats)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewStats)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGantt)).BeginInit();
      this.SuspendLayout();
      // 
      // DXNavigationPaneDetails
      // 
      this.DXNavigationPaneDetails.Controls.Add(this.DXNavigationPageDetails);
      this.DXNavigationPaneDetails.Dock = System.Windows.Forms.DockStyle.Right;
      this.DXNavigationPaneDetails.ItemOrientation = System.Windows.Forms.Orientation.Vertical;
      this.DXNavigationPaneDetails.Location = new System.Drawing.Point(742, 0);
      this.DXNavigationPaneDetails.Name = "DXNavigationPaneDetails";
      this.DXNavigationPaneDetails.PageProperties.ShowCollapseButton = false;
      this.DXNavigationPaneDetails.PageProperties.ShowExpandButton = false;
      this.DXNavigationPaneDetails.Pages.AddRange(new DevExpress.XtraBars.Navigation.NavigationPageBase[] {
            this.DXNavigationPageDetails});
      this.DXNavigationPaneDetails.RegularSize = new System.Drawing.Size(285, 494);
      this.DXNavigationPaneDetails.SelectedPage = this.DXNavigationPageDetails;
      this.DXNavigationPaneDetails.Size = new System.Drawing.Size(27, 494);
      this.DXNavigationPaneDetails.State = DevExpress.XtraBars.Navigation.NavigationPaneState.Collapsed;
      this.DXNavigationPaneDetails.TabIndex = 1;
      this.DXNavigationPaneDetails.Text = "Statistics";
      this.DXNavigationPaneDetails.StateChanged += new DevExpress.XtraBars.Navigation.StateChangedEventHandler(this.DXNavigationPaneDetails_StateChanged);
      this.DXNavigationPaneDetails.SizeChanged += new System.EventHandler(this.DXNavigationPaneDetails_SizeChanged);
      this.DXNavigationPaneDetails.VisibleChanged += new System.EventHandler(this.DXNavigationPaneDetails_VisibleChanged);
      // 
      // DXNavigationPageDetails
      // 
      this.DXNavigationPageDetails.Caption = "Statistics";
      this.DXNavigationPageDetails.Controls.Add(this.DXGridStats);
      this.DXNavigationPageDetails.Name = "DXNavigationPageDetails";
      this.DXNavigationPageDetails.Size = new System.Drawing.Size(0, 0);
      // 
      // DXGridStats
      // 
      this.DXGridStats.Dock = System.Windows.Forms.DockStyle.Fill;
      this.DXGridStats.Location = new System.Drawing.Point(0, 0);
      this.DXGridStats.MainView = this.DXGridViewStats;
      this.DXGridStats.Name = "DXGridStats";
      this.DXGridStats.Size = new System.Drawing.Size(0, 0);
      this.DXGridStats.TabIndex = 4;
      this.DXGridStats.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.DXGridViewStats});
      // 
      // DXGridViewStats
      // 
      this.DXGridViewStats.GridControl = this.DXGridStats;
      this.DXGridViewStats.LevelIndent = 0;
      this.DXGridViewStats.Name = "DXGridViewStats";
      this.DXGridViewStats.OptionsView.ShowGroupPanel = false;
      this.DXGridViewStats.OptionsView.ShowIndicator = false;
      this.DXGridViewStats.OptionsView.ShowColumnHeaders = false;
      this.DXGridViewStats.OptionsSelection.MultiSelect = true;
      this.DXGridViewStats.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CellSelect;
      this.DXGridViewStats.CustomDrawCell += new DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventHandler(this.DXGridViewStats_CustomDrawCell);
      this.DXGridViewStats.PopupMenuShowing += new DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventHandler(this.DXGridViewStats_PopupMenuShowing);
      // 
      // DXGantt
      // 
      this.DXGantt.Dock = System.Windows.Forms.DockStyle.Fill;
      this.DXGantt.Location = new System.Drawing.Point(0, 0);
      this.DXGantt.Name = "DXGantt";
      this.DXGantt.Size = new System.Drawing.Size(742, 494);
      this.DXGantt.TabIndex = 2;
      this.DXGantt.SplitterPositionChanged += new System.EventHandler(this.DXGantt_SplitterPositionChanged);
      this.DXGantt.RequestTimescaleRulers += new DevExpress.XtraGantt.RequestTimescaleRulersEventHandler(this.DXGantt_RequestTimescaleRulers);
      this.DXGantt.CustomDrawTimescaleColumn += new DevExpress.XtraGantt.CustomDrawTimescaleColumnEventHandler(this.DXGantt_CustomDrawTimescaleColumn);
      this.DXGantt.TaskPopupMenuShowing += new DevExpress.XtraGantt.GanttTaskPopupMenuShowingEventHandler(this.DXGantt_TaskPopupMenuShowing);
      this.DXGantt.TreeListPopupMenuShowing += new DevExpress.XtraTreeList.PopupMenuShowingEventHandler(this.DXGantt_TreeListPopupMenuShowing);
      this.DXGantt.ColumnWidthChanged += new DevExpress.XtraTreeList.ColumnWidthChangedEventHandler(this.DXGantt_ColumnWidthChanged);
      this.DXGantt.RowClick += new DevExpress.XtraTreeList.RowClickEventHandler(this.DXGantt_RowClick);
      this.DXGantt.FocusedNodeChanged += new DevExpress.XtraTreeList.FocusedNodeChangedEventHandler(this.DXGantt_FocusedNodeChanged);
      this.DXGantt.Load += new System.EventHandler(this.DXGantt_Load);
      this.DXGantt.PaintEx += new DevExpress.XtraTreeList.TreeListPaintEventHandler(this.DXGantt_PaintEx);
      this.DXGantt.ControlAdded += new System.Windows.Forms.ControlEventHandler(this.DXGantt_ControlAdded);
      // 
      // SRAGanttUserControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.DXGantt);
      this.Controls.Add(this.DXNavigationPaneDetails);
      this.Name = "SRAGanttUserControl";
      this.Size = new System.Drawing.Size(769, 494);
      ((System.ComponentModel.ISupportInitialize)(this.DXNavigationPaneDetails)).EndInit();
      this.DXNavigationPaneDetails.ResumeLayout(false);
      this.DXNavigationPageDetails.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.DXGridStats)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewStats)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGantt)).EndInit();
      this.ResumeLayout(false);
    }

    private DevExpress.XtraBars.Navigation.NavigationPane DXNavigationPaneDetails;
    private DevExpress.XtraBars.Navigation.NavigationPage DXNavigationPageDetails;
    private DevExpress.XtraGantt.GanttControl DXGantt;
    internal DevExpress.XtraGrid.GridControl DXGridStats;
    internal DevExpress.XtraGrid.Views.Grid.GridView DXGridViewStats;
  }
}
