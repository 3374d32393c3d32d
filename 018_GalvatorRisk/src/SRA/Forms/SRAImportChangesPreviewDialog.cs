/*
 * Shows the tasks a reimport will update, create or delete, one grid per tab, and lets the user
 * confirm with OK. SetDialogState splits the change log by action, turns each updated task into
 * one row per changed column, binds the three grids, stores the per-tab counts in
 * DialogConfiguration and then calls UpdateDialogState. UpdateDialogState builds the columns of
 * the active grid on first use, refreshes its column properties, selects the matching tab and
 * writes every tab's count and warning tooltip. Cells are not stored in the rows: the unbound
 * column handlers raise GetOldTaskFieldValue or GetNewTaskFieldValue and show whatever value the
 * subscriber puts in the event args. Tab switches are reported through DisplayModeChanged, and
 * export menu items raise GenerateReportRequested.
 */
using DevExpress.Utils.Menu;
using DevExpress.XtraBars;
using DevExpress.XtraBars.Docking;
using DevExpress.XtraEditors;
using DevExpress.XtraExport;
using DevExpress.XtraExport.Csv;
using DevExpress.XtraExport.Helpers;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Localization;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraPrinting;
using DevExpress.XtraTab;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Native;
using Galvator.DT.Reporting;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using System;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace Galvator.Risk.SRA.Forms
{
  public class SRAImportChangesPreviewDialog : SRABaseDialog, ISRAImportChangesPreviewDialog
  {
    /// <summary>
    /// True only while UpdateDialogState runs, so its own change of the selected tab does not raise
    /// DisplayModeChanged back to the listener.
    /// </summary>
    private bool m_PreventEvents;
    private IContainer components;
    internal TableLayoutPanel TableLayoutPanel1;
    internal LabelControl DXLabelHeader;
    internal GridControl DXGridUpdated;
    internal GridView DXGridViewUpdated;
    internal DropDownButton DXDropDownButtonExport;
    internal DropDownButton DXDropDownButtonSettings;
    internal PanelControl DXPanelSeparator3;
    private PalTabControl PalTabMain;
    private XtraTabPage DXTabUpdated;
    private XtraTabPage DXTabCreated;
    private XtraTabPage DXTabDeleted;
    internal GridControl DXGridCreated;
    internal GridView DXGridViewCreated;
    internal GridControl DXGridDeleted;
    internal GridView DXGridViewDeleted;

    /// <summary>
    /// Raised by the three send/export menu items with their destination, and only when something
    /// is subscribed.
    /// </summary>
    public event Action<ReportDestinationType> GenerateReportRequested;

    /// <summary>
    /// Carries the mode cast from the newly selected tab index; this class does not change
    /// DialogConfiguration.DisplayMode itself when the tab changes.
    /// </summary>
    public event Action<SRAImportChangesPreviewDialogDisplayMode> DisplayModeChanged;

    /// <summary>
    /// The deleted grid and the ValueBefore cells raise this with the old unique ID; the handlers
    /// call it without a null check inside a catch-all, so with no subscriber the cell value stays
    /// unset.
    /// </summary>
    public event Action<GetTaskFieldValueEventArgs> GetOldTaskFieldValue;

    /// <summary>
    /// Supplies the after-reimport value for a task's field, looked up by the new unique ID; the
    /// handler reads it back from the args' Value.
    /// </summary>
    public event Action<GetTaskFieldValueEventArgs> GetNewTaskFieldValue;

    /// <summary>
    /// InitializeComponent must run first, because the localizer and the drop-down setup work on
    /// controls it creates.
    /// </summary>
    internal SRAImportChangesPreviewDialog(RiskContext p_Context)
      : base(p_Context)
    {
      this.InitializeComponent();
      this.DialogConfiguration = new SRAImportChangesDialogConfiguration();
      this.Localizer.SetWindowCaption();
      this.Localizer.SetControlText(this.DXLabelHeader);
      this.FormBorderStyle = FormBorderStyle.Sizable;
      this.SizeGripStyle = SizeGripStyle.Hide;
      this.InitializeStandardDropDownButton(this.DXDropDownButtonExport, StandardDropDownButton.Export);
      this.InitializeStandardDropDownButton(this.DXDropDownButtonSettings, StandardDropDownButton.Settings);
      DXGridUtil.RemoveIconsFromFindPanelPopups(this.DXGridUpdated, this.BarManager);
    }

    /// <summary>
    /// Get-only and set once in the constructor; holds the display mode, the field collections per
    /// mode and the counts shown on the tabs.
    /// </summary>
    public SRAImportChangesDialogConfiguration DialogConfiguration { get; }

    /// <summary>
    /// Example: one Update entry with three updated columns plus two Add entries gives three rows
    /// in the updated grid, two in the created grid and none in the deleted grid, while the tabs
    /// count 1, 2 and 0, so the updated count is tasks, not rows.
    /// </summary>
    public void SetDialogState(IEnumerable<ReimportChangeLog> p_ChangeLog)
    {
      List<UpdateDetail> updateDetailList = new List<UpdateDetail>();
      // A deferred query, evaluated once by the loop and again by Count() below.
      var sourceChanges = p_ChangeLog.Where(x => x.Action == ReimportAction.Update);
      foreach (var sourceTask in sourceChanges)
      {
        foreach (var updatedColumn in sourceTask.UpdatedColumns)
        {
          // Each row carries both the old and the new unique ID so the Before and After cells can
          // look up their own side.
          updateDetailList.Add(new UpdateDetail(sourceTask.Source,
            sourceTask.UniqueIDOld, sourceTask.UniqueIDNew, updatedColumn));
        }
      }
      // Each grid gets a materialized list, as the grid binds only to lists.
      this.DXGridUpdated.DataSource = updateDetailList;
      this.DXGridCreated.DataSource = p_ChangeLog.Where(x => x.Action == ReimportAction.Add).ToList();
      this.DXGridDeleted.DataSource = p_ChangeLog.Where(x => x.Action == ReimportAction.Delete).ToList();
      // The tabs' counts: tasks updated, created and deleted.
      this.DialogConfiguration.NumUpdatedTasks = sourceChanges.Count();
      this.DialogConfiguration.NumCreatedTasks = p_ChangeLog.Count(x => x.Action == ReimportAction.Add);
      this.DialogConfiguration.NumDeletedTasks = p_ChangeLog.Count(x => x.Action == ReimportAction.Delete);

      // Makes the grids ask the unbound column handlers for their values again.
      this.DXGridUpdated.RefreshDataSource();
      this.DXGridCreated.RefreshDataSource();
      this.DXGridDeleted.RefreshDataSource();
      this.UpdateDialogState();
    }

    public void UpdateDialogState()
    {
      this.m_PreventEvents = true;
      try
      {
        SRAImportChangesPreviewDialogDisplayMode displayMode = this.DialogConfiguration.DisplayMode;
        GridView gridViewByDisplayMode = this.GetGridViewByDisplayMode(displayMode);
        RiskFieldInfoCollection fieldsByDisplayMode = this.DialogConfiguration.GetFieldsByDisplayMode(displayMode);
        // An empty ViewCaption marks a view that has not been customized yet;
        // ApplyCustomizationsToGridView sets it to the fields' caption, so the columns are built
        // once per view unless that caption is itself empty.
        if (string.IsNullOrEmpty(gridViewByDisplayMode.ViewCaption))
          this.ApplyCustomizationsToGridView(ref gridViewByDisplayMode, fieldsByDisplayMode);

        // Property updates are batched between BeginUpdate and EndUpdate; fields with no column of
        // the same name are skipped.
        gridViewByDisplayMode.BeginUpdate();
        foreach (RiskFieldInfo riskFieldInfo in fieldsByDisplayMode)
        {
          GridColumn column = gridViewByDisplayMode.Columns.ColumnByFieldName(riskFieldInfo.Name);
          if (column != null)
            DXGridUtil.UpdateUnboundGridColumnProperties(ref column, riskFieldInfo);
        }
        gridViewByDisplayMode.EndUpdate();
        DXGridUtil.ApplyBestFit(gridViewByDisplayMode, GridBestFitMode.Fast, 20, "TaskName", 0, 300);

        this.PalTabMain.BeginUpdate();
        // Needs each display mode's integer value to be the index of its tab page, in the Updated,
        // Created, Deleted order InitializeComponent adds them.
        this.PalTabMain.SelectedTabPageIndex = (int) displayMode;
        // Runs over every mode, so inactive tabs also get their current count and tooltip.
        foreach (SRAImportChangesPreviewDialogDisplayMode changesPreviewDialogDisplayMode in Enum.GetValues(typeof (SRAImportChangesPreviewDialogDisplayMode)))
        {
          var index = (int) changesPreviewDialogDisplayMode;
          var xtraTabPage = this.PalTabMain.TabPages[index];
          RiskFieldInfoCollection tabFields = this.DialogConfiguration.GetFieldsByDisplayMode(changesPreviewDialogDisplayMode);
          var numValue = this.GetTabCountByDisplayMode(changesPreviewDialogDisplayMode);
          // The warning tooltip is turned on only when that mode's fields carry a non-empty Note.
          this.PalTabMain.WarningTooltips[xtraTabPage].Enabled = !string.IsNullOrEmpty(tabFields.Note);
          this.PalTabMain.WarningTooltips[xtraTabPage].Text = tabFields.Note;
          // N0 gives a whole number with group separators, for example 1234 as 1,234 under an
          // English culture.
          this.Localizer.SetControlText(xtraTabPage, null, numValue.ToString("N0"), null, null);
        }
        this.PalTabMain.EndUpdate();
      }
      finally
      {
        // In finally so the flag is cleared even if a mode lookup throws, otherwise tab changes
        // would stay silenced.
        this.m_PreventEvents = false;
      }
    }

    /// <summary>
    /// Hands all three grid views to the report; any exception reaches the caller.
    /// </summary>
    public void GenerateReport(Galvator.DT.Reporting.Report p_Report)
    {
      try
      {
        p_Report.GenerateGridReport(Context, this, DXGridViewUpdated, DXGridViewCreated, DXGridViewDeleted);
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Replaces all columns of the view with one unbound column per field, whose values come from
    /// the CustomUnboundColumnData handlers.
    /// </summary>
    private void ApplyCustomizationsToGridView(
      ref GridView p_GridView,
      RiskFieldInfoCollection p_Fields)
    {
      DXGridUtil.ApplyGridViewDefaults(ref p_GridView);
      p_GridView.ViewCaption = p_Fields.Caption;
      p_GridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect;
      p_GridView.FocusRectStyle = DrawFocusRectStyle.CellFocus;
      p_GridView.OptionsDetail.EnableMasterViewMode = false;
      // Cell merging is on only for the updated view, where one task spans several rows, one per
      // changed column.
      p_GridView.OptionsView.AllowCellMerge = this.DialogConfiguration.DisplayMode == SRAImportChangesPreviewDialogDisplayMode.UpdatedTasks;
      // The grid is initialized before its columns are cleared and rebuilt.
      p_GridView.GridControl.ForceInitialize();
      p_GridView.Columns.Clear();
      p_GridView.GridControl.BeginUpdate();
      foreach (RiskFieldInfo p_Field in p_Fields)
        DXGridUtil.AddUnboundGridColumn(ref p_GridView, p_Field, true);
      p_GridView.GridControl.EndUpdate();
    }

    /// <summary>
    /// Maps a display mode to its grid view; any other value throws ArgumentOutOfRangeException.
    /// </summary>
    private GridView GetGridViewByDisplayMode(
      SRAImportChangesPreviewDialogDisplayMode p_DisplayMode)
    {
      switch (p_DisplayMode)
      {
        case SRAImportChangesPreviewDialogDisplayMode.UpdatedTasks:
          return this.DXGridViewUpdated;
        case SRAImportChangesPreviewDialogDisplayMode.CreatedTasks:
          return this.DXGridViewCreated;
        case SRAImportChangesPreviewDialogDisplayMode.DeletedTasks:
          return this.DXGridViewDeleted;
        default:
          throw new ArgumentOutOfRangeException("DisplayMode");
      }
    }

    /// <summary>
    /// Returns the stored count for the mode's tab, throwing for unknown modes like
    /// GetGridViewByDisplayMode.
    /// </summary>
    private int GetTabCountByDisplayMode(SRAImportChangesPreviewDialogDisplayMode p_DisplayMode)
    {
      switch (p_DisplayMode)
      {
        case SRAImportChangesPreviewDialogDisplayMode.UpdatedTasks:
          return this.DialogConfiguration.NumUpdatedTasks;
        case SRAImportChangesPreviewDialogDisplayMode.CreatedTasks:
          return this.DialogConfiguration.NumCreatedTasks;
        case SRAImportChangesPreviewDialogDisplayMode.DeletedTasks:
          return this.DialogConfiguration.NumDeletedTasks;
        default:
          throw new ArgumentOutOfRangeException("DisplayMode");
      }
    }

    protected override void OnHelpClick(object sender, EventArgs e) => this.Context.DisplayHelp(HelpContext.SRA_ReImportChangePreviewDialog);

    /// <summary>
    /// DialogResult.None keeps the form open; Validate returns true, so OK always closes it.
    /// </summary>
    protected override void OnOKClick(object sender, EventArgs e) => this.DialogResult = this.Validate() ? DialogResult.OK : DialogResult.None;

    private bool Validate() => true;

    /// <summary>
    /// Writes the localized NoTasksFound text centered in an empty grid. Example: bounds 700 by 400
    /// and text 100 by 13 give x = 300 and y = (400 - 13) / 2 = 193 by integer division.
    /// </summary>
    private void OnGridView_CustomDrawEmptyForeground(
      object sender,
      CustomDrawEventArgs e)
    {
      if (((GridView) sender).DataRowCount > 0)
        return;
      // The default painting runs first so the text lands on top of it; Handled then stops the
      // grid from drawing again.
      e.DefaultDraw();
      string noTasksText = this.Localizer.MiscText("NoTasksFound");
      Size size = e.Appearance.CalcTextSize(e.Cache, noTasksText, e.Bounds.Width).ToSize();
      int x = (e.Bounds.Width - size.Width) / 2;
      int y = (e.Bounds.Height - size.Height) / 2;
      Rectangle bounds = new Rectangle(new Point(x, y), size);
      e.Appearance.DrawString(e.Cache, noTasksText, bounds);
      e.Handled = true;
    }

    /// <summary>
    /// The menu is rebuilt each time it opens, so it always reflects the current display mode and
    /// field states.
    /// </summary>
    private void DXDropDownButtonSettings_ShowDropDownControl(
      object sender,
      ShowDropDownControlEventArgs e)
    {
      DXPopupMenu dropDownControl = (DXPopupMenu) ((DropDownButton) sender).DropDownControl;
      dropDownControl.Items.Clear();
      SRAImportChangesPreviewDialogDisplayMode displayMode = this.DialogConfiguration.DisplayMode;
      GridView activeGridView = this.GetGridViewByDisplayMode(displayMode);
     
      // Sorting
      IEnumerable<PalFieldInfo> groupFields = this.DialogConfiguration.GetFieldsByDisplayMode(displayMode).GroupFields;
      // Sort By, Collapse and Expand are enabled only when the active mode has at least one group
      // field.
      int hasGroupFields = groupFields.Count<PalFieldInfo>() > 0 ? 1 : 0;
      // Sort By
      DXSubMenuItem sortByMenu = DXPopupMenuUtil.AddSubMenu(dropDownControl, RiskTable.SettingsMenu(this.Context, RiskTableSettingsMenu.SortBy), hasGroupFields != 0);
      // Sorted By some Column
      foreach (var pField in groupFields)
      {
        // Clicking clears every group field and then sets the clicked one from its check state, so
        // at most one field is grouped and unchecking leaves none; UpdateDialogState then
        // reapplies the column properties.
        DXPopupMenuUtil.AddCheckMenuItem(sortByMenu, (pField).Caption, (s, ea) =>
        {
          foreach (var gField in groupFields)
          {
            // Has to set off other fields before setting the new selected field
            gField.GroupEnabled = false;
          }

          var checkbox = (DXMenuCheckItem) s;
          pField.GroupEnabled = checkbox.Checked;
          this.UpdateDialogState();
        }, pField.GroupEnabled, pField.Visible);
      }

      // Both items act on the view captured when the menu opened.
      DXPopupMenuUtil.AddMenuItem(dropDownControl, RiskTable.SettingsMenu(this.Context, RiskTableSettingsMenu.Collapse), (s, ea) => activeGridView.CollapseAllGroups(), hasGroupFields != 0, true);
      DXPopupMenuUtil.AddMenuItem(dropDownControl, RiskTable.SettingsMenu(this.Context, RiskTableSettingsMenu.Expand), (s, ea) => activeGridView.ExpandAllGroups(), hasGroupFields != 0, false);

      //Search
      DXPopupMenuUtil.AddCheckMenuItem(dropDownControl, RiskTable.SettingsMenu(this.Context, RiskTableSettingsMenu.Find), (s, ea) =>
      {
        // Toggles the find panel; the view is focused before the panel is shown.
        if (activeGridView.IsFindPanelVisible)
        {
          activeGridView.HideFindPanel();
        }
        else
        {
          activeGridView.Focus();
          activeGridView.ShowFindPanel();
        }
      }, activeGridView.IsFindPanelVisible, activeGridView.OptionsFind.AllowFindPanel);
    }

    /// <summary>
    /// Rebuilt on each opening; the two copy items differ only in whether headers are included, and
    /// the send items just raise GenerateReportRequested.
    /// </summary>
    private void DXDropDownButtonExport_ShowDropDownControl(
      object sender,
      ShowDropDownControlEventArgs e)
    {
      DXPopupMenu dropDownControl = (DXPopupMenu) ((DropDownButton) sender).DropDownControl;
      dropDownControl.Items.Clear();
      SRAImportChangesPreviewDialogDisplayMode displayMode = this.DialogConfiguration.DisplayMode;
      GridView activeGridView = this.GetGridViewByDisplayMode(displayMode);
      dropDownControl.Items.Add(new DXMenuItem(RiskTable.ExportMenu(this.Context, RiskTableExportMenu.CopyData), (s, ea) => DXGridUtil.CopyGridView(ref activeGridView, false)));
      dropDownControl.Items.Add(new DXMenuItem(RiskTable.ExportMenu(this.Context, RiskTableExportMenu.CopyDataWithHeaders), (s, ea) => DXGridUtil.CopyGridView(ref activeGridView, true)));
      dropDownControl.Items.Add(new DXMenuItem(RiskTable.ExportMenu(this.Context, RiskTableExportMenu.SendSummaryToPowerPoint), (s, ea) =>
      {
        // The delegate is copied to a local so the null check and the call see the same value.
        Action<ReportDestinationType> generateReportRequested = this.GenerateReportRequested;
        if (generateReportRequested == null)
          return;
        generateReportRequested(ReportDestinationType.PowerPoint);
      }) { BeginGroup = true });
      dropDownControl.Items.Add(new DXMenuItem(RiskTable.ExportMenu(this.Context, RiskTableExportMenu.SendSummaryToWord), (s, ea) =>
      {
        Action<ReportDestinationType> generateReportRequested = this.GenerateReportRequested;
        if (generateReportRequested == null)
          return;
        generateReportRequested(ReportDestinationType.Word);
      }));
      dropDownControl.Items.Add(new DXMenuItem(RiskTable.ExportMenu(this.Context, RiskTableExportMenu.ExportToExcel), (s, ea) =>
      {
        Action<ReportDestinationType> generateReportRequested = this.GenerateReportRequested;
        if (generateReportRequested == null)
          return;
        generateReportRequested(ReportDestinationType.Excel);
      }));
    }

    /// <summary>
    /// Ignored while UpdateDialogState runs; otherwise the selected index is cast to a display mode
    /// and reported.
    /// </summary>
    private void PalTabMain_SelectedPageChanged(object sender, TabPageChangedEventArgs e)
    {
      if (this.m_PreventEvents)
        return;
      var selectedDisplayMode = (SRAImportChangesPreviewDialogDisplayMode)this.PalTabMain.SelectedTabPageIndex;
      DisplayModeChanged?.Invoke(selectedDisplayMode);
    }

    /// <summary>
    /// Fills the updated grid, where each row is an UpdateDetail: ID and name come from the new
    /// task, ColumnName is the localized changed column, and Before/After read that column from the
    /// old and new task.
    /// </summary>
    private void DXGridViewUpdated_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
    {
      try
      {
        // Only reads are served; values the grid writes back are ignored.
        if (!e.IsGetData)
          return;

        var updateDetail = (UpdateDetail)(e.Row);
        GetTaskFieldValueEventArgs getTaskFieldValueEventArgs = null;

        switch (e.Column.FieldName)
        {
          case "TaskUniqueID":
            getTaskFieldValueEventArgs = new GetTaskFieldValueEventArgs(updateDetail.Source, updateDetail.TaskUniqueIDNew, ColumnNames.UniqueID, true);
            GetNewTaskFieldValue(getTaskFieldValueEventArgs);
            e.Value = getTaskFieldValueEventArgs.Value;
            break;
          case "TaskName":
            getTaskFieldValueEventArgs = new GetTaskFieldValueEventArgs(updateDetail.Source, updateDetail.TaskUniqueIDNew, ColumnNames.Name, false);
            GetNewTaskFieldValue(getTaskFieldValueEventArgs);
            e.Value = getTaskFieldValueEventArgs.Value;
            break;
          case "ColumnName":
            e.Value = Utility.LocalizeEnumType(Context, updateDetail.UpdatedColumn);
            break;
          case "ValueBefore":
            getTaskFieldValueEventArgs = new GetTaskFieldValueEventArgs(updateDetail.Source, updateDetail.TaskUniqueIDOld, updateDetail.UpdatedColumn, true);
            GetOldTaskFieldValue(getTaskFieldValueEventArgs);
            e.Value = getTaskFieldValueEventArgs.Value;
            break;
          case "ValueAfter":
            getTaskFieldValueEventArgs = new GetTaskFieldValueEventArgs(updateDetail.Source, updateDetail.TaskUniqueIDNew, updateDetail.UpdatedColumn, true);
            GetNewTaskFieldValue(getTaskFieldValueEventArgs);
            e.Value = getTaskFieldValueEventArgs.Value;
            break;
        }
      }
      catch (Exception)
      {
        // ignored
      }
    }

    /// <summary>
    /// Created tasks exist only after the reimport, so every value is read through the new unique
    /// ID.
    /// </summary>
    private void DXGridViewCreated_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
    {
      try
      {
        if (!e.IsGetData)
          return;

        var changeLog = (ReimportChangeLog)(e.Row);
        ColumnNames column;
        // Columns whose field name is not a ColumnNames member stay empty.
        if (!Enum.TryParse(e.Column.FieldName, out column))
          return;

        var args = new GetTaskFieldValueEventArgs(changeLog.Source, changeLog.UniqueIDNew, column, true);
        GetNewTaskFieldValue(args);
        e.Value = args.Value;
      }
      catch (Exception)
      {
        // ignored
      }
    }

    /// <summary>
    /// Deleted tasks exist only before the reimport, so values come from GetOldTaskFieldValue with
    /// the old unique ID.
    /// </summary>
    private void DXGridViewDeleted_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
    {
      try
      {
        if (!e.IsGetData)
          return;

        var changeLog = (ReimportChangeLog)(e.Row);
        ColumnNames column;
        if (!Enum.TryParse(e.Column.FieldName, out column))
          return;

        var args = new GetTaskFieldValueEventArgs(changeLog.Source, changeLog.UniqueIDOld, column, true);
        GetOldTaskFieldValue(args);
        e.Value = args.Value;
      }
      catch (Exception)
      {
        // ignored
      }
    }
    /// <summary>
    /// Disposes the designer's component container before the base dialog.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null) components.Dispose();
      base.Dispose(disposing);
    }
    /// <summary>
    /// Designer layout: tab pages are added in the order the display-mode index cast needs, every
    /// grid view is hooked to the empty-grid painter and its own unbound data handler, and tab
    /// texts carry a {0} placeholder alongside the count UpdateDialogState passes to the localizer.
    /// </summary>
    private void InitializeComponent()
    {
      this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.DXLabelHeader = new DevExpress.XtraEditors.LabelControl();
      this.PalTabMain = new Galvator.DT.CoreUI.PalTabControl();
      this.DXTabUpdated = new DevExpress.XtraTab.XtraTabPage();
      this.DXGridUpdated = new DevExpress.XtraGrid.GridControl();
      this.DXGridViewUpdated = new DevExpress.XtraGrid.Views.Grid.GridView();
      this.DXTabCreated = new DevExpress.XtraTab.XtraTabPage();
      this.DXGridCreated = new DevExpress.XtraGrid.GridControl();
      this.DXGridViewCreated = new DevExpress.XtraGrid.Views.Grid.GridView();
      this.DXTabDeleted = new DevExpress.XtraTab.XtraTabPage();
      this.DXGridDeleted = new DevExpress.XtraGrid.GridControl();
      this.DXGridViewDeleted = new DevExpress.XtraGrid.Views.Grid.GridView();
      this.DXDropDownButtonExport = new DevExpress.XtraEditors.DropDownButton();
      this.DXDropDownButtonSettings = new DevExpress.XtraEditors.DropDownButton();
      this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
      this.DXPanelBottom.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
      this.DXPanelMain.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
      this.DXPanelRoot.SuspendLayout();
      this.TableLayoutPanel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.PalTabMain)).BeginInit();
      this.PalTabMain.SuspendLayout();
      this.DXTabUpdated.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridUpdated)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewUpdated)).BeginInit();
      this.DXTabCreated.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridCreated)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewCreated)).BeginInit();
      this.DXTabDeleted.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridDeleted)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewDeleted)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).BeginInit();
      this.SuspendLayout();
      // 
      // DXPanelBottom
      // 
      this.DXPanelBottom.Controls.Add(this.DXDropDownButtonExport);
      this.DXPanelBottom.Controls.Add(this.DXDropDownButtonSettings);
      this.DXPanelBottom.Controls.Add(this.DXPanelSeparator3);
      this.DXPanelBottom.TabIndex = 27;
      this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator3, 0);
      this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonSettings, 0);
      this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonExport, 0);
      // 
      // DXPanelMain
      // 
      this.DXPanelMain.Controls.Add(this.TableLayoutPanel1);
      // 
      // TableLayoutPanel1
      // 
      this.TableLayoutPanel1.ColumnCount = 1;
      this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.TableLayoutPanel1.Controls.Add(this.DXLabelHeader, 0, 0);
      this.TableLayoutPanel1.Controls.Add(this.PalTabMain, 0, 2);
      this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.TableLayoutPanel1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
      this.TableLayoutPanel1.Name = "TableLayoutPanel1";
      this.TableLayoutPanel1.RowCount = 3;
      this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
      this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      this.TableLayoutPanel1.Size = new System.Drawing.Size(774, 492);
      this.TableLayoutPanel1.TabIndex = 3;
      // 
      // DXLabelHeader
      // 
      this.DXLabelHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
      this.DXLabelHeader.Dock = System.Windows.Forms.DockStyle.Fill;
      this.DXLabelHeader.Location = new System.Drawing.Point(0, 3);
      this.DXLabelHeader.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
      this.DXLabelHeader.Name = "DXLabelHeader";
      this.DXLabelHeader.Size = new System.Drawing.Size(771, 13);
      this.DXLabelHeader.TabIndex = 4;
      this.DXLabelHeader.Text = "The following tasks will be updated, created and/or deleted. Cick OK if you agre" +
    "e with the propsed changes.";
      this.DXLabelHeader.UseMnemonic = false;
      // 
      // PalTabMain
      // 
      this.PalTabMain.Dock = System.Windows.Forms.DockStyle.Fill;
      this.PalTabMain.Location = new System.Drawing.Point(3, 32);
      this.PalTabMain.Name = "PalTabMain";
      this.PalTabMain.SelectedTabPage = this.DXTabUpdated;
      this.PalTabMain.Size = new System.Drawing.Size(768, 457);
      this.PalTabMain.TabIndex = 5;
      this.PalTabMain.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.DXTabUpdated,
            this.DXTabCreated,
            this.DXTabDeleted});
      this.PalTabMain.SelectedPageChanged += new DevExpress.XtraTab.TabPageChangedEventHandler(this.PalTabMain_SelectedPageChanged);
      // 
      // DXTabUpdated
      // 
      this.DXTabUpdated.Controls.Add(this.DXGridUpdated);
      this.DXTabUpdated.Name = "DXTabUpdated";
      this.DXTabUpdated.Size = new System.Drawing.Size(766, 432);
      this.DXTabUpdated.Text = "Updated ({0})";
      // 
      // DXGridUpdated
      // 
      this.DXGridUpdated.Dock = System.Windows.Forms.DockStyle.Fill;
      this.DXGridUpdated.Location = new System.Drawing.Point(0, 0);
      this.DXGridUpdated.MainView = this.DXGridViewUpdated;
      this.DXGridUpdated.Margin = new System.Windows.Forms.Padding(0);
      this.DXGridUpdated.Name = "DXGridUpdated";
      this.DXGridUpdated.Size = new System.Drawing.Size(766, 432);
      this.DXGridUpdated.TabIndex = 7;
      this.DXGridUpdated.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.DXGridViewUpdated});
      // 
      // DXGridViewUpdated
      // 
      this.DXGridViewUpdated.GridControl = this.DXGridUpdated;
      this.DXGridViewUpdated.Name = "DXGridViewUpdated";
      this.DXGridViewUpdated.CustomDrawEmptyForeground += new DevExpress.XtraGrid.Views.Base.CustomDrawEventHandler(this.OnGridView_CustomDrawEmptyForeground);
      this.DXGridViewUpdated.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.DXGridViewUpdated_CustomUnboundColumnData);
      // 
      // DXTabCreated
      // 
      this.DXTabCreated.Controls.Add(this.DXGridCreated);
      this.DXTabCreated.Name = "DXTabCreated";
      this.DXTabCreated.Size = new System.Drawing.Size(766, 432);
      this.DXTabCreated.Text = "Created ({0})";
      // 
      // DXGridCreated
      // 
      this.DXGridCreated.Dock = System.Windows.Forms.DockStyle.Fill;
      this.DXGridCreated.Location = new System.Drawing.Point(0, 0);
      this.DXGridCreated.MainView = this.DXGridViewCreated;
      this.DXGridCreated.Margin = new System.Windows.Forms.Padding(0);
      this.DXGridCreated.Name = "DXGridCreated";
      this.DXGridCreated.Size = new System.Drawing.Size(766, 432);
      this.DXGridCreated.TabIndex = 14;
      this.DXGridCreated.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.DXGridViewCreated});
      // 
      // DXGridViewCreated
      // 
      this.DXGridViewCreated.GridControl = this.DXGridCreated;
      this.DXGridViewCreated.Name = "DXGridViewCreated";
      this.DXGridViewCreated.CustomDrawEmptyForeground += new DevExpress.XtraGrid.Views.Base.CustomDrawEventHandler(this.OnGridView_CustomDrawEmptyForeground);
      this.DXGridViewCreated.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.DXGridViewCreated_CustomUnboundColumnData);
      // 
      // DXTabDeleted
      // 
      this.DXTabDeleted.Controls.Add(this.DXGridDeleted);
      this.DXTabDeleted.Name = "DXTabDeleted";
      this.DXTabDeleted.Size = new System.Drawing.Size(766, 432);
      this.DXTabDeleted.Text = "Deleted ({0})";
      // 
      // DXGridDeleted
      // 
      this.DXGridDeleted.Dock = System.Windows.Forms.DockStyle.Fill;
      this.DXGridDeleted.Location = new System.Drawing.Point(0, 0);
      this.DXGridDeleted.MainView = this.DXGridViewDeleted;
      this.DXGridDeleted.Margin = new System.Windows.Forms.Padding(0);
      this.DXGridDeleted.Name = "DXGridDeleted";
      this.DXGridDeleted.Size = new System.Drawing.Size(766, 432);
      this.DXGridDeleted.TabIndex = 21;
      this.DXGridDeleted.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.DXGridViewDeleted});
      // 
      // DXGridViewDeleted
      // 
      this.DXGridViewDeleted.GridControl = this.DXGridDeleted;
      this.DXGridViewDeleted.Name = "DXGridViewDeleted";
      this.DXGridViewDeleted.CustomDrawEmptyForeground += new DevExpress.XtraGrid.Views.Base.CustomDrawEventHandler(this.OnGridView_CustomDrawEmptyForeground);
      this.DXGridViewDeleted.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.DXGridViewDeleted_CustomUnboundColumnData);
      // 
      // DXDropDownButtonExport
      // 
      this.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right;
      this.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
      this.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
      this.DXDropDownButtonExport.Location = new System.Drawing.Point(663, 0);
      this.DXDropDownButtonExport.Name = "DXDropDownButtonExport";
      this.DXDropDownButtonExport.Size = new System.Drawing.Size(24, 24);
      this.DXDropDownButtonExport.TabIndex = 31;
      this.DXDropDownButtonExport.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonExport_ShowDropDownControl);
      // 
      // DXDropDownButtonSettings
      // 
      this.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left;
      this.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
      this.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
      this.DXDropDownButtonSettings.Location = new System.Drawing.Point(28, 0);
      this.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings";
      this.DXDropDownButtonSettings.Size = new System.Drawing.Size(24, 24);
      this.DXDropDownButtonSettings.TabIndex = 30;
      this.DXDropDownButtonSettings.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonSettings_ShowDropDownControl);
      // 
      // DXPanelSeparator3
      // 
      this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
      this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
      this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
      this.DXPanelSeparator3.Name = "DXPanelSeparator3";
      this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
      this.DXPanelSeparator3.TabIndex = 29;
      // 
      // SRAImportChangesPreviewDialog
      // 
      this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
      this.Appearance.Options.UseBackColor = true;
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.ClientSize = new System.Drawing.Size(784, 531);
      this.Location = new System.Drawing.Point(0, 0);
      this.Name = "SRAImportChangesPreviewDialog";
      this.Text = "SRAImportChangesPreviewDialog";
      this.Controls.SetChildIndex(this.DXPanelRoot, 0);
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
      this.DXPanelBottom.ResumeLayout(false);
      this.DXPanelBottom.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
      this.DXPanelMain.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
      this.DXPanelRoot.ResumeLayout(false);
      this.TableLayoutPanel1.ResumeLayout(false);
      this.TableLayoutPanel1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.PalTabMain)).EndInit();
      this.PalTabMain.ResumeLayout(false);
      this.DXTabUpdated.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.DXGridUpdated)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewUpdated)).EndInit();
      this.DXTabCreated.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.DXGridCreated)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewCreated)).EndInit();
      this.DXTabDeleted.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.DXGridDeleted)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXGridViewDeleted)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    }
  }
}
