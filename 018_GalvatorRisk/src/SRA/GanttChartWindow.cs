/*
 * Hosts a Gantt chart control in a window and wires its toolbar to events that an outside owner
 * handles. The toolbar holds a simulation picker, settings and export menus, standard and
 * probabilistic mode buttons, a timescale combo and a warning icon. The owner pushes data in
 * through SetDataSource and refreshes captions and button states through UpdateWindow, while user
 * actions go back out as events such as ChangeChartMode, ChangeSimulationIndex and
 * FocusedTaskChanged. A shared m_PreventEvents flag stops the window's own control updates from
 * echoing back out as user events. Data pushed while the window is minimized is kept in pending
 * fields and applied on the next non-minimized resize. When the chart asks for its statistics
 * grid, the window gets a task's figures through GetTaskStatistics and builds grouped rows,
 * keeping focus, scroll position and collapsed groups across rebuilds.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGantt;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using DTReporting = Galvator.DT.Reporting;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.Risk.Schedule;
using Galvator.Risk.SRA.Controls;
using Galvator.Risk.SRA.Properties;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// The window's own state is the displayed chart state, the simulation index, the critical-path
    /// flag, the saved dimensions and one deferred data-source change. Chart drawing, focus and the
    /// time ruler are delegated to the Gantt user control.
    /// </summary>
    internal class GanttChartWindow : GalvatorWindow, IGanttChartWindow
    {
        /// <summary>
        /// Re-entrancy guard that is true while the window changes its own controls or raises an
        /// event. While it is set, the CheckedChanged and focus handlers return early instead of
        /// raising ChangeChartMode or FocusedTaskChanged again.
        /// </summary>
        private bool m_PreventEvents;

        /// <summary>
        /// The risk context of the window (the base class holds it as its product context).
        /// </summary>
        internal new RiskContext Context { get; private set; }
        /// <summary>
        /// Backing field for ProbabilisticModeEnabled; the setter also enables or disables the
        /// probabilistic mode button.
        /// </summary>
        private bool m_ProbabilisticModeEnabled;
        /// <summary>
        /// Chart state from the last SetDataSource call; it picks the caption key in UpdateWindow,
        /// the checked mode button and the help topic.
        /// </summary>
        private GanttChartState m_ChartState;
        /// <summary>
        /// Backing field for SimulationSelectionEnabled. UpdateWindow also writes the simulation
        /// button's Enabled directly from the chart state, so whichever of the two ran last decides
        /// the button.
        /// </summary>
        private bool m_SimulationSelectionEnabled;
        /// <summary>
        /// Index of the simulation shown in probabilistic states, or -1 in standard states. It
        /// ticks the matching simulation menu item and adds the simulation name to the caption. The
        /// parameterless constructor leaves it at 0.
        /// </summary>
        private int m_DisplayedSimulationIndex;
        /// <summary>
        /// Copy of the critical-path flag from the last UpdateWindow call. It decides whether
        /// critical-path rows appear in the statistics grid, and it is passed to UpdateControl
        /// again before the export menu opens.
        /// </summary>
        private bool m_DisplayCriticalPathInfo;

        /// <summary>
        /// Set when SetDataSource arrives while the window is minimized; the fields below hold that
        /// call's arguments until a resize to a non-minimized state applies them. Each deferred
        /// call overwrites the fields, so only the latest one is kept.
        /// </summary>
        private bool m_PendingDataSourceChange;
        private List<IGanttTask> m_PendingDataSourceChangeTasks;
        private DataTable m_PendingDataSourceChangeDependencySource;
        private GanttChartState m_PendingDataSourceChangeChartState;
        private GanttChartMode m_PendingDataSourceChangeChartMode;
        private bool m_PendingDataSourceChangePreserveScrolling;
        private bool m_PendingDataSourceChangeInvalidIteration;
        private bool m_PendingDataSourceChangeInvalidSimulation;
        private bool m_PendingCalculateCriticalPath;

        /// <summary>
        /// Chart layout dimensions keyed by type. The chart reads them through SettingDimension and
        /// writes them through SaveDimension. The field is readonly, so the SavedDimensions setter
        /// always merges into this one instance.
        /// </summary>
        private readonly Dictionary<GanttChartDimensionType, int> m_SavedDimensions;

        /// <summary>
        /// Raised with the task id when focus moves in the chart; it is not raised while
        /// m_PreventEvents is set.
        /// </summary>
        public event EventHandler<int> FocusedTaskChanged;
        /// <summary>
        /// The window does not switch mode itself. The button Checked states are set back from
        /// m_ChartState in UpdateWindow.
        /// </summary>
        public event EventHandler<GanttChartMode> ChangeChartMode;
        /// <summary>
        /// Raised with the zero-based index stored in the clicked simulation menu item's Tag.
        /// </summary>
        public event EventHandler<int> ChangeSimulationIndex;
        /// <summary>
        /// After raising it, the window reads Statistics, the chart state, the summary and
        /// invalid-data flags and the chart options from the args. A null Statistics leaves the
        /// grid as it was.
        /// </summary>
        public event EventHandler<GetTaskStatisticsEventArgs> GetTaskStatistics;
        /// <summary>
        /// Raised from the Graph Options settings menu item and also from the chart's own
        /// DisplayChartOptionsDialog event.
        /// </summary>
        public event EventHandler DisplayGanttChartOptions;
        /// <summary>
        /// Raised from the export menu with PDF or Print as destination and this window's chart
        /// control as the control to render.
        /// </summary>
        public event EventHandler<GanttChartExportEventArgs> DisplayExportGanttChart;

        public bool ProbabilisticModeEnabled
        {
            get
            {
                return m_ProbabilisticModeEnabled;
            }
            set
            {
                m_ProbabilisticModeEnabled = value;
                DXCheckButtonProbabilisticGantt.Enabled = value;
            }
        }
        public bool SimulationSelectionEnabled
        {
            get
            {
                return m_SimulationSelectionEnabled;
            }
            set
            {
                m_SimulationSelectionEnabled = value;
                DXDropDownButtonSimulation.Enabled = value;
            }
        }
        /// <summary>
        /// Tooltip text for the warning icon, readable only inside the window. A new value takes
        /// effect on the next UpdateWarningIcon or UpdateWindow call, not when it is set.
        /// </summary>
        public string WarningMessage { private get; set; }


        /// <summary>
        /// Reads and writes the combo's EditValue cast to the enum, so it relies on one of the five
        /// items added in the constructor being selected. Setting it can raise
        /// SelectedIndexChanged, which pushes the unit to the chart.
        /// </summary>
        public GanttTimescaleUnit TimescaleUnit
        {
            get
            {
                return (GanttTimescaleUnit)DXComboTimescaleUnit.EditValue;
            }
            set
            {
                DXComboTimescaleUnit.EditValue = value;
            }
        }
        /// <summary>
        /// The getter returns the live dictionary. The setter merges entries, overwriting keys that
        /// exist and keeping the rest, so assigning an empty dictionary clears nothing.
        /// </summary>
        public Dictionary<GanttChartDimensionType, int> SavedDimensions
        {
            get
            {
                return m_SavedDimensions;
            }
            set
            {
                foreach (KeyValuePair<GanttChartDimensionType, int> dim in value)
                {
                    m_SavedDimensions[dim.Key] = dim.Value;
                }
            }
        }
        /// <summary>
        /// Only builds the controls and the dimension dictionary; Context stays null, so members
        /// that read Context cannot be used on an instance created this way.
        /// </summary>
        public GanttChartWindow()
        {
            InitializeComponent();
            m_SavedDimensions = new Dictionary<GanttChartDimensionType, int>();
        }
        /// <summary>
        /// Events stay suppressed for the whole setup so control initialisation raises no window
        /// events.
        /// </summary>
        public GanttChartWindow(RiskContext p_Context, GanttOptions p_GanttChartOptions)
            : base(p_Context)
        {
            InitializeComponent();
            
            Context = p_Context;
            m_PreventEvents = true;
            m_DisplayedSimulationIndex = -1;
            m_SavedDimensions = new Dictionary<GanttChartDimensionType, int>();

            // The chart must be initialised with the context and options before its
            // GanttTimeRulerUnit is read at the end of the constructor.
            SRAGanttChartMain.InitializeControl(p_Context, p_GanttChartOptions);

            InitializeDropDownButton(DXDropDownButtonSimulation, SVGButtonImage.THIregression, Localizer.ControlToolTip(DXDropDownButtonSimulation));
            InitializeDropDownButton(DXDropDownButtonExport, SVGButtonImage.Print, Localizer.ControlToolTip(DXDropDownButtonExport));
            InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings);
            InitializeCheckButton(DXCheckButtonStandardGantt, SVGButtonImage.THIGanttStandard, Localizer.ControlToolTip(DXCheckButtonStandardGantt));
            InitializeCheckButton(DXCheckButtonProbabilisticGantt, SVGButtonImage.THIGanttProbalistic, Localizer.ControlToolTip(DXCheckButtonProbabilisticGantt));

            Localizer.SetControlText(DXLabelTimescaleUnit);
            Localizer.SetControlTooltip(DXComboTimescaleUnit);

            // Each item pairs a localised label with its enum value, and the combo lists them in
            // this order, Hour to Quarter.
            DXComboTimescaleUnit.Properties.Items.Add(new ImageComboBoxItem(Localizer.ComboBoxItem(DXComboTimescaleUnit, "Hour"), GanttTimescaleUnit.Hour));
            DXComboTimescaleUnit.Properties.Items.Add(new ImageComboBoxItem(Localizer.ComboBoxItem(DXComboTimescaleUnit, "Day"), GanttTimescaleUnit.Day));
            DXComboTimescaleUnit.Properties.Items.Add(new ImageComboBoxItem(Localizer.ComboBoxItem(DXComboTimescaleUnit, "Week"), GanttTimescaleUnit.Week));
            DXComboTimescaleUnit.Properties.Items.Add(new ImageComboBoxItem(Localizer.ComboBoxItem(DXComboTimescaleUnit, "Month"), GanttTimescaleUnit.Month));
            DXComboTimescaleUnit.Properties.Items.Add(new ImageComboBoxItem(Localizer.ComboBoxItem(DXComboTimescaleUnit, "Quarter"), GanttTimescaleUnit.Quarter));
            // The combo starts on the chart's own timescale.
            DXComboTimescaleUnit.EditValue = SRAGanttChartMain.GanttTimeRulerUnit;

            m_PreventEvents = false;
        }
        /// <summary>
        /// Sets the window caption from the chart state, project name and simulation name, syncs
        /// the mode buttons to m_ChartState, refreshes the warning icon and redraws the chart. It
        /// reads the state that SetDataSource stored, so call it after that method. Events are
        /// suppressed meanwhile so setting Checked here does not raise ChangeChartMode.
        /// </summary>
        public void UpdateWindow(string projectName, bool p_CriticalPathCalculationEnabled)
        {
            // The previous guard value is saved and restored in finally rather than reset to
            // false, so a call nested inside another guarded call keeps the guard on.
            bool b_PreventEvents = m_PreventEvents;
            m_PreventEvents = true;

            m_DisplayCriticalPathInfo = p_CriticalPathCalculationEnabled;
            
            try
            {
                if (String.IsNullOrWhiteSpace(projectName))
                {
                    // Caption keys are the chart state name plus a suffix. For example,
                    // ProbabilisticOriginal with a displayed simulation and more than one
                    // simulation gives ProbabilisticOriginalSimulation, with the simulation name
                    // as argument. With one simulation or index -1 the plain state name is used. A
                    // project name adds _ProjectName to either form.
                    if (m_DisplayedSimulationIndex >= 0 && Context.SimulationResults.NumSimulations > 1)
                    {
                        Localizer.SetWindowCaption(m_ChartState + "Simulation", Context.SimulationResults.get_SimulationName(m_DisplayedSimulationIndex));
                    }
                    else
                    {
                        Localizer.SetWindowCaption(m_ChartState.ToString());
                    }
                }
                else
                {
                    if (m_DisplayedSimulationIndex >= 0 && Context.SimulationResults.NumSimulations > 1)
                    {
                        Localizer.SetWindowCaption(m_ChartState + "Simulation_ProjectName", Context.SimulationResults.get_SimulationName(m_DisplayedSimulationIndex), projectName);
                    }
                    else
                    {
                        Localizer.SetWindowCaption(m_ChartState + "_ProjectName", projectName);
                    }
                    
                }
                // Standard states check the standard button and disable simulation choice.
                // Probabilistic states enable it only when more than one simulation has completed,
                // so 1 completed gives a disabled button. Any state not listed leaves the buttons
                // as they are.
                switch (m_ChartState)
                {
                    case GanttChartState.StandardOriginal:
                    case GanttChartState.StandardIteration:
                        DXCheckButtonStandardGantt.Checked = true;
                        DXCheckButtonProbabilisticGantt.Checked = false;
                        DXDropDownButtonSimulation.Enabled = false;
                        break;
                    case GanttChartState.ProbabilisticOriginal:
                    case GanttChartState.ProbabilisticIteration:
                        DXCheckButtonStandardGantt.Checked = false;
                        DXCheckButtonProbabilisticGantt.Checked = true;
                        DXDropDownButtonSimulation.Enabled = Context.SimulationResults.NumCompletedSimulations > 1;
                        break;
                }

                UpdateWarningIcon();

                // The chart is updated last, after the caption and buttons, with the same
                // critical-path flag stored above.
                SRAGanttChartMain.UpdateControl(p_CriticalPathCalculationEnabled);
            }
            finally
            {
                m_PreventEvents = b_PreventEvents;
            }
        }
        /// <summary>
        /// Hides the icon when WarningMessage is null, empty or whitespace. Otherwise it places the
        /// info icon beside the label with the message as tooltip and shows the label.
        /// </summary>
        public void UpdateWarningIcon()
        {
            if (String.IsNullOrWhiteSpace(WarningMessage))
            {
                DXLabelWarningIcon.Visible = false;
            }
            else
            {
                PalToolTipControlInfo warningTooltip = new PalToolTipControlInfo() { Text = WarningMessage }; 
                InsertIconNextToControl(DXLabelWarningIcon, SVGButtonImage.Info, warningTooltip);
                DXLabelWarningIcon.Visible = true;
            }
        }
        /// <summary>
        /// Maps the chart state to a chart mode, then applies the data at once or, while minimized,
        /// stores it for the resize handler. m_ChartState and the displayed simulation index are
        /// updated in both cases, so the caption and help follow the new state even before a
        /// deferred change is drawn.
        /// </summary>
        public void SetDataSource(List<IGanttTask> p_Tasks, DataTable p_DependencySource, GanttChartState p_ChartState, bool p_PreserveScrolling, int p_SimIndex, bool p_InvalidIteration, bool p_InvalidSimulation, bool p_CalculateCriticalPath)
        {
            bool b_PreventEvents = m_PreventEvents;
            m_PreventEvents = true;

            try
            {
                GanttChartMode chartMode;
                // Only the two probabilistic states give Probabilistic; every other state value
                // falls to Standard.
                switch (p_ChartState)
                {
                    case GanttChartState.ProbabilisticOriginal:
                    case GanttChartState.ProbabilisticIteration:
                        chartMode = GanttChartMode.Probabilistic;
                        break;
                    default:
                        chartMode = GanttChartMode.Standard;
                        break;
                }

                if (WindowState == FormWindowState.Minimized)
                {
                    SetPendingDataSourceChange(p_Tasks, p_DependencySource, p_ChartState, chartMode, p_PreserveScrolling, p_InvalidIteration, p_InvalidSimulation, p_CalculateCriticalPath);
                }
                else
                {
                    SetGanttControlDataSource(p_Tasks, p_DependencySource, p_ChartState, chartMode, p_PreserveScrolling, p_InvalidIteration, p_InvalidSimulation, p_CalculateCriticalPath);
                }

                m_ChartState = p_ChartState;
                // p_SimIndex is kept only for probabilistic states. Standard states reset the
                // index to -1, which drops the simulation name from the caption and leaves no
                // simulation menu item ticked.
                switch (p_ChartState)
                {
                    case GanttChartState.StandardOriginal:
                    case GanttChartState.StandardIteration:
                        m_DisplayedSimulationIndex = -1;
                        break;
                    case GanttChartState.ProbabilisticOriginal:
                    case GanttChartState.ProbabilisticIteration:
                        m_DisplayedSimulationIndex = p_SimIndex;
                        break;
                }
            }
            finally
            {
                m_PreventEvents = b_PreventEvents;
            }
        }

        /// <summary>
        /// Captures the scroll position when asked, then replaces the data and restores scrolling
        /// inside one BeginUpdate/EndUpdate pair. EndUpdate runs even if SetDataSource throws.
        /// </summary>
        private void SetGanttControlDataSource(List<IGanttTask> p_Tasks, DataTable p_DependencySource, GanttChartState p_ChartState, GanttChartMode p_ChartMode, bool p_PreserveScrolling, bool p_InvalidIteration, bool p_InvalidSimulation, bool p_CalculateCriticalPath)
        {
            GanttChartScrollingInfo scrollingInfo = p_PreserveScrolling ? SRAGanttChartMain.GetScrollingInfo() : null;
            SRAGanttChartMain.BeginUpdate();
            try
            {
                SRAGanttChartMain.SetDataSource(p_Tasks, p_DependencySource, p_ChartState, p_ChartMode, p_InvalidIteration, p_InvalidSimulation, p_CalculateCriticalPath);
                // scrollingInfo is null when p_PreserveScrolling is false, and then no restore is
                // done.
                scrollingInfo?.RestoreScrolling(true);
            }
            finally
            {
                SRAGanttChartMain.EndUpdate();
            }
        }
        /// <summary>
        /// Stores every argument and sets the pending flag last; nothing is drawn here.
        /// </summary>
        private void SetPendingDataSourceChange(List<IGanttTask> p_Tasks, DataTable p_DependencySource, GanttChartState p_ChartState, GanttChartMode p_ChartMode, bool p_PreserveScrolling, bool p_InvalidIteration, bool p_InvalidSimulation, bool p_CalculateCriticalPath)
        {
            m_PendingDataSourceChangeTasks = p_Tasks;
            m_PendingDataSourceChangeDependencySource = p_DependencySource;
            m_PendingDataSourceChangeChartState = p_ChartState;
            m_PendingDataSourceChangeChartMode = p_ChartMode;
            m_PendingDataSourceChangePreserveScrolling = p_PreserveScrolling;
            m_PendingDataSourceChangeInvalidIteration = p_InvalidIteration;
            m_PendingDataSourceChangeInvalidSimulation = p_InvalidSimulation;
            m_PendingCalculateCriticalPath = p_CalculateCriticalPath;
            m_PendingDataSourceChange = true;
        }

        /// <summary>
        /// Applies the deferred data source on the first resize event whose window state is not
        /// minimized, such as a restore or maximize. It then clears the flag so later resizes do
        /// nothing.
        /// </summary>
        private void GanttChartWindow_Resize(object sender, EventArgs e)
        {
            if (WindowState != FormWindowState.Minimized)
            {
                if (m_PendingDataSourceChange)
                {
                    SetGanttControlDataSource(m_PendingDataSourceChangeTasks, m_PendingDataSourceChangeDependencySource, m_PendingDataSourceChangeChartState, m_PendingDataSourceChangeChartMode, m_PendingDataSourceChangePreserveScrolling, m_PendingDataSourceChangeInvalidIteration, m_PendingDataSourceChangeInvalidSimulation, m_PendingCalculateCriticalPath);
                    m_PendingDataSourceChange = false;
                }
            }
        }
        /// <summary>
        /// Leaves the chart's own value in place when no dimension of this type has been saved yet.
        /// </summary>
        private void SRAGanttChartMain_SettingDimension(object sender, SettingDimensionEventArgs e)
        {
            if (m_SavedDimensions.TryGetValue(e.DimensionType, out int savedValue))
            {
                e.DimensionValue = savedValue;
            }
        }
        /// <summary>
        /// Overwrites any earlier value saved for the same dimension type.
        /// </summary>
        private void SRAGanttChartMain_SaveDimension(object sender, SettingDimensionEventArgs e)
        {
            m_SavedDimensions[e.DimensionType] = e.DimensionValue;
        }

        /// <summary>
        /// The menu is rebuilt every time it opens, so the Find item's check mark matches the
        /// current state of the find panel.
        /// </summary>
        private void DXDropDownButtonSettings_ShowDropDownControl(object sender, ShowDropDownControlEventArgs e)
        {
            DXPopupMenu menu = (DXPopupMenu)((DropDownButton)sender).DropDownControl;
            ApplySettingsOptionsToMenu(menu);
        }

        /// <summary>
        /// Clear removes the items left from the previous opening. The new order is Graph Options,
        /// then whatever node items the chart adds, then the Find toggle.
        /// </summary>
        private void ApplySettingsOptionsToMenu(DXPopupMenu p_Menu)
        {
            p_Menu.Items.Clear();
            p_Menu.AddMenuItem(Localizer.MenuItemText(DXDropDownButtonSettings, "GraphOptions"), SettingsMenu_GraphOptions);
            SRAGanttChartMain.ConstructNodeMenu(p_Menu);
            p_Menu.AddCheckMenuItem(Localizer.MenuItemText(DXDropDownButtonSettings, "Find"), SettingsMenu_Find, SRAGanttChartMain.FindPanelVisible);
        }

        private void SettingsMenu_GraphOptions(object sender, EventArgs e)
        {
            DisplayGanttChartOptions?.Invoke(this, new EventArgs());
        }
        private void SettingsMenu_Find(object sender, EventArgs e)
        {
            // Toggles rather than sets, so each click flips the find panel whatever the menu check
            // showed.
            SRAGanttChartMain.FindPanelVisible = !SRAGanttChartMain.FindPanelVisible;
        }

        /// <summary>
        /// Same effect as the Graph Options settings menu item, so the options can be opened from
        /// the chart or from the toolbar.
        /// </summary>
        private void sraGanttUserControl_DisplayChartOptionsDialog(object sender, EventArgs e)
        {
            DisplayGanttChartOptions?.Invoke(this, new EventArgs());
        }
        /// <summary>
        /// Ignored while m_PreventEvents is set, for example during SetDataSource and UpdateWindow.
        /// Otherwise it raises the event with the guard on, so a handler that moves focus back into
        /// the chart does not cause a second event.
        /// </summary>
        private void SRAGanttChartMain_FocusedTaskChanged(object sender, int p_TaskId)
        {
            if (m_PreventEvents)
            {
                return;
            }

            m_PreventEvents = true;
            try
            {
                FocusedTaskChanged?.Invoke(this, p_TaskId);
            }
            finally
            {
                m_PreventEvents = false;
            }
        }
        /// <summary>
        /// Moves chart focus without touching m_PreventEvents. If the chart raises
        /// FocusedTaskChanged for this, the event is forwarded unless the guard is already set.
        /// </summary>
        public void SetFocusedTask(int p_TaskId)
        {
            SRAGanttChartMain.SetFocusedTask(p_TaskId);
        }

        /// <summary>
        /// Rebuilds the simulation menu on each opening from the names the simulation results
        /// return, and a null result leaves the menu empty. Each item's Tag holds its zero-based
        /// index, and the item matching m_DisplayedSimulationIndex is ticked. In standard states
        /// the index is -1, so no item is ticked.
        /// </summary>
        private void DXDropDownButtonSimulation_ShowDropDownControl(object sender, ShowDropDownControlEventArgs e)
        {
            DXPopupMenu menu = (DXPopupMenu)DXDropDownButtonSimulation.DropDownControl;
            menu.Items.Clear();

            string[] simNames = Context.SimulationResults.get_SimulationNames(1000);
            if (simNames == null)
            {
                return;
            }
            for (int i = 0; i < simNames.Length; i++)
            {
                menu.Items.Add(new DXMenuCheckItem(simNames[i], m_DisplayedSimulationIndex == i, null, SimulationMenu_CheckedChanged) { Tag = i });
            }
        }
        private void SimulationMenu_CheckedChanged(object sender, EventArgs e)
        {
            // The Tag set when the menu was built is the index passed on; the item's new checked
            // state is not read.
            int simulationIndex = (int)((DXMenuCheckItem)sender).Tag;
            ChangeSimulationIndex?.Invoke(this, simulationIndex);
        }

        /// <summary>
        /// CheckedChanged fires whether the button becomes checked or unchecked, and both cases
        /// call ChartModeButtonClicked with this button's mode.
        /// </summary>
        private void DXCheckButtonStandardGantt_CheckedChanged(object sender, EventArgs e)
        {
            ChartModeButtonClicked(GanttChartMode.Standard);
        }
        private void DXCheckButtonProbabilisticGantt_CheckedChanged(object sender, EventArgs e)
        {
            ChartModeButtonClicked(GanttChartMode.Probabilistic);
        }
        /// <summary>
        /// Raises ChangeChartMode under the guard, so changes the owner makes back to the buttons
        /// during the event, such as through UpdateWindow, do not raise it again.
        /// </summary>
        private void ChartModeButtonClicked(GanttChartMode p_ChartMode)
        {
            if (m_PreventEvents)
            {
                return;
            }

            m_PreventEvents = true;
            try
            {
                ChangeChartMode?.Invoke(this, p_ChartMode);

                // HACK: for interacting with time ruler: remove focus by setting active control: multiple resize events occur on scrollbar's visibility change
                ActiveControl = null;
            }
            finally
            {
                m_PreventEvents = false;
            }
        }
        /// <summary>
        /// Picks the standard or probabilistic help topic from m_ChartState; any other state falls
        /// back to the base window's help.
        /// </summary>
        protected override void OnHelpClick(object sender, EventArgs e)
        {
            switch (m_ChartState)
            {
                case GanttChartState.StandardOriginal:
                case GanttChartState.StandardIteration:
                    Context.DisplayHelp(HelpContext.SRA_StandardGanttWindow);
                    break;
                case GanttChartState.ProbabilisticOriginal:
                case GanttChartState.ProbabilisticIteration:
                    Context.DisplayHelp(HelpContext.SRA_ProbabilisticGanttWindow);
                    break;
                default:
                    base.OnHelpClick(sender, e);
                    break;
            }
        }
        /// <summary>
        /// Rebuilds the statistics grid for the task in e.TaskId. It first records the top row, the
        /// focused row and the collapsed group rows, then asks the owner for statistics. It fills a
        /// new list of grouped records, binds it and restores those view settings. Standard states
        /// show original values, plus iteration values in iteration states; probabilistic states
        /// add distribution figures. A null TaskId or null statistics leaves the old rows in place.
        /// </summary>
        private void SRAGanttChartMain_PopulateStatGridEvent(object sender, PopulateStatGridEventArgs e)
        {
            string rowHeader(string p_Id)
            {
                return Localizer.GridRowHeader(e.DXGridViewStats.GridControl, p_Id);
            }
            string flagYesNo(bool p_Value)
            {
                return Localizer.MiscText("FlagYesNo_" + (p_Value ? "Y" : "N"));
            }

            // BeginUpdate and EndUpdate sit in try/finally so all row changes redraw once,
            // including on the early return when statistics are null.
            e.DXGridViewStats.BeginUpdate();
            try
            {
                int oldTopRowIndex = e.DXGridViewStats.TopRowIndex;

                int oldHandle = e.DXGridViewStats.FocusedRowHandle;
                StatsGridRecord oldFocusedRecord = e.DXGridViewStats.FocusedRowObject as StatsGridRecord;

                List<StatsGridRecord.StatsGridGroup> expandedGroups = new List<StatsGridRecord.StatsGridGroup>();
                // Negative row handles are group rows in this grid, so counting down from -1 while
                // the handle is valid walks the group rows. Groups whose row is not expanded are
                // collected in expandedGroups and collapsed again after the rebuild.
                for (int handle = -1; e.DXGridViewStats.IsValidRowHandle(handle); --handle)
                {
                    if (!e.DXGridViewStats.GetRowExpanded(handle))
                    {
                        if (e.DXGridViewStats.GetRow(handle) is StatsGridRecord record)
                        {
                            expandedGroups.Add(record.GetGroup());
                        }
                    }
                }

                // With no task id nothing below runs, and the grid keeps its previous content.
                if (e.TaskId != null)
                {
                    GetTaskStatisticsEventArgs statisticsArgs = new GetTaskStatisticsEventArgs((int)e.TaskId);
                    GetTaskStatistics?.Invoke(this, statisticsArgs);

                    TaskStatistics statistics = statisticsArgs.Statistics;
                    // No statistics, for example when no handler is attached, leaves the grid as
                    // it was; EndUpdate still runs through finally.
                    if (statistics == null)
                    {
                        return;
                    }
                    // Columns are added only on the first population. A hidden Group column groups
                    // the rows, Key and Value are shown, and Icon stays hidden.
                    if (e.DXGridViewStats.Columns.Count == 0)
                    {
                        // {1} shows only the group value's display text, which GroupValue.ToString
                        // supplies as the localised section header.
                        e.DXGridViewStats.GroupFormat = "{1}";
                        GridColumn groupColumn = e.DXGridViewStats.AddUnboundGridColumn("Group");
                        e.DXGridViewStats.AddUnboundGridColumn("Key", width: 110);
                        e.DXGridViewStats.AddUnboundGridColumn("Value");
                        e.DXGridViewStats.AddUnboundGridColumn("Icon").Visible = false;

                        groupColumn.Visible = false;
                        // Sorting by value uses GroupValue.CompareTo, which orders groups by their
                        // enum numbers: TaskInfo, CriticalPath, StartDate, FinishDate, Duration.
                        groupColumn.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value;
                        groupColumn.Group();
                    }
                    // Iteration charts show iteration dates beside the original ones; the legend
                    // icons tie each date row to a bar in the chart.
                    bool iterationGantt = (statisticsArgs.GanttChartState == GanttChartState.StandardIteration || statisticsArgs.GanttChartState == GanttChartState.ProbabilisticIteration);
                    StatsGridRecord.LegendIcon originalLegendIcon = StatsGridRecord.LegendIcon.None;
                    StatsGridRecord.LegendIcon iterationLegendIcon = StatsGridRecord.LegendIcon.None;

                    // A summary task gets SummaryTask, a milestone or a task whose start equals
                    // its finish gets Milestone, and any other task gets Task. In iteration charts
                    // that icon goes on the iteration dates. In the standard iteration chart the
                    // original dates get Baseline or BaselineMilestone by the same
                    // start-equals-finish rule. In the probabilistic iteration chart the original
                    // dates get no icon.
                    if (iterationGantt)
                    {
                        if (statisticsArgs.IsSummary)
                        {
                            iterationLegendIcon = StatsGridRecord.LegendIcon.SummaryTask;
                        }
                        else if (statistics.IsMilestone || statistics.StartDateIteration == statistics.FinishDateIteration)
                        {
                            iterationLegendIcon = StatsGridRecord.LegendIcon.Milestone;
                        }
                        else
                        {
                            iterationLegendIcon = StatsGridRecord.LegendIcon.Task;
                        }
                        if (statisticsArgs.GanttChartState == GanttChartState.StandardIteration)
                        {
                            if (statistics.IsMilestone || statistics.StartDateOriginal == statistics.FinishDateOriginal)
                            {
                                originalLegendIcon = StatsGridRecord.LegendIcon.BaselineMilestone;
                            }
                            else
                            {
                                originalLegendIcon = StatsGridRecord.LegendIcon.Baseline;
                            }
                        }
                    }
                    else
                    {
                        if (statisticsArgs.IsSummary)
                        {
                            originalLegendIcon = StatsGridRecord.LegendIcon.SummaryTask;
                        }
                        else if (statistics.IsMilestone || statistics.StartDateOriginal == statistics.FinishDateOriginal)
                        {
                            originalLegendIcon = StatsGridRecord.LegendIcon.Milestone;
                        }
                        else
                        {
                            originalLegendIcon = StatsGridRecord.LegendIcon.Task;
                        }
                    }

                    string pred = statistics.PredecessorDisplay;
                    BindingList<StatsGridRecord> sourceList = new BindingList<StatsGridRecord>();

                    // The local helpers below read currentGroup when they run, so each row lands
                    // in the group set most recently; set currentGroup before each block of
                    // inserts.
                    StatsGridRecord.StatsGridGroup currentGroup = StatsGridRecord.StatsGridGroup.TaskInfo;
                    string currentGroupDisplayableString()
                    {
                        return Localizer.GridSectionHeader(e.DXGridViewStats.GridControl, currentGroup.ToString());
                    }
                    void insertRowWithIcon(string p_Key, string p_Value, StatsGridRecord.LegendIcon p_Icon)
                    {
                        sourceList.Add(new StatsGridRecord(currentGroup, currentGroupDisplayableString(), p_Key, p_Value, p_Icon));
                    }
                    void insertRow(string p_Key, string p_Value)
                    {
                        sourceList.Add(new StatsGridRecord(currentGroup, currentGroupDisplayableString(), p_Key, p_Value));
                    }
                    // Dates go to the formatter as OLE Automation numbers together with the given
                    // range; p_Error replaces the value with the common Error text.
                    void insertDateRowWithIcon(string p_Key, DateTime p_Value, double p_DistributedRange, bool p_Error, StatsGridRecord.LegendIcon p_Icon)
                    {
                        insertRowWithIcon(p_Key, (p_Error ? Context.CommonString(CommonString.Error) : FormatUtil.FormatDistributedValue(p_Value.ToOADate(), p_DistributedRange, true, Context.Language)), p_Icon);
                    }
                    void insertDateRow(string p_Key, DateTime p_Value, double p_DistributedRange, bool p_Error)
                    {
                        insertDateRowWithIcon(p_Key, p_Value, p_DistributedRange, p_Error, StatsGridRecord.LegendIcon.None);
                    }
                    // A NaN value shows Error just as p_Error does; otherwise the unit text is
                    // appended after a space.
                    void insertNumericRow(string p_Key, double p_Value, string p_Unit, double p_DistributedRange, bool p_Error)
                    {
                        insertRow(p_Key, (p_Error || double.IsNaN(p_Value) ? Context.CommonString(CommonString.Error) : FormatUtil.FormatDistributedValue(p_Value, p_DistributedRange, false, Context.Language) + " " + p_Unit));
                    }
                    // Puts the formatted value into the NumberFormat_Days text; it is used for the
                    // standard deviations of dates.
                    void insertNumDaysRow(string p_Key, double p_Value, double p_DistributedRange, bool p_Error)
                    {
                        insertRow(p_Key, (p_Error || double.IsNaN(p_Value) ? Context.CommonString(CommonString.Error) : Localizer.MiscText("NumberFormat_Days", FormatUtil.FormatDistributedValue(p_Value, p_DistributedRange, false, Context.Language))));
                    }
                    // Values are fractions passed to the formatter with the Percentage category. A
                    // negative value gives a null cell value instead of text, and NaN or p_Error
                    // gives Error.
                    void insertPercentageRow(string p_Key, double p_Value, bool p_Error)
                    {
                        insertRow(p_Key, (p_Error || double.IsNaN(p_Value) ? Context.CommonString(CommonString.Error) : p_Value >= 0 ? FormatUtil.FormatDistributedValue(p_Value, 1.0, NumberFormatCategory.Percentage, Context.Language, true) : null));
                    }

                    // In the standard branch the formatting range is the absolute original
                    // duration, so a duration of -3 or 3 both give 3. Telemetry records that
                    // standard statistics were shown.
                    if (statisticsArgs.GanttChartState == GanttChartState.StandardOriginal || statisticsArgs.GanttChartState == GanttChartState.StandardIteration)
                    {
                        double originalRange = Math.Abs(statistics.DurationOriginal);

                        Context.Telemetry.RecordEvent_SRA_Standard_Gantt_Display_Statistics();

                        currentGroup = StatsGridRecord.StatsGridGroup.TaskInfo;
                        insertRow(rowHeader("Task"), statistics.Name);
                        insertRow(rowHeader("Predecessor"), pred);
                        insertRow(rowHeader("Milestone"), flagYesNo(statistics.IsMilestone));
                        // In the standard original chart the original critical flag sits under
                        // TaskInfo. In iteration charts it moves to the CriticalPath group, next
                        // to the iteration flag.
                        if (!iterationGantt)
                        {
                            insertRow(rowHeader("TaskInfoCriticalPathOriginal"), flagYesNo(statistics.IsCritical));
                        }
                        // PercentComplete is divided by 100 before formatting, so 45 becomes 0.45;
                        // passing false means this row never shows Error for invalid data.
                        insertPercentageRow(rowHeader("PercentComplete"), statistics.PercentComplete / 100.0, false);
                        insertRow(rowHeader("Active"), flagYesNo(statistics.IsActive));

                        if (iterationGantt)
                        {
                            currentGroup = StatsGridRecord.StatsGridGroup.CriticalPath;
                            insertRow(rowHeader("CriticalPathOriginal"), flagYesNo(statistics.IsCritical));
                            // The iteration critical flag appears only when critical-path
                            // calculation was on at the last UpdateWindow, and it reads Error when
                            // the owner flags the iteration data invalid.
                            if (m_DisplayCriticalPathInfo)
                            {
                                insertRow(rowHeader("CriticalPathIteration"), statisticsArgs.InvalidIterationData ? Context.CommonString(CommonString.Error) : flagYesNo(statistics.IsCriticalIteration));
                            }
                        }

                        currentGroup = StatsGridRecord.StatsGridGroup.StartDate;
                        insertRow(rowHeader("Cell"), statistics.StartDateCellRef);
                        insertDateRowWithIcon(rowHeader("StartDateOriginal"), statistics.StartDateOriginal, originalRange, false, originalLegendIcon);
                        if (iterationGantt)
                        {
                            insertDateRowWithIcon(rowHeader("StartDateIteration"), statistics.StartDateIteration, originalRange, statisticsArgs.InvalidIterationData, iterationLegendIcon);
                        }

                        currentGroup = StatsGridRecord.StatsGridGroup.FinishDate;
                        insertRow(rowHeader("Cell"), statistics.FinishDateCellRef);
                        insertDateRowWithIcon(rowHeader("FinishDateOriginal"), statistics.FinishDateOriginal, originalRange, false, originalLegendIcon);
                        if (iterationGantt)
                        {
                            insertDateRowWithIcon(rowHeader("FinishDateIteration"), statistics.FinishDateIteration, originalRange, statisticsArgs.InvalidIterationData, iterationLegendIcon);
                        }

                        currentGroup = StatsGridRecord.StatsGridGroup.Duration;
                        insertRow(rowHeader("Cell"), statistics.DurationCellRef);
                        insertNumericRow(rowHeader("DurationOriginal"), statistics.DurationOriginal, statistics.DurationUnit, originalRange, false);
                        if (iterationGantt)
                        {
                            insertNumericRow(rowHeader("DurationIteration"), statistics.DurationIteration, statistics.DurationUnit, originalRange, statisticsArgs.InvalidIterationData);
                        }
                    }
                    else
                    {
                        // In the probabilistic branch, probError (the absolute original duration)
                        // is the range passed to most formatters, while standard deviations pass
                        // 0.
                        double probError = Math.Abs(statistics.DurationOriginal);
                        StatsGridRecord.LegendIcon middlePointLegendIcon = StatsGridRecord.LegendIcon.MidPoint;
                        StatsGridRecord.LegendIcon probE5LegendIcon = StatsGridRecord.LegendIcon.ProbabilisticTailLeft;
                        StatsGridRecord.LegendIcon probE95LegendIcon = StatsGridRecord.LegendIcon.ProbabilisticTailRight;

                        Context.Telemetry.RecordEvent_SRA_Probabilistic_Gantt_Display_Statistics();
                        // Invalid simulation data removes the mid-point and tail icons. A start
                        // minimum equal to the finish maximum means every simulated start and
                        // finish fall on one instant, so the mid-point shows as a baseline
                        // milestone and the tails get no icon.
                        if (statisticsArgs.InvalidSimulationData)
                        {
                            middlePointLegendIcon = StatsGridRecord.LegendIcon.None;
                            probE5LegendIcon = StatsGridRecord.LegendIcon.None;
                            probE95LegendIcon = StatsGridRecord.LegendIcon.None;
                        }
                        else if (statistics.StartDateMinimum == statistics.FinishDateMaximum)
                        {
                            middlePointLegendIcon = StatsGridRecord.LegendIcon.BaselineMilestone;
                            probE5LegendIcon = StatsGridRecord.LegendIcon.None;
                            probE95LegendIcon = StatsGridRecord.LegendIcon.None;
                        }


                        currentGroup = StatsGridRecord.StatsGridGroup.TaskInfo;
                        insertRow(rowHeader("Task"), statistics.Name);
                        insertRow(rowHeader("Predecessor"), pred);
                        insertRow(rowHeader("Milestone"), flagYesNo(statistics.IsMilestone));
                        insertPercentageRow(rowHeader("PercentComplete"), statistics.PercentComplete / 100.0, false);
                        insertRow(rowHeader("Active"), flagYesNo(statistics.IsActive));

                        currentGroup = StatsGridRecord.StatsGridGroup.CriticalPath;
                        insertRow(rowHeader("CriticalPathOriginal"), flagYesNo(statistics.IsCritical));
                        // The iteration critical flag and the critical index both need
                        // critical-path calculation on. The index is a fraction sent to the
                        // percentage formatter and shows Error on invalid simulation data.
                        if (m_DisplayCriticalPathInfo)
                        {
                            if (iterationGantt)
                            {
                                insertRow(rowHeader("CriticalPathIteration"), statisticsArgs.InvalidIterationData ? Context.CommonString(CommonString.Error) : flagYesNo(statistics.IsCriticalIteration));
                            }
                            insertPercentageRow(rowHeader("CriticalIndex"), statistics.CriticalIndex, statisticsArgs.InvalidSimulationData);
                        }

                        currentGroup = StatsGridRecord.StatsGridGroup.StartDate;
                        insertRow(rowHeader("Cell"), statistics.StartDateCellRef);
                        // Each date group lists minimum, maximum, mean, median, standard
                        // deviation, the lower and upper percentiles from the chart options, the
                        // original value, the iteration value if any, and the probability of the
                        // original value.
                        insertDateRow(Context.EnumString(DistributionStatistic.Minimum), statistics.StartDateMinimum, probError, statisticsArgs.InvalidSimulationData);
                        insertDateRow(Context.EnumString(DistributionStatistic.Maximum), statistics.StartDateMaximum, probError, statisticsArgs.InvalidSimulationData);
                        // Only the statistic chosen as mid-point marker in the chart options, mean
                        // or median, gets the mid-point icon; the other one gets none.
                        insertDateRowWithIcon(Context.EnumString(DistributionStatistic.Mean), statistics.StartDateMean, probError, statisticsArgs.InvalidSimulationData, (statisticsArgs.GanttChartOptions.MiddlePointMarker == DistributionStatistic.Mean ? middlePointLegendIcon : StatsGridRecord.LegendIcon.None));
                        insertDateRowWithIcon(Context.EnumString(DistributionStatistic.Median), statistics.StartDateMedian, probError, statisticsArgs.InvalidSimulationData, (statisticsArgs.GanttChartOptions.MiddlePointMarker == DistributionStatistic.Median ? middlePointLegendIcon : StatsGridRecord.LegendIcon.None));
                        insertNumDaysRow(Context.EnumString(DistributionStatistic.StdDeviation), statistics.StartDateStdDev, 0, statisticsArgs.InvalidSimulationData);
                        // The left tail icon goes on the start date's lower percentile and the
                        // right tail icon on the finish date's upper percentile. The other two
                        // percentile rows have no icon.
                        insertDateRowWithIcon(FormatUtil.FormatPercentileLabel(statisticsArgs.GanttChartOptions.LowerPTail), statistics.StartDateLowerP, probError, statisticsArgs.InvalidSimulationData, probE5LegendIcon);
                        insertDateRow(FormatUtil.FormatPercentileLabel(statisticsArgs.GanttChartOptions.UpperPTail), statistics.StartDateUpperP, probError, statisticsArgs.InvalidSimulationData);
                        // Original dates pass false for the error flag, so they show their value
                        // even when simulation or iteration data is invalid.
                        insertDateRowWithIcon(rowHeader("StartDateOriginal"), statistics.StartDateOriginal, probError, false, originalLegendIcon);                       
                        if (iterationGantt)
                        {
                            insertDateRowWithIcon(rowHeader("StartDateIteration"), statistics.StartDateIteration, probError, statisticsArgs.InvalidIterationData, iterationLegendIcon);
                        }
                        insertPercentageRow(rowHeader("ProbOriginalValue"), statistics.StartDateOriginalXtoP, statisticsArgs.InvalidSimulationData);

                        currentGroup = StatsGridRecord.StatsGridGroup.FinishDate;
                        insertRow(rowHeader("Cell"), statistics.FinishDateCellRef);
                        insertDateRow(Context.EnumString(DistributionStatistic.Minimum), statistics.FinishDateMinimum, probError, statisticsArgs.InvalidSimulationData);
                        insertDateRow(Context.EnumString(DistributionStatistic.Maximum), statistics.FinishDateMaximum, probError, statisticsArgs.InvalidSimulationData);
                        insertDateRowWithIcon(Context.EnumString(DistributionStatistic.Mean), statistics.FinishDateMean, probError, statisticsArgs.InvalidSimulationData, (statisticsArgs.GanttChartOptions.MiddlePointMarker == DistributionStatistic.Mean ? middlePointLegendIcon : StatsGridRecord.LegendIcon.None));
                        insertDateRowWithIcon(Context.EnumString(DistributionStatistic.Median), statistics.FinishDateMedian, probError, statisticsArgs.InvalidSimulationData, (statisticsArgs.GanttChartOptions.MiddlePointMarker == DistributionStatistic.Median ? middlePointLegendIcon : StatsGridRecord.LegendIcon.None));
                        insertNumDaysRow(Context.EnumString(DistributionStatistic.StdDeviation), statistics.FinishDateStdDev, 0, statisticsArgs.InvalidSimulationData);
                        insertDateRow(FormatUtil.FormatPercentileLabel(statisticsArgs.GanttChartOptions.LowerPTail), statistics.FinishDateLowerP, probError, statisticsArgs.InvalidSimulationData);
                        insertDateRowWithIcon(FormatUtil.FormatPercentileLabel(statisticsArgs.GanttChartOptions.UpperPTail), statistics.FinishDateUpperP, probError, statisticsArgs.InvalidSimulationData, probE95LegendIcon);
                        insertDateRowWithIcon(rowHeader("FinishDateOriginal"), statistics.FinishDateOriginal, probError, false, originalLegendIcon);                       
                        if (iterationGantt)
                        {
                            insertDateRowWithIcon(rowHeader("FinishDateIteration"), statistics.FinishDateIteration, probError, statisticsArgs.InvalidIterationData, iterationLegendIcon);
                        }
                        insertPercentageRow(rowHeader("ProbOriginalValue"), statistics.FinishDateOriginalXtoP, statisticsArgs.InvalidSimulationData);

                        // Duration rows carry no icons. They use the unit from the statistics and
                        // show Error on NaN as well as on invalid data.
                        currentGroup = StatsGridRecord.StatsGridGroup.Duration;
                        insertRow(rowHeader("Cell"), statistics.DurationCellRef);
                        insertNumericRow(Context.EnumString(DistributionStatistic.Minimum), statistics.DurationMinimum, statistics.DurationUnit, probError, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(Context.EnumString(DistributionStatistic.Maximum), statistics.DurationMaximum, statistics.DurationUnit, probError, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(Context.EnumString(DistributionStatistic.Mean), statistics.DurationMean, statistics.DurationUnit, probError, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(Context.EnumString(DistributionStatistic.Median), statistics.DurationMedian, statistics.DurationUnit, probError, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(Context.EnumString(DistributionStatistic.StdDeviation), statistics.DurationStdDev, statistics.DurationUnit, 0, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(FormatUtil.FormatPercentileLabel(statisticsArgs.GanttChartOptions.LowerPTail), statistics.DurationLowerP, statistics.DurationUnit, probError, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(FormatUtil.FormatPercentileLabel(statisticsArgs.GanttChartOptions.UpperPTail), statistics.DurationUpperP, statistics.DurationUnit, probError, statisticsArgs.InvalidSimulationData);
                        insertNumericRow(rowHeader("DurationOriginal"), statistics.DurationOriginal, statistics.DurationUnit, probError, false);
                        if (iterationGantt)
                        {
                            insertNumericRow(rowHeader("DurationIteration"), statistics.DurationIteration, statistics.DurationUnit, probError, statisticsArgs.InvalidIterationData);
                        }
                        insertPercentageRow(rowHeader("ProbOriginalValue"), statistics.DurationOriginalXtoP, statisticsArgs.InvalidSimulationData);
                    }

                    // Binding replaces the previous list as a whole. All groups are expanded
                    // first, and the groups recorded as collapsed are collapsed again further
                    // down.
                    e.DXGridViewStats.GridControl.DataSource = sourceList;
                    e.DXGridViewStats.ExpandAllGroups();

                    // restore row focus (this is only likely to not succeed if statistics group size changed)
                    try
                    {
                        // A data row handle (zero or more) is matched by group and key, so for
                        // example the Mean row under Finish Date stays focused after switching
                        // tasks. A group row handle is matched by group alone. Setting the old
                        // handle first is the fallback when no match is found. Any exception in
                        // this block is swallowed and population continues.
                        e.DXGridViewStats.FocusedRowHandle = oldHandle;
                        if (oldHandle >= 0)
                        {
                            for (int handle = 0; e.DXGridViewStats.IsValidRowHandle(handle); ++handle)
                            {
                                if (e.DXGridViewStats.GetRow(handle) is StatsGridRecord record
                                    && record.GetGroup() == oldFocusedRecord.GetGroup()
                                    && record.Key == oldFocusedRecord.Key)
                                {
                                    e.DXGridViewStats.FocusedRowHandle = handle;
                                    break;
                                }
                            }
                        }
                        else
                        {
                            for (int handle = -1; e.DXGridViewStats.IsValidRowHandle(handle); --handle)
                            {
                                if (e.DXGridViewStats.GetRow(handle) is StatsGridRecord record
                                    && record.GetGroup() == oldFocusedRecord.GetGroup())
                                {
                                    e.DXGridViewStats.FocusedRowHandle = handle;
                                    break;
                                }
                            }
                        }
                    }
                    catch { }

                    // The top row is restored by index, not by record, so the visible rows depend
                    // on how many rows the new list has above that index.
                    e.DXGridViewStats.TopRowIndex = oldTopRowIndex;
                    // Group rows whose group was collapsed before the rebuild are collapsed again;
                    // groups that were not recorded stay expanded.
                    for (int handle = -1; e.DXGridViewStats.IsValidRowHandle(handle); --handle)
                    {
                        if (e.DXGridViewStats.GetRow(handle) is StatsGridRecord record)
                        {
                            if (expandedGroups.Contains(record.GetGroup()))
                            {
                                e.DXGridViewStats.CollapseGroupRow(handle);
                            }
                        }
                    }
                }
            }
            finally
            {
                e.DXGridViewStats.EndUpdate();
            }
        }

        #region StatsGridRecord

        /// <summary>
        /// One row of the statistics grid: a group for grouping and order, a label, a value and a
        /// legend icon. Value is typed object, and this window fills it with strings, or with null
        /// for negative percentages.
        /// </summary>
        internal class StatsGridRecord
        {
            /// <summary>
            /// Value of the group column. It sorts by the enum and shows the localised header
            /// through ToString. Comparing it with anything that is not a GroupValue throws
            /// ArgumentException.
            /// </summary>
            public struct GroupValue : IComparable
            {
                public StatsGridGroup Group { get; }
                private string DisplayableString { get; }

                public GroupValue(StatsGridGroup p_Group, string p_GroupDisplayableString)
                {
                    Group = p_Group;
                    DisplayableString = p_GroupDisplayableString;
                }
                public override string ToString()
                {
                    return DisplayableString;
                }

                public int CompareTo(object p_Obj)
                {
                    if (p_Obj is GroupValue other)
                    {
                        return Group.CompareTo(other.Group);
                    }
                    throw new ArgumentException();
                }
            }
            /// <summary>
            /// The numbers set the display order of the groups through GroupValue.CompareTo:
            /// TaskInfo, CriticalPath, StartDate, FinishDate, Duration.
            /// </summary>
            public enum StatsGridGroup
            {
                TaskInfo = 0,
                CriticalPath = 10,
                StartDate = 20,
                FinishDate = 21,
                Duration = 22,
            }
            /// <summary>
            /// Icon shown beside a row to tie it to a bar or marker in the chart; None shows no
            /// icon. Unspecified is not assigned by this window's code.
            /// </summary>
            public enum LegendIcon
            {
                None,
                MidPoint,
                ProbabilisticTailLeft,
                ProbabilisticTailRight,
                Task,
                SummaryTask,
                Milestone,
                Baseline,
                BaselineMilestone,
                Unspecified
            }

            public GroupValue Group { get; set; }
            public string Key { get; set; }
            public object Value { get; set; }
            public LegendIcon Icon { get; set; }

            /// <summary>
            /// Icon defaults to None, which the insertRow helper relies on for rows without a
            /// legend.
            /// </summary>
            public StatsGridRecord(StatsGridGroup p_Group, string p_GroupDisplayableString, string p_Key, object p_Value, LegendIcon p_Icon = LegendIcon.None)
            {
                Group = new GroupValue(p_Group, p_GroupDisplayableString);
                Key = p_Key;
                Value = p_Value;
                Icon = p_Icon;
            }
            /// <summary>
            /// Returns the bare enum, which is what the focus and collapse restore code compares;
            /// GroupValue also carries the display text.
            /// </summary>
            public StatsGridGroup GetGroup()
            {
                return Group.Group;
            }
        }

        #endregion

        /// <summary>
        /// Passes each control the chart reports, with this window's BarManager, to the shared
        /// utility that removes icons from text editor context menus.
        /// </summary>
        private void SRAGanttChartMain_RemoveIconsFromContextMenus(object sender, ControlEventArgs e)
        {
            WinFormUtil.RemoveIconsFromTextEditContextMenu(e.Control, BarManager);
        }

        /// <summary>
        /// Pushes the chosen unit to the chart and resets the ruler count to 1. It skips the writes
        /// when the unit already matches and the count is already 1, so a combo change that only
        /// mirrors the chart does nothing.
        /// </summary>
        private void DXComboTimescaleUnit_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (SRAGanttChartMain.GanttTimeRulerUnit != (GanttTimescaleUnit)DXComboTimescaleUnit.EditValue || SRAGanttChartMain.GanttTimeRulerCount != 1)
            {
                SRAGanttChartMain.GanttTimeRulerCount = 1;
                SRAGanttChartMain.GanttTimeRulerUnit = (GanttTimescaleUnit)DXComboTimescaleUnit.EditValue;
            }
        }

        /// <summary>
        /// Mirrors a timescale change made in the chart into the combo. The selection handler is
        /// detached meanwhile so this update does not write the unit back or reset the ruler count.
        /// </summary>
        private void SRAGanttChartMain_TimescaleChanged(object sender, GanttTimescaleUnit e)
        {
            if ((GanttTimescaleUnit)DXComboTimescaleUnit.EditValue != SRAGanttChartMain.GanttTimeRulerUnit)
            {
                DXComboTimescaleUnit.SelectedIndexChanged -= DXComboTimescaleUnit_SelectedIndexChanged;
                DXComboTimescaleUnit.EditValue = SRAGanttChartMain.GanttTimeRulerUnit;
                DXComboTimescaleUnit.SelectedIndexChanged += DXComboTimescaleUnit_SelectedIndexChanged;
            }
        }

        /// <summary>
        /// Rebuilds the export menu on each opening after refreshing the chart with the current
        /// critical-path flag. The PDF and Print items raise DisplayExportGanttChart with the
        /// destination and the chart control, and the owner does the export.
        /// </summary>
        private void DXDropDownButtonExport_ShowDropDownControl(object sender, ShowDropDownControlEventArgs e)
        {
            DXPopupMenu menu = (DXPopupMenu)DXDropDownButtonExport.DropDownControl;
            menu.Items.Clear();

            SRAGanttChartMain.UpdateControl(m_DisplayCriticalPathInfo);

            EventHandler onPDF = new EventHandler((s, ea) =>
            {
                DisplayExportGanttChart?.Invoke(this,
                    new GanttChartExportEventArgs
                    {
                        Destination = DTReporting.ReportDestinationType.PDF,
                        SRAGanttControl = SRAGanttChartMain
                    });
            });
            EventHandler onPrint = new EventHandler((s, ea) =>
            {
                DisplayExportGanttChart?.Invoke(this,
                    new GanttChartExportEventArgs
                    {
                        Destination = DTReporting.ReportDestinationType.Print,
                        SRAGanttControl = SRAGanttChartMain
                    });
            });

            menu.AddMenuItem(Localizer.MenuItemText(DXDropDownButtonExport, "ExportPDF"), onPDF);
            menu.AddMenuItem(Localizer.MenuItemText(DXDropDownButtonExport, "Print"), onPrint);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer container for non-visual components; it is disposed together with the window.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Disposes the designer components only on an explicit Dispose, then lets the base class
        /// release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the bottom toolbar: general buttons, mode buttons with the warning icon, and the
        /// timescale panel dock left; the export button and a separator dock right. The chart fills
        /// the main panel. All chart and toolbar events are wired here, including Resize, which
        /// applies deferred data.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GanttChartWindow));
            this.DXDropDownButtonSimulation = new DevExpress.XtraEditors.DropDownButton();
            this.DXCheckButtonStandardGantt = new DevExpress.XtraEditors.CheckButton();
            this.DXCheckButtonProbabilisticGantt = new DevExpress.XtraEditors.CheckButton();
            this.DXComboTimescaleUnit = new DevExpress.XtraEditors.ImageComboBoxEdit();
            this.DXLabelTimescaleUnit = new DevExpress.XtraEditors.LabelControl();
            this.TLPanelTimescaleUnit = new System.Windows.Forms.TableLayoutPanel();
            this.SRAGanttChartMain = new Galvator.Risk.SRA.Controls.SRAGanttUserControl();
            this.DXLabelWarningIcon = new DevExpress.XtraEditors.LabelControl();
            this.TLPanelButtonsChartMode = new System.Windows.Forms.TableLayoutPanel();
            this.TLPanelButtonsGeneral = new System.Windows.Forms.TableLayoutPanel();
            this.DXDropDownButtonSettings = new DevExpress.XtraEditors.DropDownButton();
            this.DXPanelSeparator2 = new DevExpress.XtraEditors.PanelControl();
            this.DXDropDownButtonExport = new DevExpress.XtraEditors.DropDownButton();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            this.DXPanelBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXComboTimescaleUnit.Properties)).BeginInit();
            this.TLPanelTimescaleUnit.SuspendLayout();
            this.TLPanelButtonsChartMode.SuspendLayout();
            this.TLPanelButtonsGeneral.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator2)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Controls.Add(this.DXPanelSeparator2);
            this.DXPanelBottom.Controls.Add(this.DXDropDownButtonExport);
            this.DXPanelBottom.Controls.Add(this.TLPanelTimescaleUnit);
            this.DXPanelBottom.Controls.Add(this.TLPanelButtonsChartMode);
            this.DXPanelBottom.Controls.Add(this.TLPanelButtonsGeneral);
            this.DXPanelBottom.Location = new System.Drawing.Point(5, 551);
            this.DXPanelBottom.Size = new System.Drawing.Size(1180, 24);
            this.DXPanelBottom.TabIndex = 4;
            this.DXPanelBottom.Controls.SetChildIndex(this.TLPanelButtonsGeneral, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.TLPanelButtonsChartMode, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.TLPanelTimescaleUnit, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonExport, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator2, 0);
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.SRAGanttChartMain);
            this.DXPanelMain.Size = new System.Drawing.Size(1180, 541);
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Size = new System.Drawing.Size(1190, 580);
            // 
            // DXDropDownButtonSimulation
            // 
            this.DXDropDownButtonSimulation.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonSimulation.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("DXDropDownButtonSimulation.ImageOptions.Image")));
            this.DXDropDownButtonSimulation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft;
            this.DXDropDownButtonSimulation.Location = new System.Drawing.Point(4, 0);
            this.DXDropDownButtonSimulation.Margin = new System.Windows.Forms.Padding(0);
            this.DXDropDownButtonSimulation.Name = "DXDropDownButtonSimulation";
            this.DXDropDownButtonSimulation.Size = new System.Drawing.Size(24, 24);
            this.DXDropDownButtonSimulation.TabIndex = 9;
            this.DXDropDownButtonSimulation.Text = "Simulation";
            this.DXDropDownButtonSimulation.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonSimulation_ShowDropDownControl);
            // 
            // DXCheckButtonStandardGantt
            // 
            this.DXCheckButtonStandardGantt.Location = new System.Drawing.Point(20, 0);
            this.DXCheckButtonStandardGantt.Margin = new System.Windows.Forms.Padding(0);
            this.DXCheckButtonStandardGantt.Name = "DXCheckButtonStandardGantt";
            this.DXCheckButtonStandardGantt.Size = new System.Drawing.Size(24, 24);
            this.DXCheckButtonStandardGantt.TabIndex = 12;
            this.DXCheckButtonStandardGantt.CheckedChanged += new System.EventHandler(this.DXCheckButtonStandardGantt_CheckedChanged);
            // 
            // DXCheckButtonProbabilisticGantt
            // 
            this.DXCheckButtonProbabilisticGantt.Location = new System.Drawing.Point(48, 0);
            this.DXCheckButtonProbabilisticGantt.Margin = new System.Windows.Forms.Padding(4, 0, 0, 0);
            this.DXCheckButtonProbabilisticGantt.Name = "DXCheckButtonProbabilisticGantt";
            this.DXCheckButtonProbabilisticGantt.Size = new System.Drawing.Size(24, 24);
            this.DXCheckButtonProbabilisticGantt.TabIndex = 13;
            this.DXCheckButtonProbabilisticGantt.CheckedChanged += new System.EventHandler(this.DXCheckButtonProbabilisticGantt_CheckedChanged);
            // 
            // DXComboTimescaleUnit
            // 
            this.DXComboTimescaleUnit.Location = new System.Drawing.Point(84, 2);
            this.DXComboTimescaleUnit.Margin = new System.Windows.Forms.Padding(3, 2, 3, 3);
            this.DXComboTimescaleUnit.Name = "DXComboTimescaleUnit";
            this.DXComboTimescaleUnit.Properties.AutoComplete = false;
            this.DXComboTimescaleUnit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DXComboTimescaleUnit.Size = new System.Drawing.Size(70, 20);
            this.DXComboTimescaleUnit.TabIndex = 17;
            this.DXComboTimescaleUnit.SelectedIndexChanged += new System.EventHandler(this.DXComboTimescaleUnit_SelectedIndexChanged);
            // 
            // DXLabelTimescaleUnit
            // 
            this.DXLabelTimescaleUnit.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXLabelTimescaleUnit.Location = new System.Drawing.Point(23, 3);
            this.DXLabelTimescaleUnit.Name = "DXLabelTimescaleUnit";
            this.DXLabelTimescaleUnit.Size = new System.Drawing.Size(55, 18);
            this.DXLabelTimescaleUnit.TabIndex = 16;
            this.DXLabelTimescaleUnit.Text = "Chart Scale";
            // 
            // TLPanelTimescaleUnit
            // 
            this.TLPanelTimescaleUnit.ColumnCount = 2;
            this.TLPanelTimescaleUnit.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelTimescaleUnit.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelTimescaleUnit.Controls.Add(this.DXComboTimescaleUnit, 1, 0);
            this.TLPanelTimescaleUnit.Controls.Add(this.DXLabelTimescaleUnit, 0, 0);
            this.TLPanelTimescaleUnit.Dock = System.Windows.Forms.DockStyle.Left;
            this.TLPanelTimescaleUnit.Location = new System.Drawing.Point(156, 0);
            this.TLPanelTimescaleUnit.Margin = new System.Windows.Forms.Padding(0);
            this.TLPanelTimescaleUnit.Name = "TLPanelTimescaleUnit";
            this.TLPanelTimescaleUnit.Padding = new System.Windows.Forms.Padding(20, 0, 0, 0);
            this.TLPanelTimescaleUnit.RowCount = 1;
            this.TLPanelTimescaleUnit.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TLPanelTimescaleUnit.Size = new System.Drawing.Size(203, 24);
            this.TLPanelTimescaleUnit.TabIndex = 15;
            // 
            // SRAGanttChartMain
            // 
            this.SRAGanttChartMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SRAGanttChartMain.GanttTimeRulerCount = 1;
            this.SRAGanttChartMain.GanttTimeRulerUnit = DevExpress.XtraGantt.GanttTimescaleUnit.Day;
            this.SRAGanttChartMain.Location = new System.Drawing.Point(0, 0);
            this.SRAGanttChartMain.Name = "SRAGanttChartMain";
            this.SRAGanttChartMain.Size = new System.Drawing.Size(1180, 541);
            this.SRAGanttChartMain.TabIndex = 3;
            this.SRAGanttChartMain.PopulateStatGridEvent += new Galvator.Risk.SRA.Controls.SRAGanttUserControl.PopulateStatGridEventHandler(this.SRAGanttChartMain_PopulateStatGridEvent);
            this.SRAGanttChartMain.FocusedTaskChanged += new System.EventHandler<int>(this.SRAGanttChartMain_FocusedTaskChanged);
            this.SRAGanttChartMain.SettingDimension += new System.EventHandler<Galvator.Risk.SRA.Controls.SettingDimensionEventArgs>(this.SRAGanttChartMain_SettingDimension);
            this.SRAGanttChartMain.SaveDimension += new System.EventHandler<Galvator.Risk.SRA.Controls.SettingDimensionEventArgs>(this.SRAGanttChartMain_SaveDimension);
            this.SRAGanttChartMain.TimescaleChanged += new System.EventHandler<DevExpress.XtraGantt.GanttTimescaleUnit>(this.SRAGanttChartMain_TimescaleChanged);
            this.SRAGanttChartMain.RemoveIconsFromContextMenus += new System.Windows.Forms.ControlEventHandler(this.SRAGanttChartMain_RemoveIconsFromContextMenus);
            this.SRAGanttChartMain.DisplayChartOptionsDialog += new System.EventHandler(this.sraGanttUserControl_DisplayChartOptionsDialog);
            // 
            // DXLabelWarningIcon
            // 
            this.DXLabelWarningIcon.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelWarningIcon.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXLabelWarningIcon.Location = new System.Drawing.Point(76, 0);
            this.DXLabelWarningIcon.Margin = new System.Windows.Forms.Padding(4, 0, 0, 0);
            this.DXLabelWarningIcon.Name = "DXLabelWarningIcon";
            this.DXLabelWarningIcon.Size = new System.Drawing.Size(0, 13);
            this.DXLabelWarningIcon.TabIndex = 14;
            this.DXLabelWarningIcon.Visible = false;
            // 
            // TLPanelButtonsChartMode
            // 
            this.TLPanelButtonsChartMode.AutoSize = true;
            this.TLPanelButtonsChartMode.ColumnCount = 3;
            this.TLPanelButtonsChartMode.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelButtonsChartMode.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelButtonsChartMode.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelButtonsChartMode.Controls.Add(this.DXCheckButtonStandardGantt, 0, 0);
            this.TLPanelButtonsChartMode.Controls.Add(this.DXLabelWarningIcon, 2, 0);
            this.TLPanelButtonsChartMode.Controls.Add(this.DXCheckButtonProbabilisticGantt, 1, 0);
            this.TLPanelButtonsChartMode.Dock = System.Windows.Forms.DockStyle.Left;
            this.TLPanelButtonsChartMode.Location = new System.Drawing.Point(80, 0);
            this.TLPanelButtonsChartMode.Margin = new System.Windows.Forms.Padding(0);
            this.TLPanelButtonsChartMode.Name = "TLPanelButtonsChartMode";
            this.TLPanelButtonsChartMode.Padding = new System.Windows.Forms.Padding(20, 0, 0, 0);
            this.TLPanelButtonsChartMode.RowCount = 1;
            this.TLPanelButtonsChartMode.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TLPanelButtonsChartMode.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.TLPanelButtonsChartMode.Size = new System.Drawing.Size(76, 24);
            this.TLPanelButtonsChartMode.TabIndex = 11;
            // 
            // TLPanelButtonsGeneral
            // 
            this.TLPanelButtonsGeneral.AutoSize = true;
            this.TLPanelButtonsGeneral.ColumnCount = 2;
            this.TLPanelButtonsGeneral.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelButtonsGeneral.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPanelButtonsGeneral.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.TLPanelButtonsGeneral.Controls.Add(this.DXDropDownButtonSimulation, 0, 0);
            this.TLPanelButtonsGeneral.Controls.Add(this.DXDropDownButtonSettings, 1, 0);
            this.TLPanelButtonsGeneral.Dock = System.Windows.Forms.DockStyle.Left;
            this.TLPanelButtonsGeneral.Location = new System.Drawing.Point(24, 0);
            this.TLPanelButtonsGeneral.Margin = new System.Windows.Forms.Padding(0);
            this.TLPanelButtonsGeneral.Name = "TLPanelButtonsGeneral";
            this.TLPanelButtonsGeneral.Padding = new System.Windows.Forms.Padding(4, 0, 0, 0);
            this.TLPanelButtonsGeneral.RowCount = 1;
            this.TLPanelButtonsGeneral.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TLPanelButtonsGeneral.Size = new System.Drawing.Size(56, 24);
            this.TLPanelButtonsGeneral.TabIndex = 8;
            // 
            // DXDropDownButtonSettings
            // 
            this.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonSettings.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image")));
            this.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft;
            this.DXDropDownButtonSettings.Location = new System.Drawing.Point(32, 0);
            this.DXDropDownButtonSettings.Margin = new System.Windows.Forms.Padding(4, 0, 0, 0);
            this.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings";
            this.DXDropDownButtonSettings.Size = new System.Drawing.Size(24, 24);
            this.DXDropDownButtonSettings.TabIndex = 10;
            this.DXDropDownButtonSettings.Text = "Settings";
            this.DXDropDownButtonSettings.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonSettings_ShowDropDownControl);
            // 
            // DXPanelSeparator2
            // 
            this.DXPanelSeparator2.AutoSize = true;
            this.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Right;
            this.DXPanelSeparator2.Location = new System.Drawing.Point(1117, 0);
            this.DXPanelSeparator2.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.DXPanelSeparator2.MinimumSize = new System.Drawing.Size(4, 0);
            this.DXPanelSeparator2.Name = "DXPanelSeparator2";
            this.DXPanelSeparator2.Size = new System.Drawing.Size(4, 24);
            this.DXPanelSeparator2.TabIndex = 46;
            // 
            // DXDropDownButtonExport
            // 
            this.DXDropDownButtonExport.AutoSize = true;
            this.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right;
            this.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonExport.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("DXDropDownButtonExport.ImageOptions.Image")));
            this.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft;
            this.DXDropDownButtonExport.Location = new System.Drawing.Point(1121, 0);
            this.DXDropDownButtonExport.Name = "DXDropDownButtonExport";
            this.DXDropDownButtonExport.Size = new System.Drawing.Size(22, 24);
            this.DXDropDownButtonExport.TabIndex = 45;
            this.DXDropDownButtonExport.Text = "&Export";
            this.DXDropDownButtonExport.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonExport_ShowDropDownControl);
            // 
            // GanttChartWindow
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1190, 580);
            this.Location = new System.Drawing.Point(0, 0);
            this.Name = "GanttChartWindow";
            this.Text = "Gantt Chart";
            this.Resize += new System.EventHandler(this.GanttChartWindow_Resize);
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
            this.DXPanelBottom.ResumeLayout(false);
            this.DXPanelBottom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
            this.DXPanelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXComboTimescaleUnit.Properties)).EndInit();
            this.TLPanelTimescaleUnit.ResumeLayout(false);
            this.TLPanelTimescaleUnit.PerformLayout();
            this.TLPanelButtonsChartMode.ResumeLayout(false);
            this.TLPanelButtonsChartMode.PerformLayout();
            this.TLPanelButtonsGeneral.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Chart control filling the main panel; every data, focus, timescale and dimension change
        /// made by this window goes through it.
        /// </summary>
        private Galvator.Risk.SRA.Controls.SRAGanttUserControl SRAGanttChartMain;
        private DevExpress.XtraEditors.DropDownButton DXDropDownButtonSimulation;
        private DevExpress.XtraEditors.CheckButton DXCheckButtonProbabilisticGantt;
        private DevExpress.XtraEditors.CheckButton DXCheckButtonStandardGantt;
        /// <summary>
        /// Holds a GanttTimescaleUnit as EditValue; its items are added in the constructor, not by
        /// the designer.
        /// </summary>
        private DevExpress.XtraEditors.ImageComboBoxEdit DXComboTimescaleUnit;
        private DevExpress.XtraEditors.LabelControl DXLabelTimescaleUnit;
        private System.Windows.Forms.TableLayoutPanel TLPanelTimescaleUnit;
        /// <summary>
        /// Label that the info icon is placed beside; it stays hidden until WarningMessage has text
        /// and UpdateWarningIcon runs.
        /// </summary>
        private DevExpress.XtraEditors.LabelControl DXLabelWarningIcon;
        private System.Windows.Forms.TableLayoutPanel TLPanelButtonsChartMode;
        private System.Windows.Forms.TableLayoutPanel TLPanelButtonsGeneral;
        private DevExpress.XtraEditors.DropDownButton DXDropDownButtonSettings;
        private DevExpress.XtraEditors.PanelControl DXPanelSeparator2;
        private DevExpress.XtraEditors.DropDownButton DXDropDownButtonExport;

        #endregion
    }
}
