/*
 * Shows a read-only DevExpress Gantt chart of IGanttTask rows beside a collapsible statistics
 * grid, and draws every bar, baseline, marker and dependency link itself according to one of four
 * chart states. The caller runs InitializeControl to supply the context and options, then
 * SetDataSource to bind tasks, pick the date fields for bars and baselines, arrange the columns
 * and attach the drawing handlers; UpdateControl later reapplies colors and refreshes the
 * statistics. The drawing, click and load handlers share the state fields set by SetDataSource,
 * and they find a node's task by using the node's Id as an index into the bound List<IGanttTask>.
 * Column widths, splitter position and the statistics pane's width and state are read and written
 * through the SettingDimension and SaveDimension events, always stored without DPI scaling. Focus,
 * pane, timescale and find-panel changes are reported through events, so the owner can fill the
 * statistics grid and keep its settings in step.
 */
using DevExpress.Skins;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.Utils.Menu;
using DevExpress.Utils.Svg;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraEditors;
using DevExpress.XtraGantt;
using DevExpress.XtraGantt.Chart;
using DevExpress.XtraGantt.Printing;
using DevExpress.XtraGantt.Scrolling;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Localization;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.StyleFormatConditions;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace Galvator.Risk.SRA.Controls
{
  /// <summary>
  /// User control for the SRA ActivitiesWindow that contains the gantt chart and the statistics panel.
  /// </summary>
  public partial class SRAGanttUserControl : XtraUserControl
  {
    #region Member Variables
    /// <summary>
    /// Decides whether task and milestone baselines are drawn plainly or as a probabilistic bar
    /// with tails and midpoint markers; set at the start of each SetDataSource call.
    /// </summary>
    private GanttChartMode m_ChartMode;
    /// <summary>
    /// The chart state being shown. It selects the date mappings, the colors, which critical flag
    /// (Original or Iteration) is read, which columns are visible and how the summary legend icon
    /// is drawn.
    /// </summary>
    private GanttChartState m_ChartState;
    /// <summary>
    /// Created in InitializeControl and used for pane captions, column headers, menu texts, the Yes
    /// text of the critical flag columns and the invalid-iteration message.
    /// </summary>
    private FormLocalizer m_Localizer;
    private Galvator.Risk.Main.RiskContext m_Context;
    private GanttOptions m_GanttOptions;
    /// <summary>
    /// Becomes true once the pane's saved width and state have been restored. Until then
    /// SizeChanged saves nothing, so the restore itself is not written back as if the user had
    /// resized the pane.
    /// </summary>
    private bool m_StatsPanelWidthInitialized;
    /// <summary>
    /// The ruler unit seen at the last timescale column paint; comparing against it makes
    /// TimescaleChanged fire once per unit change instead of on every column drawn.
    /// </summary>
    private GanttTimescaleUnit m_LastUnit;
    /// <summary>
    /// Node Id of the last row handed to ScrollGanttToDate. Clicking that same row again forces a
    /// scroll even when its start date is already inside the visible range.
    /// </summary>
    private int m_RowLastId;
    /// <summary>
    /// When true, iteration date mappings are blank, every Iteration-prefixed cell reads as not
    /// available and PaintEx covers the chart area with a message.
    /// </summary>
    private bool m_IterationIsInvalid;
    /// <summary>
    /// When true, the alt baseline mappings are blank in the probabilistic states and the critical
    /// index cells read as not available.
    /// </summary>
    private bool m_SimulationIsInvalid;
    /// <summary>
    /// Set by SetDataSource and again by ApplySRASettingsUpdate; it is the flag behind
    /// CriticalPathCustomizationsAllowed and the visibility of the critical columns.
    /// </summary>
    private bool m_CriticalPathCalculationsEnabled;
    /// <summary>
    /// Together with m_MaxFinishDate, the earliest start and latest finish over the fields the
    /// current state draws, with DateTime.MinValue dates left out; exposed as TasksMinDate and
    /// TasksMaxDate.
    /// </summary>
    private DateTime m_MinStartDate;
    private DateTime m_MaxFinishDate;
    #endregion

    #region Public Events
    /// <summary>
    ///   Occurs when the WinControl has to populate the stat grid.
    /// </summary>
    public delegate void PopulateStatGridEventHandler(object sender, PopulateStatGridEventArgs e);
    /// <summary>
    /// Raised with the focused node Id (null when none) and the statistics grid view whenever the
    /// expanded pane needs refilling: on focus change, on pane expansion and on a settings update.
    /// </summary>
    public event PopulateStatGridEventHandler PopulateStatGridEvent;

    /// <summary>
    /// Occurs when the chart's focused task id changes.  This allows the SRASettings object to stay in sync - as an activity in the chart gains focus, the task id is set in the SRASettings.
    /// </summary>
    public event EventHandler<int> FocusedTaskChanged;

    /// <summary>
    ///   Occurs when the WinControl has to get a setting dimension.
    /// </summary>
    public event EventHandler<SettingDimensionEventArgs> SettingDimension;

    /// <summary>
    ///   Occurs when the WinControl has to save a dimension.
    /// </summary>
    public event EventHandler<SettingDimensionEventArgs> SaveDimension;

    /// <summary>
    ///   Occurs when the timescale changes.
    /// </summary>
    public event EventHandler<GanttTimescaleUnit> TimescaleChanged;

    /// <summary>
    /// Raised with the find panel's control each time the Gantt control adds a FindControl, so the
    /// owner can change that control's context menus.
    /// </summary>
    public event ControlEventHandler RemoveIconsFromContextMenus;

    /// <summary>
    ///   Occurs when we need to display the CHART options dialog window.
    /// </summary>
    public event EventHandler DisplayChartOptionsDialog;
    #endregion

    #region Constructor

    /// <summary>
    /// Sets up the chart's fixed behavior and field mappings; the date mappings are left to
    /// SetDataSource because they depend on the chart state.
    /// </summary>
    public SRAGanttUserControl()
    {
      // Must run first, since every line below configures DXGantt, which it creates.
      InitializeComponent();

      // The tree hierarchy comes from each task's Id and ParentId. PredecessorsIds feeds the
      // chart's links from the task rows, and the dependency source given to SetDataSource is read
      // through the predecessor, successor, type and lag field names.
      DXGantt.TreeListMappings.KeyFieldName = "Id";
      DXGantt.TreeListMappings.ParentFieldName = "ParentId";
      DXGantt.ChartMappings.PredecessorsFieldName = "PredecessorsIds";
      DXGantt.DependencyMappings.PredecessorFieldName = "PredecessorID";
      DXGantt.DependencyMappings.SuccessorFieldName = "SuccessorID";
      DXGantt.DependencyMappings.TypeFieldName = "DependencyType";
      DXGantt.DependencyMappings.LagFieldName = "TimeLag";

      // The chart is for viewing only: no editing, sorting, filtering, column menu or quick
      // hiding, and no focus rectangle or focused-cell highlight. The find panel is the one
      // customization kept, toggled through FindPanelVisible.
      DXGantt.OptionsFind.AllowFindPanel = true;
      DXGantt.OptionsView.AutoWidth = false;
      DXGantt.OptionsMenu.EnableColumnMenu = false;
      DXGantt.OptionsBehavior.Editable = false;
      DXGantt.OptionsBehavior.ReadOnly = true;
      DXGantt.OptionsCustomization.AllowSort = false;
      DXGantt.OptionsCustomization.AllowFilter = false;
      DXGantt.OptionsCustomization.AllowQuickHideColumns = false;
      DXGantt.OptionsSelection.EnableAppearanceFocusedCell = false;
      DXGantt.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None;

      // FitToChart zoom with the main ruler bounded between hours and quarters; ScrollGanttToDate
      // steps back one unit of whichever ruler unit is current.
      DXGantt.OptionsSplitter.SplitterThickness = 3;
      DXGantt.ZoomMode = GanttZoomMode.FitToChart;
      DXGantt.OptionsMainTimeRuler.MinUnit = GanttTimescaleUnit.Hours;
      DXGantt.OptionsMainTimeRuler.MaxUnit = GanttTimescaleUnit.Quarters;

      // Printed charts skip horizontal lines and filled tree indents but include the legend.
      // SetDataSource routes CustomPrintTask to the same handler as on-screen drawing, so printed
      // bars match the screen.
      DXGantt.OptionsPrint.PrintHorzLines = false;

      DXGantt.OptionsPrint.PrintLegend = DefaultBoolean.True;

      DXGantt.OptionsPrint.PrintFilledTreeIndent = false;
    }

    /// <summary>
    /// Must be called before SetDataSource, because the drawing, caption and color code all read
    /// the context, localizer and options stored here.
    /// </summary>
    internal void InitializeControl(Galvator.Risk.Main.RiskContext p_Context, GanttOptions p_GanttChartOptions)
    {
      m_Context = p_Context;
      m_Localizer = new FormLocalizer(p_Context, this);
      // The options must be stored before ApplyGraphingPreferences runs, since that method reads
      // every color and the task-name preference from them.
      m_GanttOptions = p_GanttChartOptions;

      // The pane's text and the page's caption are both replaced with localized strings.
      m_Localizer.SetControlText(DXNavigationPaneDetails);
      DXNavigationPageDetails.Caption = m_Localizer.ControlText(DXNavigationPageDetails);

      ApplyGraphingPreferences();
    }
    #endregion

    #region Public Methods

    /// <summary>
    /// Pairs with EndUpdate so a batch of changes to the chart repaints once.
    /// </summary>
    public void BeginUpdate()
    {
      DXGantt.BeginUpdate();
    }

    public void EndUpdate()
    {
      DXGantt.EndUpdate();
    }

    /// <summary>
    /// Binds a task list and its dependency list for one chart state and mode. It unbinds and
    /// detaches the drawing handlers if data is already bound, maps bar and baseline dates for the
    /// state, computes the date span, reapplies colors, binds, then sizes, hides and captions the
    /// columns, swaps Original and Iteration columns, reattaches the handlers, adds the
    /// inactive-task style and expands all rows. Each date field the state compares needs at least
    /// one task with a date other than MinValue, or Min and Max throw InvalidOperationException.
    /// </summary>
    public void SetDataSource(List<IGanttTask> p_tasks, object p_DependencySource, GanttChartState p_ChartState, GanttChartMode p_ChartMode, bool p_InvalidIteration, bool p_InvalidSimulation, bool p_CalculateCriticalPath)
    {
      //save settings off that we need to set when creating/updating the node list
      m_ChartMode = p_ChartMode;
      m_CriticalPathCalculationsEnabled = p_CalculateCriticalPath;

      // First detach the event handlers in case this is a refresh
      if (DXGantt.DataSource != null)
      {
        // The three handlers removed here are added again near the end of this method; without
        // removing them, every refresh would add another subscription and each task would be drawn
        // more than once.
        DXGantt.DataSource = null;
        DXGantt.DependencySource = null;

        DXGantt.CustomDrawTask -= DXGantt_CustomDrawTask;
        DXGantt.CustomPrintTask -= DXGantt_CustomDrawTask;
        DXGantt.CustomDrawNodeCell -= DXGantt_CustomDrawNodeCell;
        // Baselines are switched off here; each chart state in the switch below turns them on
        // again where it has a baseline to show.
        DXGantt.OptionsView.ShowBaselines = false;
      }

      m_IterationIsInvalid = p_InvalidIteration;
      m_SimulationIsInvalid = p_InvalidSimulation;
      m_ChartState = p_ChartState;

      // Each state chooses the bar fields, the baseline fields and a row height: 30 scaled pixels
      // when no baseline is drawn, 40 when a baseline sits under the bar.
      switch (p_ChartState)
      {
        case GanttChartState.StandardOriginal:
          // Standard original: bars from the original dates and no baseline at all.
          DXGantt.ChartMappings.StartDateFieldName = "OriginalStartDate";
          DXGantt.ChartMappings.FinishDateFieldName = "OriginalFinishDate";

          DXGantt.ChartMappings.BaselineStartDateFieldName = "";
          DXGantt.ChartMappings.BaselineFinishDateFieldName = "";
          DXGantt.OptionsView.ShowBaselines = false;
          DXGantt.RowHeight = AdjustForDPIScaleFactor(30);

          // Dates equal to DateTime.MinValue count as unset and are skipped; both the minimum and
          // the maximum here are taken over tasks whose original start is set.
          m_MinStartDate = p_tasks.Where(x => x.OriginalStartDate != DateTime.MinValue).Min(x => x.OriginalStartDate);
          m_MaxFinishDate = p_tasks.Where(x => x.OriginalStartDate != DateTime.MinValue).Max(x => x.OriginalFinishDate);
          break;

        case GanttChartState.StandardIteration:
          // A blank field name when the iteration is invalid leaves the bars unmapped; PaintEx
          // then draws the invalid-iteration message over the chart.
          DXGantt.ChartMappings.StartDateFieldName = p_InvalidIteration ? "" : "IterationStartDate";
          DXGantt.ChartMappings.FinishDateFieldName = p_InvalidIteration ? "" : "IterationFinishDate";

          // Standard iteration: iteration bars drawn over the original dates, which serve as the
          // baseline.
          DXGantt.ChartMappings.BaselineStartDateFieldName = "OriginalStartDate";
          DXGantt.ChartMappings.BaselineFinishDateFieldName = "OriginalFinishDate";
          DXGantt.OptionsView.ShowBaselines = true;
          DXGantt.RowHeight = AdjustForDPIScaleFactor(40);

          // The span runs from the earlier of the two minimum starts to the later of the two
          // maximum finishes; Compare below zero means the first date is earlier. Example:
          // original starts begin on day 3 and iteration starts on day 1, so the span starts on
          // day 1.
          m_MinStartDate = DateTime.Compare(p_tasks.Where(x => x.OriginalStartDate != DateTime.MinValue).Min(x => x.OriginalStartDate),
                                            p_tasks.Where(x => x.IterationStartDate != DateTime.MinValue).Min(x => x.IterationStartDate)) < 0
                            ? p_tasks.Where(x => x.OriginalStartDate != DateTime.MinValue).Min(x => x.OriginalStartDate)
                            : p_tasks.Where(x => x.IterationStartDate != DateTime.MinValue).Min(x => x.IterationStartDate);

          m_MaxFinishDate = DateTime.Compare(p_tasks.Where(x => x.OriginalFinishDate != DateTime.MinValue).Max(x => x.OriginalFinishDate),
                                             p_tasks.Where(x => x.IterationFinishDate != DateTime.MinValue).Max(x => x.IterationFinishDate)) < 0
                            ? p_tasks.Where(x => x.IterationFinishDate != DateTime.MinValue).Max(x => x.IterationFinishDate)
                            : p_tasks.Where(x => x.OriginalFinishDate != DateTime.MinValue).Max(x => x.OriginalFinishDate);

          break;

        case GanttChartState.ProbabilisticIteration:
          // Probabilistic iteration: iteration bars with the alt dates as the baseline; each
          // mapping is blanked when its own data is flagged invalid.
          DXGantt.ChartMappings.StartDateFieldName = p_InvalidIteration ? "" : "IterationStartDate";
          DXGantt.ChartMappings.FinishDateFieldName = p_InvalidIteration ? "" : "IterationFinishDate";

          DXGantt.ChartMappings.BaselineStartDateFieldName = p_InvalidSimulation ? "" : "AltStartDate";
          DXGantt.ChartMappings.BaselineFinishDateFieldName = p_InvalidSimulation ? "" : "AltFinishDate";
          DXGantt.OptionsView.ShowBaselines = true;
          DXGantt.RowHeight = AdjustForDPIScaleFactor(40);

          // Same earlier-start, later-finish rule as above, over the alt and iteration dates.
          m_MinStartDate = DateTime.Compare(p_tasks.Where(x => x.AltStartDate != DateTime.MinValue).Min(x => x.AltStartDate),
                                            p_tasks.Where(x => x.IterationStartDate != DateTime.MinValue).Min(x => x.IterationStartDate)) < 0
                            ? p_tasks.Where(x => x.AltStartDate != DateTime.MinValue).Min(x => x.AltStartDate)
                            : p_tasks.Where(x => x.IterationStartDate != DateTime.MinValue).Min(x => x.IterationStartDate);

          m_MaxFinishDate = DateTime.Compare(p_tasks.Where(x => x.AltFinishDate != DateTime.MinValue).Max(x => x.AltFinishDate),
                                             p_tasks.Where(x => x.IterationFinishDate != DateTime.MinValue).Max(x => x.IterationFinishDate)) < 0
                            ? p_tasks.Where(x => x.IterationFinishDate != DateTime.MinValue).Max(x => x.IterationFinishDate)
                            : p_tasks.Where(x => x.AltFinishDate != DateTime.MinValue).Max(x => x.AltFinishDate);

          break;

        case GanttChartState.ProbabilisticOriginal:

          // Probabilistic original: original bars with the alt dates as the baseline, blanked when
          // the simulation is invalid.
          DXGantt.ChartMappings.StartDateFieldName = "OriginalStartDate";
          DXGantt.ChartMappings.FinishDateFieldName = "OriginalFinishDate";

          DXGantt.ChartMappings.BaselineStartDateFieldName = p_InvalidSimulation ? "" : "AltStartDate";
          DXGantt.ChartMappings.BaselineFinishDateFieldName = p_InvalidSimulation ? "" : "AltFinishDate";
          DXGantt.OptionsView.ShowBaselines = true;
          DXGantt.RowHeight = AdjustForDPIScaleFactor(40);

          // Same earlier-start, later-finish rule, over the original and alt dates.
          m_MinStartDate = DateTime.Compare(p_tasks.Where(x => x.OriginalStartDate != DateTime.MinValue).Min(x => x.OriginalStartDate),
                                            p_tasks.Where(x => x.AltStartDate != DateTime.MinValue).Min(x => x.AltStartDate)) < 0
                            ? p_tasks.Where(x => x.OriginalStartDate != DateTime.MinValue).Min(x => x.OriginalStartDate)
                            : p_tasks.Where(x => x.AltStartDate != DateTime.MinValue).Min(x => x.AltStartDate);

          m_MaxFinishDate = DateTime.Compare(p_tasks.Where(x => x.OriginalFinishDate != DateTime.MinValue).Max(x => x.OriginalFinishDate),
                                             p_tasks.Where(x => x.AltFinishDate != DateTime.MinValue).Max(x => x.AltFinishDate)) < 0
                            ? p_tasks.Where(x => x.AltFinishDate != DateTime.MinValue).Max(x => x.AltFinishDate)
                            : p_tasks.Where(x => x.OriginalFinishDate != DateTime.MinValue).Max(x => x.OriginalFinishDate);

          break;
      }

      // Colors depend on m_ChartState, which the switch has just set, so this call has to follow
      // it.
      ApplyGraphingPreferences();

      // Columns exist only after a first binding. This is read before binding so the predecessor
      // column is moved to the end only on the first call and user ordering is kept afterwards.
      bool columnsExist = (DXGantt.Columns.Count != 0);

      DXGantt.DataSource = p_tasks;
      DXGantt.DependencySource = p_DependencySource;

      // Known fields get a width from the saved dimensions and an alignment; any other field is
      // hidden. A second pass then settles the visibility of the critical columns.
      foreach (DevExpress.XtraTreeList.Columns.TreeListColumn col in DXGantt.Columns)
      {
        switch (col.FieldName)
        {
          case "IdName":
            // Saved widths are unscaled. The false, true arguments say the default is unscaled and
            // the result comes back scaled for the current DPI, e.g. the default 250 becomes 375
            // at 150 percent.
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnName, 250, false, true);
            break;

          case "OriginalStartDate":
          case "IterationStartDate":
            // Original and Iteration variants of a measure share one saved width, matching how
            // DXGantt_ColumnWidthChanged saves them.
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnStartDate, 80, false, true);
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
            break;

          case "OriginalFinishDate":
          case "IterationFinishDate":
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnFinishDate, 80, false, true);
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
            break;

          case "OriginalDisplayDuration":
          case "IterationDisplayDuration":
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnDisplayDuration, 80, false, true);
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
            break;

          case "OriginalCriticalYN":
          case "IterationCriticalYN":
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnCriticalYN, 50, false, true);
            col.ColumnEdit = new DevExpress.XtraEditors.Repository.RepositoryItemTextEdit();  //ensures text can be Left, Center, Right
            // The custom format is a BooleanFormatter built from the localized Yes text and an
            // empty string, so the column holds a word or nothing rather than a check box value.
            col.Format.FormatType = FormatType.Custom;
            col.Format.Format = new BooleanFormatter(m_Localizer.MiscText("Yes"), "");
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center;
            break;

          case "CriticalIndex":
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnCriticalIndex, 50, false, true);
            col.Format.FormatType = FormatType.Custom;
            // Shows the index as a whole percentage, e.g. 0.42 displays as 42 percent.
            col.Format.FormatString = "{0:P0}";
            break;

          case "PredecessorDisplay":
            col.Width = GetSavedDimension(GanttChartDimensionType.GanttColumnPredecessorDisplay, 100, false, true);
            break;

          default:
            // Fields the task type exposes beyond the ones listed above never appear in the grid.
            col.Visible = false;
            break;
        }

        // Critical flag columns show in the original states, and in the iteration states only when
        // critical path calculations ran; the critical index column shows only in the
        // probabilistic states with critical path calculations.
        switch (col.FieldName)
        {
          case "OriginalCriticalYN":
          case "IterationCriticalYN":
            {
              if ((m_ChartState == GanttChartState.StandardIteration) || (m_ChartState == GanttChartState.ProbabilisticIteration))
              {
                col.Visible = p_CalculateCriticalPath;
              }
              else
              {
                col.Visible = true;
              }

              break;
            }

          case "CriticalIndex":
            {
              if ((m_ChartState == GanttChartState.ProbabilisticOriginal) || (m_ChartState == GanttChartState.ProbabilisticIteration))
              {
                col.Visible = p_CalculateCriticalPath;
              }
              else
              {
                col.Visible = false;
              }

              break;
            }
        }

        // The header is looked up after passing the field name through
        // StringUtil.RemoveLeadingString with the Original and then the Iteration prefix, so both
        // variants of a measure are given a header from the same lookup.
        col.Caption = m_Localizer.GridColumnHeader(DXGantt, StringUtil.RemoveLeadingString(StringUtil.RemoveLeadingString(col.FieldName, "Original"), "Iteration"));
        col.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
      }

      // the first time the columns are created, place the predecessors column last
      if (columnsExist == false)
      {
        // First binding only: the predecessor column takes one past the highest visible index, so
        // it ends up as the last visible column.
        DXGantt.Columns["PredecessorDisplay"].VisibleIndex = DXGantt.Columns.Max(c => c.VisibleIndex) + 1;
      }

      // show the columns of the current chart state in place of the columns of the other state
      string MeasureToHide;  //the prefix of the columns to hide
      string MeasureToInsert; //the prefix of the columns to show in their place
      // Original states keep the Original columns and hide the Iteration ones; the iteration
      // states do the reverse.
      if (m_ChartState == GanttChartState.StandardOriginal || m_ChartState == GanttChartState.ProbabilisticOriginal)
      {
        MeasureToHide = "Iteration";
        MeasureToInsert = "Original";
      }
      else
      {
        MeasureToHide = "Original";
        MeasureToInsert = "Iteration";
      }

      //swap the columns for the distinct names that follow the prefix 
      foreach (string s in new string[] { "StartDate", "FinishDate", "DisplayDuration", "CriticalYN" })
      {
        // The columns are looked up by field name, so the task type must expose both the Original
        // and the Iteration variant of all four measures.
        DevExpress.XtraTreeList.Columns.TreeListColumn gridColumnOld = DXGantt.Columns[MeasureToHide + s];
        // Only a visible old column is swapped. A hidden one, such as a critical flag column
        // switched off above, leaves both variants as they are.
        if (gridColumnOld.Visible)
        {
          int gridLocationIndex = gridColumnOld.VisibleIndex;
          gridColumnOld.Visible = false;
          DevExpress.XtraTreeList.Columns.TreeListColumn gridColumn = DXGantt.Columns[MeasureToInsert + s];
          if (gridColumn.Visible == false)
          {
            // The new column takes the old column's slot: if it landed after that slot it moves to
            // the slot's index, otherwise one past it. Example: the old start column sat at index
            // 1 and the new one appeared at the end, so it is moved to index 1.
            gridColumn.Visible = true;
            // Place the column where the hidden column was
            if (gridColumn.VisibleIndex > gridLocationIndex)
            {
              gridColumn.VisibleIndex = gridLocationIndex;
            }
            else
            {
              gridColumn.VisibleIndex = gridLocationIndex + 1;
            }
          }
        }
      }

      // The same two handlers serve the screen and printing, for tasks and for dependency links
      // alike.
      DXGantt.CustomDrawTask += DXGantt_CustomDrawTask;
      DXGantt.CustomDrawNodeCell += DXGantt_CustomDrawNodeCell;
      DXGantt.CustomDrawTaskDependency += DXGantt_CustomDrawTaskDependency;
      DXGantt.CustomPrintTask += DXGantt_CustomDrawTask;
      DXGantt.CustomPrintTaskDependency += DXGantt_CustomDrawTaskDependency;

      // Add a style condition that sets the style of the task name for inactive tasks
      StyleFormatCondition inactiveTaskCondition = new StyleFormatCondition(DevExpress.XtraGrid.FormatConditionEnum.Expression);
      inactiveTaskCondition.Appearance.ForeColor = Color.LightGray;
      inactiveTaskCondition.Appearance.Font = new Font(inactiveTaskCondition.Appearance.Font, FontStyle.Strikeout);
      inactiveTaskCondition.Expression = "![IsActive]";
      DXGantt.FormatConditions.Add(inactiveTaskCondition);

      // Every summary row starts expanded after each binding.
      DXGantt.ExpandAll();
    }

    /// <summary>
    /// Task ids are treated as one-based here: task 1 maps to node index 0, and any id outside 1 to
    /// AllNodesCount is ignored. The node is scrolled to the top and also focused.
    /// </summary>
    public void SetTopVisibleTask(int p_TaskId)
    {
      int index = p_TaskId - 1;
      if ((index >= 0) && (index < DXGantt.AllNodesCount))
      {
        DXGantt.TopVisibleNodeIndex = index; // scroll the gantt chart

        DXGantt.SetFocusedNode(DXGantt.GetNodeList()[index]);
      }
    }

    /// <summary>
    /// Passes straight through to the chart's main ruler unit.
    /// </summary>
    public GanttTimescaleUnit GanttTimeRulerUnit
    {
      get { return DXGantt.OptionsMainTimeRuler.Unit; }
      set { DXGantt.OptionsMainTimeRuler.Unit = value; }
    }

    /// <summary>
    /// Passes straight through to the chart's main ruler count.
    /// </summary>
    public int GanttTimeRulerCount
    {
      get { return DXGantt.OptionsMainTimeRuler.Count; }
      set { DXGantt.OptionsMainTimeRuler.Count = value; }
    }

    /// <summary>
    /// True when critical path calculations are enabled or the chart shows an original state; in
    /// the two iteration states it follows the flag alone. DXGantt_CustomDrawTask uses it to decide
    /// whether critical shapes are drawn.
    /// </summary>
    internal bool CriticalPathCustomizationsAllowed
    {
      get
      {
        return m_CriticalPathCalculationsEnabled
               || (m_ChartState == GanttChartState.StandardOriginal)
               || (m_ChartState == GanttChartState.ProbabilisticOriginal)
               || ((m_CriticalPathCalculationsEnabled == true) && (m_ChartState != GanttChartState.ProbabilisticIteration) && (m_ChartState != GanttChartState.StandardIteration));
      }
    }

    #endregion

    #region Private Methods

    /// <summary>
    /// Unlike SetTopVisibleTask, the id is used as a zero-based node id. It is clamped into 0 to
    /// AllNodesCount minus 1 before the lookup, e.g. 12 with 10 nodes becomes 9 and -3 becomes 0.
    /// </summary>
    internal void SetFocusedTask(int p_TaskId)
    {
      if (p_TaskId < 0)
      {
        p_TaskId = 0;
      }

      if (p_TaskId >= DXGantt.AllNodesCount)
      {
        p_TaskId = DXGantt.AllNodesCount - 1;
      }

      DXGantt.FocusedNode = DXGantt.FindNodeByID(p_TaskId);
    }

    /// <summary>
    /// Captures the scroll state of the chart and the statistics pane; any exception while
    /// capturing gives null, so callers have to handle a null result.
    /// </summary>
    internal GanttChartScrollingInfo GetScrollingInfo()
    {
      try
      {
        return new GanttChartScrollingInfo(DXGantt, DXNavigationPaneDetails);
      }
      catch
      {
        return null;
      }
    }

    /// <summary>
    /// Set the cell text of the critical index column and of the iteration columns, blanking out
    /// values that are not available or would be misleading.
    /// </summary>
    private void DXGantt_CustomDrawNodeCell(object sender, CustomDrawNodeCellEventArgs e)
    {
      // Only the displayed text changes; the bound value stays as it is.
      if (e.Column.FieldName == "CriticalIndex")
      {
        if (m_SimulationIsInvalid)
        {
          // An invalid simulation overrides every critical index value with the not-available
          // text.
          e.CellText = m_Context.CommonString(CommonString.NotAvailable);
        }
        else if (e.CellValue?.ToString() == "-1")
        {
          e.CellText = string.Empty; // blank rather than -1, as -1 indicates no simulation values yet for this particular task.
        }
      }

      // Checked after the critical index block, this replaces the text of every Iteration-prefixed
      // column, including the start, finish, duration and critical flag columns.
      if (m_IterationIsInvalid && e.Column.FieldName.StartsWith("Iteration"))
      {
        e.CellText = m_Context.CommonString(CommonString.NotAvailable);
      }
    }

    /// <summary>
    /// Draws every chart item itself and sets Handled so the default drawing is skipped; it also
    /// serves printing through CustomPrintTask. Summary tasks become a narrow band or a critical
    /// pattern, tasks and milestones a critical pattern, the default shape or a grayed outline when
    /// inactive. Active items with baseline dates then get a baseline below the bar, with tails and
    /// midpoint markers in probabilistic mode, and the right-hand text last.
    /// </summary>
    private void DXGantt_CustomDrawTask(object sender, CustomDrawTaskEventArgs e)
    {
      // Copies the control-level baseline color for the item type into this item's appearance,
      // which the baseline drawing further down reads.
      switch (e.Info.Type)
      {
        case GanttChartItemType.Task:
          e.Appearance.BaselineColor = DXGantt.Appearance.Task.BaselineColor;
          break;

        case GanttChartItemType.SummaryTask:
          e.Appearance.BaselineColor = DXGantt.Appearance.SummaryTask.BaselineColor;
          break;

        case GanttChartItemType.Milestone:
          e.Appearance.BaselineColor = DXGantt.Appearance.Milestone.BaselineColor;
          break;
      }

      // Whether the task is critical depends on the chart's current state
      bool isCritical = (((m_ChartState == GanttChartState.StandardOriginal) || (m_ChartState == GanttChartState.ProbabilisticOriginal))
                          ? ((List<IGanttTask>)((TreeListNode)e.Node).TreeList.DataSource)[((TreeListNode)e.Node).Id].OriginalCriticalYN
                          : ((List<IGanttTask>)((TreeListNode)e.Node).TreeList.DataSource)[((TreeListNode)e.Node).Id].IterationCriticalYN);
      bool isActive = ((List<IGanttTask>)((TreeListNode)e.Node).TreeList.DataSource)[((TreeListNode)e.Node).Id].IsActive;

      switch (e.Info.Type)
      {
        case GanttChartItemType.SummaryTask:
        case GanttChartItemType.Task:

          if (e.Info.Type == GanttChartItemType.SummaryTask)
          {
            // Critical summary tasks use the iteration pattern and color in the iteration states,
            // and pass the summary flag so the pattern becomes a narrow band with start and finish
            // markers.
            if (isCritical && m_GanttOptions.DisplayCriticalPath && CriticalPathCustomizationsAllowed)
            {
              DrawCriticalShape(e, (m_ChartState == GanttChartState.StandardIteration || m_ChartState == GanttChartState.ProbabilisticIteration), false, true);
            }
            else
            {
              DrawSummaryTaskShape(e, isActive);
            }
          }
          else if (isActive)
          {
            // Critical active tasks are drawn in the critical pattern only when the option is on
            // and CriticalPathCustomizationsAllowed holds; otherwise they fall through to normal
            // drawing.
            if (isCritical && m_GanttOptions.DisplayCriticalPath && CriticalPathCustomizationsAllowed)
            {
              // Draw critical tasks
              DrawCriticalShape(e, (m_ChartState == GanttChartState.StandardIteration || m_ChartState == GanttChartState.ProbabilisticIteration), false, false);
            }
            else
            {
              // Non-critical active tasks keep the control's default shape; the skin path draws
              // the task skin tinted with the item's back color.
              if (e.Info.Type == GanttChartItemType.Task || m_ChartState == GanttChartState.StandardOriginal)
              {
                e.DrawShape();
              }
              else
              {
                DrawSkinElement(e.Cache, GanttControlSkins.SkinTask, e.Info.VisibleShapeBounds, e.Appearance.BackColor);
              }
            }
          }
          else
          {
            // Inactive tasks are drawn grayed out
            using (var taskBrush = new SolidBrush(Color.FromArgb(m_GanttOptions.ColorOpacity, Color.White)))
            {
              // Inactive tasks are a plain rectangle, white fill with a light gray outline, both
              // at ColorOpacity alpha, so no skin color shows through.
              using (Pen taskPen = new Pen(Color.FromArgb(m_GanttOptions.ColorOpacity, Color.LightGray)))
              {
                e.Cache.FillRectangle(taskBrush, e.Info.VisibleShapeBounds);
                e.Cache.DrawRectangle(taskPen, e.Info.VisibleShapeBounds);
              }
            }
          }

          // A baseline is drawn only for active items that have a start and both baseline dates.
          if (e.StartDate != null && e.Info.BaselineStartDate != null && e.Info.BaselineFinishDate != null && isActive)
          {
            // Equal baseline start and finish means a zero-length baseline, shown as a milestone
            // marker in a small box rather than a bar.
            if (e.Info.BaselineFinishDate == e.Info.BaselineStartDate)
            {
              // Draw an enclosing rectangle around the diamond so that it looks better
              RectangleF milestoneBaselineBounds = e.Info.BaselineBounds;
              // The box is 10 scaled pixels square, its left edge 5 pixels left of the baseline X
              // and centered on the row's middle. Example at 100 percent with row Y 40 and height
              // 40: the box is 10 by 10 at Y 55.
              var milestoneBoxHalfSide = AdjustForDPIScaleFactor(5);
              milestoneBaselineBounds.X -= milestoneBoxHalfSide;
              milestoneBaselineBounds.Width = (2*milestoneBoxHalfSide);
              milestoneBaselineBounds.Y = e.Info.RowBounds.Y + e.Info.RowBounds.Height/2 - milestoneBoxHalfSide;
              milestoneBaselineBounds.Height = (2*milestoneBoxHalfSide);
              DrawSkinElement(e.Cache, GanttControlSkins.SkinMilestoneBaseline, milestoneBaselineBounds, e.Appearance.BaselineColor);
            }
            else
            {
              RectangleF baselineBounds = e.Info.BaselineBounds;
              // The baseline shrinks to 95 percent of its height and moves so its bottom sits 6
              // scaled pixels below the task shape's bottom. Example: shape bottom 30, height 10
              // becomes 9.5, Y becomes 30 + 6 - 9.5 = 26.5 and the bottom 36.
              baselineBounds.Height = (float) baselineBounds.Height * (float).95;
              baselineBounds.Y = (float) baselineBounds.Y + ((AdjustForDPIScaleFactor(6)) - baselineBounds.Bottom + e.Info.ShapeBounds.Bottom);
              // This value is a y coordinate, 4 scaled pixels above the baseline's bottom (32 in
              // the example above); DrawMidPoint receives it as the tip of each marker triangle.
              float taskShapeHeight = (baselineBounds.Bottom - AdjustForDPIScaleFactor(4));

              if (m_ChartMode == GanttChartMode.Probabilistic)
              {
                //use the known task properties which includes the alt P values
                IGanttTask task = ((List<IGanttTask>)((TreeListNode)e.Node).TreeList.DataSource)[((TreeListNode)e.Node).Id];

                // Probabilistic mode: tails and main bar from the task's alt P dates, drawn
                // through skins since false is passed.
                DrawProbabilisticLine(e, baselineBounds, task.AltPStartDate, task.AltPFinishDate, false);

                //draw the triangles at the mid dates
                DrawMidPoint(e, task.AltStartMid, taskShapeHeight);
                DrawMidPoint(e, task.AltFinishMid, taskShapeHeight);
              }
              else
              {
                e.DrawBaseline(baselineBounds);
              }
            }
          }

          // The right text comes after the shapes so it is not covered; Handled stops the control
          // drawing the item again.
          e.DrawRightText();
          e.Handled = true;

          break;

        case GanttChartItemType.Milestone:

          // Inactive milestones are never drawn as critical, whatever their flag.
          if (isActive && isCritical && m_GanttOptions.DisplayCriticalPath && CriticalPathCustomizationsAllowed)
          {
            DrawCriticalShape(e, (m_ChartState == GanttChartState.StandardIteration || m_ChartState == GanttChartState.ProbabilisticIteration), true, false);
          }
          else if (isActive)
          {
            e.DrawShape(); // Default draws the non-critical path milestone shape
          }
          else
          {
            // Inactive milestones are drawn as a diamond path in translucent white and light gray,
            // matching inactive tasks.
            using (GraphicsPath path = GetTaskMilestonePolygonPath(e))
            {
              using (SolidBrush milestoneBrush = new SolidBrush(Color.FromArgb(m_GanttOptions.ColorOpacity, Color.White)))
              {
                using (Pen milestonePen = new Pen(Color.FromArgb(m_GanttOptions.ColorOpacity, Color.LightGray)))
                {
                  e.Cache.DrawPath(milestonePen, path);
                  e.Cache.FillPath(milestoneBrush, path);
                }
              }
            }
          }

          // Draw baseline
          if (e.StartDate != null && e.Info.BaselineStartDate != null && e.Info.BaselineFinishDate != null && isActive)
          {
            // A zero-length baseline under a milestone uses the control's default baseline
            // drawing.
            if (e.Info.BaselineFinishDate == e.Info.BaselineStartDate)
            {
              e.DrawBaseline();
            }
            else
            {
              // The baseline moves 8 scaled pixels down, and its left edge and width are
              // recomputed from the baseline dates with GetPosition, so its length follows those
              // dates rather than the milestone's own bounds.
              RectangleF baselineBounds = e.Info.BaselineBounds;
              baselineBounds.Y += AdjustForDPIScaleFactor(8);
              float taskShapeHeight = (baselineBounds.Bottom - AdjustForDPIScaleFactor(4));
              baselineBounds.X = (float) e.GetPosition(e.Info.BaselineStartDate.Value);
              baselineBounds.Width = ((float) e.GetPosition(e.Info.BaselineFinishDate.Value) - baselineBounds.X);

              if (m_ChartMode == GanttChartMode.Standard)
              {
                DrawSkinElement(e.Cache, GanttControlSkins.SkinTaskBaseline, baselineBounds, e.Appearance.BaselineColor);
              }
              else
              {
                //use the known task properties which includes the alt P values
                IGanttTask task = ((List<IGanttTask>)((TreeListNode)e.Node).TreeList.DataSource)[((TreeListNode)e.Node).Id];

                DrawProbabilisticLine(e, baselineBounds, task.AltPStartDate, task.AltPFinishDate, false);

                // Markers here use a fixed 14 scaled pixel size in place of the milestone's shape
                // height; their tips again sit 4 pixels above the baseline's bottom.
                int baselineYCoordinate = AdjustForDPIScaleFactor(14);
                DrawMidPoint(e, task.AltStartMid, taskShapeHeight, baselineYCoordinate);
                DrawMidPoint(e, task.AltFinishMid, taskShapeHeight, baselineYCoordinate);
              }
            }
          }

          e.DrawRightText();
          e.Handled = true;
          break;
      }
    }

    /// <summary>
    /// Links keep the dependency color set in ApplyGraphingPreferences unless the critical path
    /// option is on and both ends are critical under the current state's flag; such links take the
    /// original or iteration critical color. Node Ids index the bound list here too.
    /// </summary>
    private void DXGantt_CustomDrawTaskDependency(object sender, CustomDrawTaskDependencyEventArgs e)
    {
      // Color the links between critical tasks
      if (m_GanttOptions.DisplayCriticalPath)
      {
        Func<object, int, bool> checkIfCriticalPath = (object ds, int nodeID) => m_ChartState == GanttChartState.StandardOriginal || m_ChartState == GanttChartState.ProbabilisticOriginal ? ((List<IGanttTask>)ds)[nodeID].OriginalCriticalYN : ((List<IGanttTask>)ds)[nodeID].IterationCriticalYN;

        bool predecessorIsCritical = checkIfCriticalPath.Invoke(e.PredecessorNode.TreeList.DataSource, e.PredecessorNode.Id);
        bool successorIsCritical = checkIfCriticalPath.Invoke(e.SuccessorNode.TreeList.DataSource, e.SuccessorNode.Id);

        if (predecessorIsCritical && successorIsCritical)
        {
          e.Appearance.BackColor = (m_ChartState == GanttChartState.StandardOriginal || m_ChartState == GanttChartState.ProbabilisticOriginal)
                                   ? m_GanttOptions.CriticalPathOriginalTasksColor
                                   : m_GanttOptions.CriticalPathIterationTasksColor;
        }
      }
    }

    /// <summary>
    /// Draws a named element of the Gantt skin tinted with the given color. The colorizer is
    /// created before drawing and disposed in finally even if drawing throws; the skin name comes
    /// from the cache, falling back to the control's LookAndFeel when blank.
    /// </summary>
    private void DrawSkinElement(GraphicsCache p_Cache, string p_SkinElement, RectangleF p_Bounds, Color p_Color)
    {
      SkinElementCustomColorizer skinElementColorizer = SkinElementCustomColorizer.CreateSkinElementColorizer(p_Color, false);

      try
      {
        string skinName = p_Cache.ActiveSkinName;

        if (string.IsNullOrWhiteSpace(skinName))
        {
          skinName = LookAndFeel.ActiveSkinName;
        }

        SkinElementInfo info = new SkinElementInfo(SkinManager.Default.GetSkin(SkinProductId.Gantt, skinName)[p_SkinElement], Rectangle.Round(p_Bounds));
        ObjectPainter.DrawObject(p_Cache, SkinElementPainter.Default, info);
      }
      finally
      {
        skinElementColorizer?.Dispose();
      }
    }

    /// <summary>
    /// Multiplies by the parent form's scale factor, or divides when p_ReverseTransform is true;
    /// the int cast truncates. Example at 1.5: 30 gives 45 and 45 reversed gives 30, but 25 gives
    /// 37 and 37 reversed gives 24.
    /// </summary>
    private int AdjustForDPIScaleFactor(int p_Size, bool p_ReverseTransform = false)
    {
      double dpiScaleFactor = WinFormUtil.DPIScaleFactor(ParentForm, false);
      return (int)(p_ReverseTransform ? (p_Size/dpiScaleFactor) : (p_Size*dpiScaleFactor));
    }

    /// <summary>
    ///   Draws the probabilistic baseline of an activity, with the parts before the alt probabilistic start
    ///   and after the alt probabilistic finish drawn in the tail color.
    /// </summary>
    /// <param name="e">event args</param>
    /// <param name="p_BaselineBounds">dimensions of the probabilistic rectangle</param>
    /// <param name="p_AltStartP">alt probabilistic start for this activity</param>
    /// <param name="p_AltFinishP">alt probabilistic finish for this activity</param>
    /// <param name="p_UseShapeFromEvent">
    ///   if true, use e.DrawBaseline to draw, otherwise use skins.
    /// </param>
    private void DrawProbabilisticLine(CustomDrawTaskEventArgs e, RectangleF p_BaselineBounds, DateTime? p_AltStartP, DateTime? p_AltFinishP, bool p_UseShapeFromEvent = true)
    {
      //preserve the existing brush color
      Color exitingBrushColor = e.Appearance.BaselineColor;
      //set the brush for the tails
      e.Appearance.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticTails);

      // The left tail runs from the baseline's X to the alt P start in the tail color. Example:
      // baseline 100 to 300, alt P start at 140, alt P finish at 260; the left tail covers 100 to
      // 140 and the remaining bounds become 140 to 300.
      if (p_AltStartP.HasValue)
      {
        float altPStart = ((float) e.GetPosition(p_AltStartP.Value));
        var baselineBoundsCached = p_BaselineBounds;
        RectangleF leftShape = baselineBoundsCached;
        leftShape.Width = altPStart - baselineBoundsCached.X;
        if (p_UseShapeFromEvent)
        {
          e.DrawBaseline(leftShape);
        }
        else
        {
          DrawSkinElement(e.Cache, GanttControlSkins.SkinTaskBaseline, leftShape, e.Appearance.BaselineColor);
        }

        //shrink the probabilistic shape to exclude the part covered so far
        float cachedRight = p_BaselineBounds.Right;
        // Math.Max keeps the remaining bounds from growing left when the alt P start lies before
        // the baseline begins.
        p_BaselineBounds.X = Math.Max(altPStart, p_BaselineBounds.X);
        p_BaselineBounds.Width = cachedRight - p_BaselineBounds.X;
      }

      if (p_AltFinishP.HasValue)
      {
        // The right tail runs from the alt P finish to the remaining right edge, 260 to 300 in the
        // example, and the width is then capped at 260 - 140 = 120, leaving 140 to 260 for the
        // main bar.
        float altPFinish = ((float) e.GetPosition(p_AltFinishP.Value));
        RectangleF rightShape = p_BaselineBounds;
        rightShape.X = altPFinish;
        rightShape.Width = p_BaselineBounds.Right - altPFinish;
        if (p_UseShapeFromEvent)
        {
          e.DrawBaseline(rightShape);
        }
        else
        {
          DrawSkinElement(e.Cache, GanttControlSkins.SkinTaskBaseline, rightShape, e.Appearance.BaselineColor);
        }

        p_BaselineBounds.Width = Math.Min(altPFinish - p_BaselineBounds.X, p_BaselineBounds.Width);
      }

      //and set the brush back to original value
      e.Appearance.BaselineColor = exitingBrushColor;

      // The main, probabilistic shape is drawn last to give it z-order precedance
      if (p_UseShapeFromEvent)
      {
        e.DrawBaseline(p_BaselineBounds);
      }
      else
      {
        DrawSkinElement(e.Cache, GanttControlSkins.SkinTaskBaseline, p_BaselineBounds, e.Appearance.BaselineColor);
      }
    }

    /// <summary>
    /// Fills a triangle pointing down, its tip at the date's x and p_YCoordinate, its base 0.66 of
    /// taskShapeHeight above the tip and 0.66 wide in total; a negative taskShapeHeight means use
    /// the task shape's height. Example: 12 gives a 7.92 high triangle with a 7.92 wide base.
    /// Nothing is drawn for a null date.
    /// </summary>
    private void DrawMidPoint(CustomDrawTaskEventArgs e, DateTime? midDate, float p_YCoordinate, float taskShapeHeight = -1)
    {
      if (taskShapeHeight < 0)
      {
        taskShapeHeight = e.Info.ShapeBounds.Height;
      }

      float markHeight = (float) taskShapeHeight*.66f;
      float halfWidth = (float) taskShapeHeight*.33f;

      if (midDate != null)
      {
        float midXCoordinate = (float) e.GetPosition(midDate.Value);
        var myMarkPoints = new PointF[]
        {
          new PointF(midXCoordinate, p_YCoordinate),
          new PointF(midXCoordinate - halfWidth, p_YCoordinate - markHeight),
          new PointF(midXCoordinate + halfWidth, p_YCoordinate - markHeight)
        };

        //Draw the triangle
        e.Cache.FillPolygon(myMarkPoints, m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticMarkers));
      }
    }

    /// <summary>
    ///   ApplyGraphingPreferences sets the gantt colors for the current chart state and whether the task names are
    ///   displayed in the chart.
    /// </summary>
    private void ApplyGraphingPreferences()
    {
      // Each state sets back colors for summary tasks, tasks, milestones and dependency lines,
      // plus baseline colors in the states that show baselines, and copies each into
      // AppearancePrint so printed charts match. Standard original sets no baseline colors since
      // it draws none.
      switch (m_ChartState)
      {
        case GanttChartState.StandardOriginal:

          // Set colors
          DXGantt.Appearance.SummaryTask.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskStandardOriginal);
          DXGantt.Appearance.Task.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskStandardOriginal);
          DXGantt.Appearance.Milestone.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskStandardOriginal);
          DXGantt.Appearance.Dependency.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttDependencyLineOriginal);

          DXGantt.AppearancePrint.SummaryTask.BackColor = DXGantt.Appearance.SummaryTask.BackColor;
          DXGantt.AppearancePrint.Task.BackColor = DXGantt.Appearance.Task.BackColor;
          DXGantt.AppearancePrint.Milestone.BackColor = DXGantt.Appearance.Milestone.BackColor;
          DXGantt.AppearancePrint.Dependency.BackColor = DXGantt.Appearance.Dependency.BackColor;

          break;

        case GanttChartState.StandardIteration:

          // Set colors
          DXGantt.Appearance.SummaryTask.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskStandardIteration);
          DXGantt.Appearance.SummaryTask.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskBaselineOriginal);

          DXGantt.Appearance.Task.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskStandardIteration);
          DXGantt.Appearance.Task.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskBaselineOriginal);

          DXGantt.Appearance.Milestone.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskStandardIteration);
          DXGantt.Appearance.Milestone.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskBaselineOriginal);
          DXGantt.Appearance.Dependency.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttDependencyLineIteration);

          DXGantt.AppearancePrint.SummaryTask.BackColor = DXGantt.Appearance.SummaryTask.BackColor;
          DXGantt.AppearancePrint.SummaryTask.BaselineColor = DXGantt.Appearance.SummaryTask.BaselineColor;
          DXGantt.AppearancePrint.Task.BackColor = DXGantt.Appearance.Task.BackColor;
          DXGantt.AppearancePrint.Task.BaselineColor = DXGantt.Appearance.Task.BaselineColor;
          DXGantt.AppearancePrint.Milestone.BackColor = DXGantt.Appearance.Milestone.BackColor;
          DXGantt.AppearancePrint.Milestone.BaselineColor = DXGantt.Appearance.Milestone.BaselineColor;
          DXGantt.AppearancePrint.Dependency.BackColor = DXGantt.Appearance.Dependency.BackColor;

          break;

        case GanttChartState.ProbabilisticIteration:

          // Set colors
          DXGantt.Appearance.SummaryTask.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration);
          DXGantt.Appearance.SummaryTask.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar);

          DXGantt.Appearance.Task.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticIteration);
          DXGantt.Appearance.Task.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar);

          DXGantt.Appearance.Milestone.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticIteration);
          DXGantt.Appearance.Milestone.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar);
          DXGantt.Appearance.Dependency.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttDependencyLineIteration);

          DXGantt.AppearancePrint.SummaryTask.BackColor = DXGantt.Appearance.SummaryTask.BackColor;
          DXGantt.AppearancePrint.SummaryTask.BaselineColor = DXGantt.Appearance.SummaryTask.BaselineColor;
          DXGantt.AppearancePrint.Task.BackColor = DXGantt.Appearance.Task.BackColor;
          DXGantt.AppearancePrint.Task.BaselineColor = DXGantt.Appearance.Task.BaselineColor;
          DXGantt.AppearancePrint.Milestone.BackColor = DXGantt.Appearance.Milestone.BackColor;
          DXGantt.AppearancePrint.Milestone.BaselineColor = DXGantt.Appearance.Milestone.BaselineColor;
          DXGantt.AppearancePrint.Dependency.BackColor = DXGantt.Appearance.Dependency.BackColor;

          break;

        case GanttChartState.ProbabilisticOriginal:

          // Set colors
          DXGantt.Appearance.SummaryTask.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal);
          DXGantt.Appearance.SummaryTask.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar);

          DXGantt.Appearance.Task.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticOriginal);
          DXGantt.Appearance.Task.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar);

          DXGantt.Appearance.Milestone.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticOriginal);
          DXGantt.Appearance.Milestone.BaselineColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar);
          DXGantt.Appearance.Dependency.BackColor = m_GanttOptions.GetColor(AutomaticGraphColor.GanttDependencyLineOriginal);

          DXGantt.AppearancePrint.SummaryTask.BackColor = DXGantt.Appearance.SummaryTask.BackColor;
          DXGantt.AppearancePrint.SummaryTask.BaselineColor = DXGantt.Appearance.SummaryTask.BaselineColor;
          DXGantt.AppearancePrint.Task.BackColor = DXGantt.Appearance.Task.BackColor;
          DXGantt.AppearancePrint.Task.BaselineColor = DXGantt.Appearance.Task.BaselineColor;
          DXGantt.AppearancePrint.Milestone.BackColor = DXGantt.Appearance.Milestone.BackColor;
          DXGantt.AppearancePrint.Milestone.BaselineColor = DXGantt.Appearance.Milestone.BaselineColor;
          DXGantt.AppearancePrint.Dependency.BackColor = DXGantt.Appearance.Dependency.BackColor;

          break;
      }

      // Set chart task name preference
      if (m_GanttOptions.DisplayTaskNames)
      {
        // Mapping IdName makes e.DrawRightText show each task's name beside its bar; a blank
        // mapping shows nothing there.
        DXGantt.ChartMappings.TextFieldName = "IdName";
      }
      else
      {
        DXGantt.ChartMappings.TextFieldName = "";
      }

      // repaint the control to pick up the new gantt colors
      Invalidate();
    }

    /// <summary>
    ///   ApplySRASettingsUpdate requests that the stats get updated and records whether the critical path is available.
    /// </summary>
    private void ApplySRASettingsUpdate(bool p_CriticalPathAvailable)
    {
      // Read before the request so the statistics are filled for the node focused now; the request
      // goes out only while the pane is expanded.
      int? focusedId = (DXGantt.FocusedNode?.Id);

      if (DXNavigationPaneDetails.State != NavigationPaneState.Collapsed)
      {
        // Request that both the selected and focused cells get updated
        PopulateStatGridEvent?.Invoke(this, new PopulateStatGridEventArgs(focusedId, DXGridViewStats));
      }

      // Stored after the statistics request has been raised.
      m_CriticalPathCalculationsEnabled = p_CriticalPathAvailable;
    }

    /// <summary>
    /// Reapplies colors and the task-name setting first, then refreshes the statistics and records
    /// whether the critical path is available.
    /// </summary>
    internal void UpdateControl(bool p_CriticalPathAvailable)
    {
      ApplyGraphingPreferences();
      ApplySRASettingsUpdate(p_CriticalPathAvailable);
    }

    /// <summary>
    /// Sets the splitter and scrolls to the focused task once the chart loads. The default splitter
    /// is the sum of the visible name, start and finish column widths; those widths are already
    /// scaled, hence the true flag, e.g. 410 pixels at 1.25 becomes a default of 328 before lookup.
    /// </summary>
    private void DXGantt_Load(object sender, EventArgs e)
    {
      // Set the default splitter position
      int gridWidth = DXGantt.Columns
                          .Where(c => c.Visible && (c.FieldName == "IdName"
                                                    || c.FieldName == "OriginalStartDate"
                                                    || c.FieldName == "IterationStartDate"
                                                    || c.FieldName == "OriginalFinishDate"
                                                    || c.FieldName == "IterationFinishDate"))
                          .Sum(w => w.Width);

      DXGantt.SplitterPosition = GetSavedDimension(GanttChartDimensionType.SplitterPosition, gridWidth, true, true);

      if (DXGantt.FocusedNode != null)
      {
        //get the focus node and scroll chart to start date
        IGanttTask selectedTask = ((List<IGanttTask>)DXGantt.DataSource)[DXGantt.FocusedNode.Id];
        string startField = DXGantt.ChartMappings.StartDateFieldName;

        if (!string.IsNullOrEmpty(startField))
        {
          // Reads, by reflection, the IGanttTask property whose name equals the mapped start
          // field, so every start mapping used must name a DateTime property of IGanttTask.
          DateTime startDate = (DateTime) typeof(IGanttTask).GetProperty(startField).GetValue(selectedTask);

          ScrollGanttToDate(startDate, selectedTask.Id);
        }
      }
    }

    /// <summary>
    /// Saves the splitter position without DPI scaling; any exception from saving is caught and
    /// ignored.
    /// </summary>
    private void DXGantt_SplitterPositionChanged(object sender, EventArgs e)
    {
      try
      {
        int splitterPosition = DXGantt.SplitterPosition;
        SaveDefaultDimension(GanttChartDimensionType.SplitterPosition, splitterPosition, true);
      }
      catch (Exception)
      {}
    }

    private void DXGantt_FocusedNodeChanged(object sender, FocusedNodeChangedEventArgs e)
    {
      // FocusedTaskChanged receives -1 when no node is focused.
      int? focusedId = DXGantt.FocusedNode?.Id;
      FocusedTaskChanged?.Invoke(this, focusedId ?? -1);

      // Statistics are requested only while the pane is expanded and a new node exists.
      if (DXNavigationPaneDetails.State != NavigationPaneState.Collapsed && e.Node != null)
      {
        // Request that both the selected and focused cells get updated
        PopulateStatGridEvent?.Invoke(this, new PopulateStatGridEventArgs(focusedId, DXGridViewStats));
      }
    }

    /// <summary>
    /// Expanding the pane with a focused node refills the statistics; every state change, expand or
    /// collapse, is saved as an int.
    /// </summary>
    private void DXNavigationPaneDetails_StateChanged(object sender, EventArgs e)
    {
      if (DXNavigationPaneDetails.State != NavigationPaneState.Collapsed && DXGantt.FocusedNode != null && DXGantt.FocusedNode.Id >= 0)
      {
        int? focusedId = (DXGantt.FocusedNode?.Id);
        // Request that both the selected and focused cells get updated
        PopulateStatGridEvent?.Invoke(this, new PopulateStatGridEventArgs(focusedId, DXGridViewStats));
      }

      //record this alteration of state
      SaveDefaultDimension(GanttChartDimensionType.StatsPanelState, (int) DXNavigationPaneDetails.State);
    }

    /// <summary>
    /// Restores the pane's width and state the first time it becomes visible; later visibility
    /// changes leave the user's layout alone.
    /// </summary>
    private void DXNavigationPaneDetails_VisibleChanged(object sender, EventArgs e)
    {
      //only set the width of the panel the first time, after which the user can change it themselves
      if (DXNavigationPaneDetails.Visible && !m_StatsPanelWidthInitialized)
      {
        //return the width to use for the panel
        int savedPanelWidth = GetSavedDimension(GanttChartDimensionType.StatsPanelWidth, DXNavigationPaneDetails.RegularSize.Width, false, true);
        DXNavigationPaneDetails.RegularSize = new Size(savedPanelWidth, DXNavigationPaneDetails.RegularSize.Height);
        // The stored state defaults to Collapsed and is cast back from int; setting it can raise
        // StateChanged, which saves it again.
        DXNavigationPaneDetails.State = (NavigationPaneState) GetSavedDimension(GanttChartDimensionType.StatsPanelState, (int) NavigationPaneState.Collapsed, false, false);

        m_StatsPanelWidthInitialized = true;
      }
    }

    /// <summary>
    /// Saves RegularSize, the expanded width, once initialization is done; exceptions from saving
    /// are ignored.
    /// </summary>
    private void DXNavigationPaneDetails_SizeChanged(object sender, EventArgs e)
    {
      try
      {
        if (m_StatsPanelWidthInitialized)
        {
          int statsPanelWidth = DXNavigationPaneDetails.RegularSize.Width;
          SaveDefaultDimension(GanttChartDimensionType.StatsPanelWidth, statsPanelWidth, true);
        }
      }
      catch (Exception)
      {}
    }

    /// <summary>
    /// Original and Iteration variants share one stored width per measure, so resizing a column in
    /// one state sets the width used for the other.
    /// </summary>
    private void DXGantt_ColumnWidthChanged(object sender, ColumnChangedEventArgs e)
    {
      switch (e.Column.FieldName)
      {
        case "IdName":
          SaveDefaultDimension(GanttChartDimensionType.GanttColumnName, e.Column.Width, true);
          break;

        case "OriginalStartDate":
        case "IterationStartDate":
          SaveDefaultDimension(GanttChartDimensionType.GanttColumnStartDate, e.Column.Width, true);
          break;

        case "OriginalFinishDate":
        case "IterationFinishDate":
          SaveDefaultDimension(GanttChartDimensionType.GanttColumnFinishDate, e.Column.Width, true);
          break;

        case "OriginalDisplayDuration":
        case "IterationDisplayDuration":
          SaveDefaultDimension(GanttChartDimensionType.GanttColumnDisplayDuration, e.Column.Width, true);
          break;

        case "OriginalCriticalYN":
        case "IterationCriticalYN":
          SaveDefaultDimension(GanttChartDimensionType.GanttColumnCriticalYN, e.Column.Width, true);
          break;

        case "CriticalIndex":
          SaveDefaultDimension(GanttChartDimensionType.GanttColumnCriticalIndex, e.Column.Width, true);
          break;
      }
    }

    /// <summary>
    ///   Gets a saved dimension for the chart's UI, such as the splitter position, or column widths.
    ///   Saved dimensions are unscaled; DPI scaling is removed from or applied to the values as requested.
    /// </summary>
    /// <param name="p_DimensionType"> dimension </param>
    /// <param name="p_DefaultValue"> default value </param>
    /// <param name="p_DefaultValueIsDPIScaled"> default value adjustment for Dpi scaling? </param>
    /// <param name="p_ReturnDPIScaledValue"> if true, return dpi-scaled value </param>
    /// <returns> the dimension value </returns>
    private int GetSavedDimension(GanttChartDimensionType p_DimensionType, int p_DefaultValue, bool p_DefaultValueIsDPIScaled = false, bool p_ReturnDPIScaledValue = false)
    {
      // A default flagged as scaled is first made unscaled, the SettingDimension handlers may
      // replace the value in the args, and the result is scaled again if asked. Example at 1.5: a
      // default of 450 is sent as 300, a stored 320 comes back and 480 is returned.
      if (p_DefaultValueIsDPIScaled)
      {
        p_DefaultValue = AdjustForDPIScaleFactor(p_DefaultValue, true);
      }

      SettingDimensionEventArgs e = new SettingDimensionEventArgs(p_DimensionType, p_DefaultValue);
      SettingDimension?.Invoke(this, e);
      return p_ReturnDPIScaledValue ? AdjustForDPIScaleFactor(e.DimensionValue) : e.DimensionValue;
    }

    /// <summary>
    ///   Requests that the dimension be saved.  Saved dimensions are unscaled.
    /// </summary>
    /// <param name="p_DimensionType"> dimension which was modified by the user </param>
    /// <param name="p_DefaultValue"> value to save </param>
    /// <param name="p_DefaultValueIsDPIScaled"> Adjust this default value retrieved from a UI control if running Scaled Mode </param>
    private void SaveDefaultDimension(GanttChartDimensionType p_DimensionType, int p_DefaultValue, bool p_DefaultValueIsDPIScaled = false)
    {
      //if the value was measured on a screen zoomed by DPI scaling, then remove the scaling before it is stored
      if (p_DefaultValueIsDPIScaled)
      {
        // Values measured on screen are unscaled before SaveDimension is raised, e.g. 480 at 1.5
        // is stored as 320.
        p_DefaultValue = AdjustForDPIScaleFactor(p_DefaultValue, true);
      }

      SettingDimensionEventArgs e = new SettingDimensionEventArgs(p_DimensionType, p_DefaultValue);
      SaveDimension?.Invoke(this, e);
    }

    #endregion

    #region Public Properties

    internal bool FindPanelVisible
    {
      get { return DXGantt.IsFindPanelVisible; }
      // Shows or hides the find panel only when its visibility actually changes.
      set
      {
        if (value && !DXGantt.IsFindPanelVisible)
        {
          DXGantt.ShowFindPanel();
        }

        if (!value && DXGantt.IsFindPanelVisible)
        {
          DXGantt.HideFindPanel();
        }
      }
    }

    #endregion

    #region Popup Menu

    /// <summary>
    /// Scans the top-level nodes and reports whether any parent is expanded and whether any is
    /// collapsed. Example: an expanded root with one collapsed child summary gives both true.
    /// </summary>
    private void CheckIfExpandedOrCollapsedRowsExist(out bool p_ExpandedRowExists, out bool p_CollapsedRowExists)
    {
      p_ExpandedRowExists = false;
      p_CollapsedRowExists = false;

      foreach (GanttControlNode node in DXGantt.Nodes)
      {
        CheckIfExpandedOrCollapsedRowsExist(node, ref p_ExpandedRowExists, ref p_CollapsedRowExists);
      }
    }

    private void CheckIfExpandedOrCollapsedRowsExist(GanttControlNode p_Node, ref bool p_ExpandedRowExists, ref bool p_CollapsedRowExists)
    {
      //exit early if there's nothing to check
      if (p_ExpandedRowExists && p_CollapsedRowExists)
      {
        return;
      }

      // Leaf nodes count as neither. Recursion goes only into expanded parents, so nodes below a
      // collapsed parent are never looked at.
      if (p_Node.HasChildren)
      {
        if (p_Node.Expanded)
        {
          p_ExpandedRowExists = true;

          foreach (GanttControlNode node in p_Node.Nodes)
          {
            CheckIfExpandedOrCollapsedRowsExist(node, ref p_ExpandedRowExists, ref p_CollapsedRowExists);
          }
        }
        else
        {
          p_CollapsedRowExists = true;
        }
      }
    }

    /// <summary>
    ///   Adds the expand/collapse items to the menu where applicable.
    /// </summary>
    internal void ConstructNodeMenu(DXPopupMenu p_Menu, bool p_FirstItemBeginsGroup = false, TreeListNode p_ContextNode = null)
    {
      ConstructNodeMenu(p_Menu.Items, p_FirstItemBeginsGroup, p_ContextNode);
    }

    /// <summary>
    /// Adds an item to collapse or expand the context node, then Expand All and Collapse All items
    /// where the tree has collapsed or expanded parents. A null context node falls back to the
    /// focused node.
    /// </summary>
    private void ConstructNodeMenu(DXMenuItemCollection p_MenuItems, bool p_FirstItemBeginsGroup = false, TreeListNode p_ContextNode = null)
    {
      if (p_ContextNode == null)
      {
        p_ContextNode = DXGantt.FocusedNode;
      }

      if ((p_ContextNode != null) && p_ContextNode.HasChildren)
      {
        if (p_ContextNode.Expanded)
        {
          string nodeMenuText = TreeListLocalizer.Active.GetLocalizedString(TreeListStringId.MenuNodeCollapse);

          DXPopupMenuUtil.AddMenuItem(p_MenuItems, nodeMenuText, delegate(object sender, EventArgs e)
                                                                   {
                                                                     // The delegate keeps p_ContextNode, so the item acts
                                                                     // on the node the menu was built for even if focus
                                                                     // moves before it is clicked.
                                                                     p_ContextNode.Collapse();
                                                                   }, true, p_FirstItemBeginsGroup);
        }
        else
        {
          string nodeMenuText = TreeListLocalizer.Active.GetLocalizedString(TreeListStringId.MenuNodeExpand);

          DXPopupMenuUtil.AddMenuItem(p_MenuItems, nodeMenuText, delegate(object sender, EventArgs e)
                                                                   {
                                                                     p_ContextNode.Expand();
                                                                   }, true, p_FirstItemBeginsGroup);
        }
      }

      CheckIfExpandedOrCollapsedRowsExist(out bool expandedRowExists, out bool collapsedRowExists);

      if (collapsedRowExists)
      {
        string nodeMenuText = TreeListLocalizer.Active.GetLocalizedString(TreeListStringId.MenuNodeExpandAll);

        DXPopupMenuUtil.AddMenuItem(p_MenuItems, nodeMenuText, delegate(object sender, EventArgs e)
                                                                 {
                                                                   DXGantt.ExpandAll();
                                                                 }, true, p_FirstItemBeginsGroup);

        // Cleared so Collapse All does not start a second group right after Expand All.
        p_FirstItemBeginsGroup = false;
      }

      if (expandedRowExists)
      {
        string nodeMenuText = TreeListLocalizer.Active.GetLocalizedString(TreeListStringId.MenuNodeCollapseAll);

        DXPopupMenuUtil.AddMenuItem(p_MenuItems, nodeMenuText, delegate(object sender, EventArgs e)
                                                                 {
                                                                   DXGantt.CollapseAll();
                                                                 }, true, p_FirstItemBeginsGroup);
      }
    }

    /// <summary>
    /// For node menus, the default items are replaced by the expand and collapse items for the
    /// right-clicked node.
    /// </summary>
    private void DXGantt_TreeListPopupMenuShowing(object sender, DevExpress.XtraTreeList.PopupMenuShowingEventArgs e)
    {
      if (e.MenuType == DevExpress.XtraTreeList.Menu.TreeListMenuType.Node)
      {
        TreeListNode contextNode = e.HitInfo.Node;
        e.Menu.Items.Clear();
        ConstructNodeMenu(e.Menu, true, contextNode);
      }
    }

    /// <summary>
    /// The chart options item comes first; expand and collapse items follow in a new group only
    /// when the menu was opened on a node.
    /// </summary>
    private void DXGantt_TaskPopupMenuShowing(object sender, GanttTaskPopupMenuShowingEventArgs e)
    {
      //Replace the default task menu with the chart options item and the expand/collapse items
      e.Items.Clear();

      //adding the chart options menu item
      DXPopupMenuUtil.AddMenuItem(e.Items, m_Localizer.MenuItemText(DXGantt.Name, "ChartOptions"), DXGantt_MenuItem_ChartOptions);
      if (e.Info?.Node != null)
      {
        ConstructNodeMenu(e.Items, true, e.Info.Node);
      }
    }

    private void DXGantt_MenuItem_ChartOptions(object sender, EventArgs e)
    {
      // Only raises the event; the owner shows the dialog.
      DisplayChartOptionsDialog?.Invoke(this, new EventArgs());
    }

    private void DXGantt_CustomDrawTimescaleColumn(object sender, CustomDrawTimescaleColumnEventArgs e)
    {
      // Reports the ruler unit only when it differs from the last one seen, then records it.
      if (m_LastUnit != DXGantt.OptionsMainTimeRuler.Unit)
      {
        TimescaleChanged?.Invoke(this, DXGantt.OptionsMainTimeRuler.Unit);
        m_LastUnit = DXGantt.OptionsMainTimeRuler.Unit;
      }
    }

    /// <summary>
    /// Sets the format provider of the timescale rulers so that dates and AM/PM postfixes follow the
    /// rules of the product's language.
    /// </summary>
    private void DXGantt_RequestTimescaleRulers(object sender, RequestTimescaleRulersEventArgs e)
    {
      for (int index = 0; index < e.TimescaleRulers.Count; index++)
      {
        // A null context or any other language falls to default, which leaves that ruler's format
        // provider as it was.
        switch (m_Context?.Language)
        {
          case Language.English:
            e.TimescaleRulers[index].FormatProvider = new System.Globalization.CultureInfo("en-US");
            break;

          case Language.Spanish:
            e.TimescaleRulers[index].FormatProvider = new System.Globalization.CultureInfo("es-ES");
            break;

          default:
            continue;
        }
      }
    }

    /// <summary>
    /// Where rows are clicked, the horizontal component of the chart will attempt to be scrolled to make the
    /// task's start date as visible as possible.
    /// </summary>
    private void DXGantt_RowClick(object sender, DevExpress.XtraTreeList.RowClickEventArgs e)
    {
      //get the focus node and scroll chart to start date
      IGanttTask selectedTask = ((List<IGanttTask>)e.Node.TreeList.DataSource)[e.Node.Id];
      string startField = DXGantt.ChartMappings.StartDateFieldName;

      // A blank start mapping, which happens when the iteration is invalid, means there is no date
      // to scroll to.
      if (string.IsNullOrEmpty(startField))
      {
        return;
      }

      DateTime startDate = (DateTime) typeof(IGanttTask).GetProperty(startField).GetValue(selectedTask);

      ScrollGanttToDate(startDate, e.Node.Id);
    }

    /// <summary>
    /// Scrolls when the start date lies outside the visible range, or when the same row is clicked
    /// twice, to a point one ruler unit before the start so the bar does not sit on the left edge.
    /// Example: with a weeks ruler the chart scrolls to seven days before the start.
    /// </summary>
    private void ScrollGanttToDate(DateTime p_TaskStartDate, int p_CurrentNodeId)
    {
      //only shift the chart if the start date is otherwise not visible, or if the same row is clicked again.
      if (DateTime.Compare(p_TaskStartDate, DXGantt.GetChartVisibleStartDate()) < 0
          || DateTime.Compare(p_TaskStartDate, DXGantt.GetChartVisibleFinishDate()) > 0
          || (m_RowLastId == p_CurrentNodeId))
      {
        DateTime scrollToDate;

        // Subtracting from DateTime.MinValue would throw ArgumentOutOfRangeException, so an unset
        // start is used as it is.
        if (p_TaskStartDate == DateTime.MinValue)
        {
          scrollToDate = p_TaskStartDate;
        }
        else
        {
          switch (DXGantt.OptionsMainTimeRuler.Unit)
          {
            case GanttTimescaleUnit.Milliseconds:
              scrollToDate = p_TaskStartDate.AddMilliseconds(-1);
              break;

            case GanttTimescaleUnit.Seconds:
              scrollToDate = p_TaskStartDate.AddSeconds(-1);
              break;

            case GanttTimescaleUnit.Minutes:
              scrollToDate = p_TaskStartDate.AddMinutes(-1);
              break;

            case GanttTimescaleUnit.Hours:
              scrollToDate = p_TaskStartDate.AddHours(-1);
              break;

            case GanttTimescaleUnit.Days:
              scrollToDate = p_TaskStartDate.AddDays(-1);
              break;

            case GanttTimescaleUnit.Weeks:
              scrollToDate = p_TaskStartDate.AddDays(-7);
              break;

            case GanttTimescaleUnit.Months:
              scrollToDate = p_TaskStartDate.AddMonths(-1);
              break;

            case GanttTimescaleUnit.Quarters:
              scrollToDate = p_TaskStartDate.AddMonths(-3);
              break;

            case GanttTimescaleUnit.HalfYears:
              scrollToDate = p_TaskStartDate.AddMonths(-6);
              break;

            case GanttTimescaleUnit.Years:
              scrollToDate = p_TaskStartDate.AddMonths(-12);
              break;

            default:
              scrollToDate = p_TaskStartDate;
              break;
          }
        }

        DXGantt.ScrollChartToDate(scrollToDate);
      }

      // Recorded whether or not a scroll happened, so the next click on this row forces one.
      m_RowLastId = p_CurrentNodeId;
    }

    /// <summary>
    /// Requests the removal of the icons from the context menus when the find panel is added.
    /// </summary>
    private void DXGantt_ControlAdded(object sender, ControlEventArgs e)
    {
      // Only the find control triggers the request; other added controls are ignored.
      if (e.Control is FindControl)
      {
        RemoveIconsFromContextMenus?.Invoke(this, new ControlEventArgs(e.Control));
      }
    }

    #endregion

    #region Grid Methods

    /// <summary>
    /// Draws the key cells of the stats grid, trimming the text with an ellipsis and drawing the legend icon beside it.
    /// </summary>
    private void DXGridViewStats_CustomDrawCell(object sender, RowCellCustomDrawEventArgs e)
    {
      // Only the Key column is custom drawn. Unselected key cells get a beige background, but that
      // color is not used in high contrast mode.
      if (e.Column.FieldName == "Key")
      {
        GridView view = (GridView)sender;
        bool selectedCell = view.IsCellSelected(e.RowHandle, e.Column);

        if (!selectedCell)
        {
          e.Appearance.BackColor = Color.Beige;
          e.Appearance.Options.UseBackColor = !SystemInformation.HighContrast;
        }

        GanttChartWindow.StatsGridRecord row = view.GetRow(e.RowHandle) as GanttChartWindow.StatsGridRecord;
        if (row != null)
        {
          // It has to have an icon
          if (row.Icon != GanttChartWindow.StatsGridRecord.LegendIcon.Unspecified)
          {
            // Layout at scale 1 for a 200 pixel wide cell: the icon is 16 wide ending 1 pixel
            // inside the right edge, and the text starts 3 pixels in and is 179 wide; all offsets
            // grow with the grid's scale factor.
            SizeF scaleFactor = DXGridStats.ScaleFactor;
            Rectangle cellBounds = e.Bounds;
            e.Appearance.FillRectangle(e.Cache, cellBounds);

            // The icon bounds
            int gridTextMargin = (int)scaleFactor.Height;
            Rectangle iconBounds = new Rectangle((int)(cellBounds.Right - (17 * scaleFactor.Width)), cellBounds.Top + gridTextMargin, (int) (16 * scaleFactor.Width), cellBounds.Height - (2 * gridTextMargin));

            // The text bounds leave room for the icon
            Rectangle textBounds = cellBounds;
            textBounds.X += (int)(3 * scaleFactor.Width);
            textBounds.Width -= (int)(21 * scaleFactor.Width);  // left margin plus 16 pixel bitmap width
            int maxTextWidth = textBounds.Width;

            // Trim the text and add an ellipsis as necessary
            if (e.Cache.CalcTextSize(e.DisplayText, e.Appearance.GetFont(), e.Appearance.GetStringFormat(), maxTextWidth + 10).Width > maxTextWidth)
            {
              // The bisection predicate returns 1 when a prefix of that many characters, with
              // trailing spaces trimmed and an ellipsis added, is wider than the limit, and 0 when
              // it fits; the search runs from 0 to the text length and one is subtracted from its
              // result.
              int idxNumChars = MathUtil.Bisection(p_NumChars => e.Cache.CalcTextSize(e.DisplayText.Substring(0, p_NumChars).TrimEnd(Array.Empty<char>()) + "…", e.Appearance.GetFont(), e.Appearance.GetStringFormat(), maxTextWidth + 10).Width > maxTextWidth ? 1 : 0,
                                                     0, e.DisplayText.Length, 0.5, false) - 1;                
             
              // A negative count means no prefix fits, so the cell shows only the ellipsis.
              if (idxNumChars >= 0)
              {
                e.DisplayText = e.DisplayText.Substring(0, idxNumChars).TrimEnd(Array.Empty<char>()) + "…";
              }
              else
              {
                e.DisplayText = "…";
              }
            }

            // Draw the text and then the icon
            e.DefaultDraw();
            // Text is drawn first and the icon after, on top of the right edge that was kept free
            // for it.
            DrawIcon(iconBounds, row.Icon, e.Cache);
          }
        }
      }
    }

    /// <summary>
    ///   Drawing the right icons in the Stats grid.
    /// </summary>
    private void DrawIcon(Rectangle p_Bounds, GanttChartWindow.StatsGridRecord.LegendIcon p_Icon, GraphicsCache p_Cache)
    {
      // Each legend icon uses the same skin elements and colors as the chart, so the legend
      // matches what the bars look like; icon types not listed draw nothing.
      switch (p_Icon)
      {
        case GanttChartWindow.StatsGridRecord.LegendIcon.MidPoint:
          float markHeight = p_Bounds.Height*.66f;
          float halfWidth = p_Bounds.Height*.33f;
          float midXCoordinate = (float) p_Bounds.X + (float) (p_Bounds.Width/2);
          int midYCoordinate = p_Bounds.Bottom;
          var myMarkPoints = new PointF[]
                             {
                               new PointF(midXCoordinate, midYCoordinate), new PointF(midXCoordinate - halfWidth, midYCoordinate - markHeight), new PointF(midXCoordinate + halfWidth, midYCoordinate - markHeight)
                             };
          //Draw the triangle
          p_Cache.FillPolygon(myMarkPoints, m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticMarkers));
          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.ProbabilisticTailLeft:
          // Left tail
          {
            // The tail half is the larger half on an odd width in both tail icons: for width 15
            // the left icon gives the tail 8 pixels, and the right icon gives the bar 7 and the
            // tail 8.
            int iMidPoint = ((p_Bounds.Width + 1)/2);
            DrawSkinElement(p_Cache, GanttControlSkins.SkinTaskBaseline, new RectangleF(p_Bounds.X, p_Bounds.Y, iMidPoint, p_Bounds.Height), m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticTails));

            DrawSkinElement(p_Cache, GanttControlSkins.SkinTaskBaseline, new RectangleF(p_Bounds.X + iMidPoint, p_Bounds.Y, p_Bounds.Width - iMidPoint, p_Bounds.Height), m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar));
          }
          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.ProbabilisticTailRight:
          // Right tail
          {
            int iMidPoint = ((p_Bounds.Width)/2);
            DrawSkinElement(p_Cache, GanttControlSkins.SkinTaskBaseline, new RectangleF(p_Bounds.X, p_Bounds.Y, iMidPoint, p_Bounds.Height), m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticBar));

            DrawSkinElement(p_Cache, GanttControlSkins.SkinTaskBaseline, new RectangleF(p_Bounds.X + iMidPoint, p_Bounds.Y, p_Bounds.Width - iMidPoint, p_Bounds.Height), m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticTails));
          }
          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.Task:
          DrawSkinElement(p_Cache, GanttControlSkins.SkinTask, p_Bounds, DXGantt.Appearance.Task.BackColor);
          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.SummaryTask:

          // Only the original chart uses the summary task skin
          if (m_ChartState == GanttChartState.StandardOriginal)
          {
            DrawSkinElement(p_Cache, GanttControlSkins.SkinSummaryTask, p_Bounds, DXGantt.Appearance.SummaryTask.BackColor);
          }
          else
          {
            DrawSkinElement(p_Cache, GanttControlSkins.SkinTask, p_Bounds, DXGantt.Appearance.SummaryTask.BackColor);
          }

          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.Milestone:
          DrawSkinElement(p_Cache, GanttControlSkins.SkinMilestone, p_Bounds, DXGantt.Appearance.Milestone.BackColor);
          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.Baseline:
          DrawSkinElement(p_Cache, GanttControlSkins.SkinTaskBaseline, p_Bounds, DXGantt.Appearance.Task.BaselineColor);
          break;

        case GanttChartWindow.StatsGridRecord.LegendIcon.BaselineMilestone:
          DrawSkinElement(p_Cache, GanttControlSkins.SkinMilestone, p_Bounds, DXGantt.Appearance.Milestone.BaselineColor);
          break;
      }
    }

    /// <summary>
    /// Draws an error message over the gantt chart when the iteration data is invalid.
    /// </summary>
    private void DXGantt_PaintEx(object sender, TreeListPaintEventArgs e)
    {
      // Drawn on every paint while the iteration is invalid, so the message stays over the
      // unmapped chart.
      if (m_IterationIsInvalid)
      {
        Rectangle rect = DetermineErrorRectangle();
        DrawErrorMessage(m_Localizer.Message("InvalidIteration"), e.Cache, rect);
      }
    }

    /// <summary>
    /// Starts from the whole chart's bounds, then takes the left and right from the chart's
    /// horizontal scroll bar and the top and bottom from the vertical one. If a bar is missing, the
    /// null reference throws before its values are assigned, so those sides keep the chart's
    /// bounds.
    /// </summary>
    private Rectangle DetermineErrorRectangle()
    {
      int left = DXGantt.Left;
      int top = DXGantt.Top;
      int right = DXGantt.Right;
      int bottom = DXGantt.Bottom;

      try
      {
        // Use the horizontal scroll bar of the chart for the horizontal extent
        Control sb = DXGantt.Controls.OfType<GanttChartHScrollBar>().FirstOrDefault();
        left = sb.Left;
        right = sb.Right;

        // Use the vertical scroll bar for the vertical extent when it exists
        sb = DXGantt.Controls.OfType<DevExpress.XtraEditors.VScrollBar>().FirstOrDefault();
        top = sb.Top;
        bottom = sb.Bottom;
      }
      catch
      {
        //pass, don't handle
      }

      return new Rectangle(left, top, right - left, bottom - top);
    }

    /// <summary>
    /// Clears the given area and draws the message in a box inside it.
    /// </summary>
    private void DrawErrorMessage(string p_ErrorMessage, GraphicsCache p_Cache, Rectangle p_Rect)
    {
      // The area is cleared to white, then a message box is inset 30 pixels at the top and sides
      // and 100 pixels tall, e.g. a 500 pixel wide area gives a 440 pixel wide box, with the text
      // centered in it.
      p_Cache.FillRectangle(Color.White, p_Rect);
      Rectangle msgBounds = new Rectangle(30 + p_Rect.Left, 30 + p_Rect.Top, p_Rect.Width - 60, 100);
      p_Cache.FillRectangle(SystemBrushes.Info, msgBounds);
      p_Cache.DrawRectangle(msgBounds, Color.Black, 1);
      StringFormat sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center, Trimming = StringTrimming.None };
      Font font = new Font("Tahoma", 13, FontStyle.Regular, GraphicsUnit.Pixel, 0);
      p_Cache.DrawString(p_ErrorMessage, font, Color.Black, msgBounds, sf);
    }

    private void DXGridViewStats_PopupMenuShowing(object sender, DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs e)
    {
      // Both copy items are added to user and row menus, and whether rows are selected is passed
      // as the last argument of each.
      if ((e.MenuType == GridMenuType.User) || (e.MenuType == GridMenuType.Row))
      {
        GridView view = (GridView)sender;

        bool selectedRows = view.SelectedRowsCount > 0;
        DXPopupMenuUtil.AddMenuItem(e.Menu, m_Localizer.MenuItemText(nameof(DXGridViewStats), "CopyAll"), DXGridViewStats_PopupMenu_CopyAll, selectedRows);
        DXPopupMenuUtil.AddMenuItem(e.Menu, m_Localizer.MenuItemText(nameof(DXGridViewStats), "CopySelection"), DXGridViewStats_PopupMenu_CopySelection, selectedRows);
      }
    }

    private void DXGridViewStats_PopupMenu_CopyAll(object sender, EventArgs e)
    {
      // Copies the whole statistics view; the selection item differs only in its last argument.
      DXGridUtil.CopyGridView(ref DXGridViewStats, false, true);
    }

    private void DXGridViewStats_PopupMenu_CopySelection(object sender, EventArgs e)
    {
      DXGridUtil.CopyGridView(ref DXGridViewStats, false, false);
    }

    #endregion

    #region Draw Critical Shape

    /// <summary>
    /// Cover critical tasks with a solid fill or a non-transparent hatching in the critical path color.
    /// </summary>
    private void DrawCriticalShape(CustomDrawTaskEventArgs p_EventArgs, bool p_UseIterationFormat, bool p_IsMilestone, bool p_IsSummaryTask)
    {
      //Get the original fill color. This will be used as the backcolor for the custom fill pattern.
      Color fillColor = p_EventArgs.Appearance.BackColor;

      Galvator.DT.CoreUI.FillPattern fillPattern;
      Color columnarColor;

      // Determine which fill pattern and fill color to use.
      GetCriticalPathPatternAndColor(out fillPattern, out columnarColor, p_UseIterationFormat);

      // Determine if we should use a solid fill
      if (fillPattern == Galvator.DT.CoreUI.FillPattern.SolidFill)
      {
        // A solid fill covers the visible shape in the critical color, as a rectangle for tasks or
        // a diamond path for milestones.
        using (SolidBrush solidBrush = new SolidBrush(columnarColor))
        {
          if (!p_IsMilestone)
          {
            p_EventArgs.Cache.FillRectangle(solidBrush, p_EventArgs.Info.VisibleShapeBounds);
          }
          else
          {
            using (GraphicsPath path = GetTaskMilestonePolygonPath(p_EventArgs))
            {
              p_EventArgs.Cache.FillPath(solidBrush, path);
            }
          }
        }
      }
      else
      {
        HatchStyle critpathHash;

        // Set correct shape hash value
        switch (fillPattern)
        {
          // Horizontal pattern maps to DarkHorizontal; the diagonal pattern and any other value
          // map to WideUpwardDiagonal.
          case Galvator.DT.CoreUI.FillPattern.CrossHatchHorizontal:
            critpathHash = HatchStyle.DarkHorizontal;
            break;

          case Galvator.DT.CoreUI.FillPattern.CrossHatchDiagonal:
            critpathHash = HatchStyle.WideUpwardDiagonal;
            break;

          default:
            critpathHash = HatchStyle.WideUpwardDiagonal;
            break;
        }

        if (!p_IsMilestone)
        {
          DrawCriticalTaskCustomPattern(p_EventArgs.Cache, critpathHash, columnarColor, fillColor, p_EventArgs.Info.VisibleShapeBounds, p_IsSummaryTask);
        }
        else
        {
          DrawCriticalMilestoneCustomPattern(p_EventArgs, critpathHash, columnarColor, fillColor);
        }
      }

      // Marks the item as drawn, though the callers in DXGantt_CustomDrawTask continue with the
      // baseline and text before they set Handled themselves.
      p_EventArgs.Handled = true;
    }

    /// <summary>
    /// The iteration flag selects the iteration pattern and color; otherwise the original ones from
    /// the options are returned.
    /// </summary>
    internal void GetCriticalPathPatternAndColor(out Galvator.DT.CoreUI.FillPattern fillPattern, out Color fillColor, bool p_UseIterationFormat)
    {
      if (!p_UseIterationFormat)
      {
        // Use original settings
        fillPattern = m_GanttOptions.CriticalPathOriginalTasksPattern;
        fillColor = m_GanttOptions.CriticalPathOriginalTasksColor;
      }
      else
      {
        //Use iteration settings
        fillPattern = m_GanttOptions.CriticalPathIterationTasksPattern;
        fillColor = m_GanttOptions.CriticalPathIterationTasksColor;
      }
    }

    /// <summary>
    /// Reports only the options flag, not whether the current state may show critical shapes.
    /// </summary>
    internal bool HasCriticalPath()
    {
      return m_GanttOptions.DisplayCriticalPath;
    }

    /// <summary>
    /// The hatch is painted into an 8 by 8 bitmap and tiled over the shape with a TextureBrush,
    /// giving the same pattern whatever the shape's size.
    /// </summary>
    private void DrawCriticalTaskCustomPattern(DevExpress.Utils.Drawing.GraphicsCache p_Cache, HatchStyle hatchStyle, Color p_FillColor, Color p_BackColor, RectangleF p_TaskRectangle, bool p_IsSummaryTask)
    {
      // Create the brush that will draw a hatch pattern for the task.
      using (HatchBrush hatchBrush = new HatchBrush(hatchStyle, p_FillColor, p_BackColor))
      {
        //Create the texture to use for the whole task
        using (Bitmap textureBitmap = new Bitmap(8, 8))
        {
          using (Graphics bitmapGraphics = Graphics.FromImage(textureBitmap))
          {
            bitmapGraphics.FillRectangle(hatchBrush, 0, 0, 8, 8);
            using (TextureBrush textureBrush = new TextureBrush(textureBitmap))
            {
              var shapeRectangle = p_TaskRectangle;
              //summary tasks are drawn as a narrower bar
              if (p_IsSummaryTask)
              {
                // Summary tasks are a band 30 percent of the shape's height starting 30 percent
                // down, e.g. Y 10 and height 20 give a band at Y 16, 6 high, with start and finish
                // markers drawn on it.
                float multFactor = .30f;
                shapeRectangle = new RectangleF(p_TaskRectangle.X, p_TaskRectangle.Y + (p_TaskRectangle.Height*multFactor), p_TaskRectangle.Width, p_TaskRectangle.Height*multFactor);
              }

              p_Cache.FillRectangle(textureBrush, shapeRectangle);

              //draw the start/finish markers of summary tasks
              if (p_IsSummaryTask)
              {
                DrawSummaryTaskMarkers(p_Cache, shapeRectangle, true);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Same 8 by 8 tiled hatch as for tasks, filled into the milestone's diamond path.
    /// </summary>
    private void DrawCriticalMilestoneCustomPattern(CustomDrawTaskEventArgs e, HatchStyle p_HatchStyle, Color p_FillColor, Color p_BackColor)
    {
      // Create the brush that will draw a hatch pattern for the milestone.
      using (HatchBrush hatchBrush = new HatchBrush(p_HatchStyle, p_FillColor, p_BackColor))
      {
        //Create the texture to use for the whole milestone
        using (Bitmap textureBitmap = new Bitmap(8, 8))
        {
          using (Graphics bitmapGraphics = Graphics.FromImage(textureBitmap))
          {
            bitmapGraphics.FillRectangle(hatchBrush, 0, 0, 8, 8);
            using (TextureBrush textureBrush = new TextureBrush(textureBitmap))
            {
              using (GraphicsPath path = GetTaskMilestonePolygonPath(e))
              {
                e.Cache.FillPath(textureBrush, path);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Builds a diamond as high as the item's visible bounds and 0.66 of that height wide, centered
    /// on the item's start date. Example: height 18 gives points 9 below the top at 5.94 either
    /// side. Callers dispose the returned path.
    /// </summary>
    private GraphicsPath GetTaskMilestonePolygonPath(CustomDrawTaskEventArgs e)
    {
      RectangleF shapeCoordinates = e.Info.VisibleBounds;

      float top = shapeCoordinates.Top;
      float halfHeight = (float) shapeCoordinates.Height*.5f;
      float fullHeight = shapeCoordinates.Height;
      float halfWidth = (float) shapeCoordinates.Height*.33f;
      float midXCoordinate = (float) e.GetPosition(e.Info.StartDate);

      // The diamond shape of the milestone
      GraphicsPath path = new GraphicsPath();

      path.AddPolygon(new PointF[]
                      {
                        new PointF(midXCoordinate, top), new PointF(midXCoordinate - halfWidth, top + halfHeight), new PointF(midXCoordinate, top + fullHeight), new PointF(midXCoordinate + halfWidth, top + halfHeight)
                      });

      return path;
    }

    /// <summary>
    /// Draws summary tasks as the same narrow band used for critical summaries, in the state's
    /// summary color or in translucent white with a gray outline when inactive, then adds the start
    /// and finish markers.
    /// </summary>
    private void DrawSummaryTaskShape(CustomDrawTaskEventArgs p_DrawTaskEventArgs, bool isActive)
    {
      // Calculate the shape bounds
      RectangleF shapeCoordinates = p_DrawTaskEventArgs.Info.VisibleShapeBounds;
      float multFactor = .30f;
      shapeCoordinates = new RectangleF(shapeCoordinates.X, shapeCoordinates.Y + (shapeCoordinates.Height*multFactor), shapeCoordinates.Width, (shapeCoordinates.Height*multFactor));

      // Gray out the colors for inactive tasks
      Color columnarColor = GetSummaryTaskFillColor();
      if (!isActive)
      {
        columnarColor = Color.FromArgb(m_GanttOptions.ColorOpacity, Color.White);
      }

      using (SolidBrush solidBrush = new SolidBrush(columnarColor))
      {
        p_DrawTaskEventArgs.Cache.FillRectangle(solidBrush, shapeCoordinates);

        // Gray out the colors for inactive tasks
        if (!isActive)
        {
          using (Pen grayPen = new Pen(Color.FromArgb(m_GanttOptions.ColorOpacity, Color.LightGray)))
          {
            p_DrawTaskEventArgs.Cache.DrawRectangle(grayPen, shapeCoordinates);
          }
        }

        DrawSummaryTaskMarkers(p_DrawTaskEventArgs.Cache, shapeCoordinates, isActive);
      }
    }

    /// <summary>
    /// Returns the summary color for the current state; Gray is returned only for a state not
    /// listed.
    /// </summary>
    internal Color GetSummaryTaskFillColor()
    {
      Color color = Color.Gray;

      switch (m_ChartState)
      {
        case GanttChartState.StandardOriginal:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskStandardOriginal);
          break;

        case GanttChartState.ProbabilisticOriginal:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal);
          break;

        case GanttChartState.StandardIteration:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskStandardIteration);
          break;

        case GanttChartState.ProbabilisticIteration:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration);
          break;
      }

      return color;
    }

    /// <summary>
    /// Returns the task color for the current state; Gray is returned only for a state not listed.
    /// </summary>
    internal Color GetTaskFillColor()
    {
      Color color = Color.Gray;

      switch (m_ChartState)
      {
        case GanttChartState.StandardOriginal:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskStandardOriginal);
          break;

        case GanttChartState.ProbabilisticOriginal:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticOriginal);
          break;

        case GanttChartState.StandardIteration:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskStandardIteration);
          break;

        case GanttChartState.ProbabilisticIteration:
          color = m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticIteration);
          break;
      }

      return color;
    }

    private void DrawSummaryTaskMarkers(DevExpress.Utils.Drawing.GraphicsCache p_Cache, RectangleF p_TaskRectangle, bool isActive)
    {
      // The marker palette uses the Disabled state for inactive tasks, so their markers look
      // grayed.
      DevExpress.Utils.Design.ISvgPaletteProvider paintPalette = SvgPaletteHelper.GetSvgPalette(LookAndFeel, isActive? DevExpress.Utils.Drawing.ObjectState.Normal : DevExpress.Utils.Drawing.ObjectState.Disabled);

      int top = (int)(p_TaskRectangle.Y + 1);
      int left = (int)p_TaskRectangle.X;
      p_Cache.DrawSvgImage(SVGImages.GetButtonImage(SVGButtonImage.Taskstart), new Point(left, top), paintPalette);

      // The finish marker is placed 16 pixels in from the band's right edge, the same distance as
      // the start marker's right side from its left edge.
      left = (int)(p_TaskRectangle.X + p_TaskRectangle.Width - 16);
      p_Cache.DrawSvgImage(SVGImages.GetButtonImage(SVGButtonImage.Taskcomplete), new Point(left, top), paintPalette);
    }

    #endregion

    #region Chart Information

    /// <summary>
    /// Gives the owner the chart control itself.
    /// </summary>
    internal Control GetGanttChartControl()
    {
      return DXGantt;
    }

    internal GanttChartState GetGanttState()
    {
      return m_ChartState;
    }

    /// <summary>
    /// The task baseline color from the screen appearance, as set by ApplyGraphingPreferences for
    /// the current state.
    /// </summary>
    internal Color GetBaselineColor()
    {
      return DXGantt.Appearance.Task.BaselineColor;
    }

    internal Color GetTailsColor()
    {
      return m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticTails);
    }

    internal Color GetMarkersColor()
    {
      return m_GanttOptions.GetColor(AutomaticGraphColor.GanttTaskProbabilisticMarkers);
    }

    /// <summary>
    /// Valid only after SetDataSource has run for the current state; before that it holds the
    /// default DateTime.
    /// </summary>
    internal DateTime TasksMinDate
    {
      get { return m_MinStartDate; }
    }

    internal DateTime TasksMaxDate
    {
      get { return m_MaxFinishDate; }
    }

    #endregion
  }
}
