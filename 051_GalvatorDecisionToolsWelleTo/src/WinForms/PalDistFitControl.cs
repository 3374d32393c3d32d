/*
 * Shows the results of a distribution fit: a ranked grid of fit results with tick boxes on the
 * left, a graph on the right and a tool strip below. The host sets FitDefinition and then calls
 * PerformFit, which prepares the controls, runs the fit, fills the statistic list, seeds the
 * selection with the best fit and draws the fit comparison graph. m_SelectedFitResults is the
 * shared state: ticking grid rows adds to or removes from it, UpdateGraph draws from it with its
 * first entry as the primary curve, and DistributionFunction reports its top-ranked entry.
 * Choosing a statistic rebuilds the grid in that statistic's order, and the tool strip switches
 * the graph between display formats of the fit comparison and PP or QQ plots. At runtime the
 * constructor allocates a native distribution through FitLib, and Dispose releases it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using Galvator.DT.Graphing;
using Galvator.DecisionTools.RiskCustomRuntime;
using Galvator.DecisionTools.Core;
// Core and the runtime both hold a FitLib: the runtime's is meant here.
using FitLib = Galvator.DecisionTools.RiskCustomRuntime.FitLib;

namespace Galvator.DecisionTools.WelleTo.WinForms
{
    [ToolboxBitmap(typeof (PalDistFitControl))]
    public partial class PalDistFitControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Returned by DistributionFunction only at design time; the constructor sets it to an
        /// empty string.
        /// </summary>
        private string m_DistributionFunction;
        private PDPDistributionCategory m_DistributionSupportedCategory;
        /// <summary>
        /// Native handle filled by FitLib.DistNewWrapper in the runtime constructor and released in
        /// Dispose; it stays IntPtr.Zero at design time.
        /// </summary>
        private IntPtr m_DistPtr;
        /// <summary>
        /// Copied from the constructor argument at runtime.
        /// </summary>
        private int m_RskLibHVars;
        private PalLanguageID m_UserInterfaceLanguage;
        /// <summary>
        /// Must be set before PerformFit, because InitializeControls and PerformFit both read its
        /// FitInput without a null check.
        /// </summary>
        private PalDistFitControlFitDefinition m_FitDefinition;
        /// <summary>
        /// Null until PerformFit runs. After that it holds the ticked results in the order they
        /// were ticked, and its first entry becomes the primary curve of every graph that
        /// UpdateGraph draws from it.
        /// </summary>
        private List<RiskFitResult> m_SelectedFitResults;
        /// <summary>
        /// This backing field and the two below only record the last value set; the buttons change
        /// only through the property setters.
        /// </summary>
        private bool m_ViewNavigationButtons;
        private bool m_ViewUtilityButtons;
        private bool m_ViewExportToExcelButtons;

        /// <summary>
        /// Default constructor initializes the form using English, the current Dtools HVars,
        /// and all distribution fitting methods.
        /// </summary>
        public PalDistFitControl() : this(PalLanguageID.English, Dtools.HVars)
        {
        }


        /// <summary>
        /// Constructor to initializes the form using the given user interface language, the given HVars,
        /// and a specific distribution category.
        /// </summary>
        public PalDistFitControl(PalLanguageID p_UserInterfaceLanguage, int p_RskLibHVars,
            PDPDistributionCategory p_DistributionSupportedCategory = PDPDistributionCategory.PDPAllDistributions)
        {
            // Both fields are set before InitializeComponent, so they hold defined values even on
            // the design-time path.
            m_DistributionFunction = string.Empty;
            m_DistPtr = IntPtr.Zero;

            // setup for designer
            InitializeComponent();

            // In the designer the native library and logger are not touched; only the runtime path
            // sets up state and allocates the distribution.
            if (LicenseManager.UsageMode == LicenseUsageMode.Runtime)
            {
                Library.Logger.WriteLine("Entering PalDistFitControl Constructor.");
                m_FitDefinition = null;
                m_SelectedFitResults = null;
                m_UserInterfaceLanguage = p_UserInterfaceLanguage;
                m_RskLibHVars = p_RskLibHVars;
                m_DistributionSupportedCategory = p_DistributionSupportedCategory;
                // Stays disabled until InitializeControls enables it, so no graph or export
                // handler can run while pgcGraphControl.Graph is still null.
                tsMenu.Enabled = false;
                // m_DistPtr was zeroed above, so this check passes and one distribution is
                // allocated per constructed control.
                if (m_DistPtr == IntPtr.Zero)
                {
                    FitLib.DistNewWrapper(ref m_DistPtr);
                }
                Library.Logger.WriteLine("Exiting PalDistFitControl Constructor.");
            }
            else
            {
                // At design time the grid is hidden and only the Rank By label and the statistic
                // combo box stay visible.
                foreach (System.Windows.Forms.Control ctrl in tlpSettings.Controls)
                {
                    ctrl.Visible = false;
                }
                lblRankBy.Visible = cboFitStatisticType.Visible = true;
            }
        }


        /// <summary>
        /// Releases the native distribution only when disposing is true, then the designer
        /// components, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Library.Logger.WriteLine("Entering PalDistFitControl Disposer.");
                // Free the distribution we allocated with a call to DistNewWrapper(...)
                // in the constructor.
                if (m_DistPtr != IntPtr.Zero)
                {
                    // Frees the distribution allocated by DistNewWrapper in the constructor.
                    FitLib.DistFreeWrapper(m_DistPtr);
                }
                if (components != null)
                    components.Dispose();
                Library.Logger.WriteLine("Exiting PalDistFitControl Disposer.");
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Assigning a definition also gives it a back-reference to this control.
        /// </summary>
        public PalDistFitControlFitDefinition FitDefinition
        {
            get { return m_FitDefinition; }
            set
            {
                if (value != null)
                {
                    // The back-reference is set before the field is stored. Assigning null clears
                    // the field and leaves any earlier definition's m_Parent unchanged.
                    value.m_Parent = this;
                }
                m_FitDefinition = value;
            }
        }

        [Category("Data"), DisplayName("DistributionFunction")]
        [Description("The distribution string associated to the control.")]
        public string DistributionFunction
        {
            get
            {
                if (LicenseManager.UsageMode == LicenseUsageMode.Runtime)
                {
                    if (m_SelectedFitResults != null && m_SelectedFitResults.Count > 0)
                    {
                        // Ranks by the statistic currently chosen in the combo box, which can
                        // differ from BestFitSelectorStatistic once the user picks another one.
                        var selectedFitStatistic = (RiskFitStatistic) cboFitStatisticType.SelectedItem;
                        // Sorts the ticked results with the same call the grid uses and takes the
                        // first one. For example, with A and B ticked and B first in that order
                        // for the chosen statistic, this returns B's distribution as a function
                        // string built with "G" and true.
                        return
                            Utilities.SortFitResults(m_SelectedFitResults.ToArray(), selectedFitStatistic)
                                .First()
                                .ProbabilityDistribution.ToAtRISKFunction("G", true);
                    }
                    // Null when nothing is ticked. After every row is unticked, the grid can still
                    // show a graph while this returns null.
                    return null;
                }
                // Design-time value, shown in the property grid.
                return m_DistributionFunction;
            }
        }


        [Category("Appearance"), DisplayName("GraphControl")]
        [Description("The graph object associated to the control.")]
        public GraphControl GraphControl
        {
            // Exposes the inner graph control so a host can set properties such as HelpFilePath.
            get { return pgcGraphControl; }
        }


        [Category("Appearance"), DisplayName("ToolStripControl")]
        [Description("The tool strip object associated to the control.")]
        public System.Windows.Forms.ToolStrip ToolStripControl
        {
            // Exposes the tool strip so a host can add or rearrange items.
            get { return tsMenu; }
        }

        [Category("Appearance"), DisplayName("ViewNavigationButtons")]
        [Description("View or hide navigation buttons: Back, Write to Cell and Close.")]
        public bool ViewNavigationButtons
        {
            get
            {
                return m_ViewNavigationButtons;
            }
            set
            {
                m_ViewNavigationButtons = value;
                // The three navigation buttons have no Click handlers here, so a host needs
                // ToolStripControl to wire them.
                btnBack.Visible = m_ViewNavigationButtons;
                btnWriteToCell.Visible = m_ViewNavigationButtons;
                btnClose.Visible = m_ViewNavigationButtons;
            }
        }

        [Category("Appearance"), DisplayName("ViewUtilityButtons")]
        [Description("View or hide utility buttons: Help, Edit and Export, and Graph Options.")]
        public bool ViewUtilityButtons
        {
            get
            {
                return m_ViewUtilityButtons;
            }
            set
            {
                m_ViewUtilityButtons = value;
                btnHelp.Visible = m_ViewUtilityButtons;
                menuEditExport.Visible = m_ViewUtilityButtons;
                btnGraphOptions.Visible = m_ViewUtilityButtons;
                // The separator is hidden along with the buttons, so no stray divider is left in
                // front of the distribution type menu.
                tsSeparator1.Visible = m_ViewUtilityButtons;
            }
        }

        [Category("Appearance"), DisplayName("ViewExportToExcelButtons")]
        [Description("View or hide Edit and Export buttons: Quick Report and Chart in Excel.")]
        public bool ViewExportToExcelButtons
        {
            get
            {
                return m_ViewExportToExcelButtons;
            }
            set
            {
                m_ViewExportToExcelButtons = value;
                chartInExcelToolStripMenuItem.Visible = m_ViewExportToExcelButtons;
                // Controls both the Chart in Excel menu item and the graph control's own
                // chart-in-Excel option, so the two stay in step.
                pgcGraphControl.ChartInExcelEnabled = m_ViewExportToExcelButtons;
            }
        }

        /// <summary>
        /// Called at the start of each PerformFit. It enables the tool strip, sets the tooltips and
        /// grid behaviour, and wires the grid and combo box handlers.
        /// </summary>
        private void InitializeControls()
        {
            // menu
            tsMenu.Enabled = true;
            // Repeats the designer's layout settings and adds a 16 by 16 image scaling size.
            tsMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            tsMenu.Dock = System.Windows.Forms.DockStyle.Fill;
            tsMenu.Stretch = true;
            tsMenu.ImageScalingSize = new Size(16, 16);
            btnHelp.ToolTipText = "Help";
            menuEditExport.ToolTipText = "Edit and Export";
            btnGraphOptions.ToolTipText = "Display the Graph Options Dialog";
            menuDistributionType.ToolTipText = "Fit Comparison Graph";
            btnPPPlot.ToolTipText = "Probability-Probability Plot";
            btnQQPlot.ToolTipText = "Quantile-Quantile Plot";

            // QQ Plot is only available for continuous distributions; discable for discrete
            btnQQPlot.Enabled = !m_FitDefinition.FitInput.m_InputIsDiscrete;

            // settings
            dgvFitResults.AllowUserToAddRows = false;
            dgvFitResults.AllowUserToResizeColumns = true;
            dgvFitResults.AllowUserToDeleteRows = false;
            dgvFitResults.AllowUserToResizeRows = false;
            // Columns come only from the three designer columns, and Rows.Add fills them by
            // position: Selection, Fit, Value.
            dgvFitResults.AutoGenerateColumns = false;
            dgvFitResults.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells;
            dgvFitResults.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None;
            dgvFitResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            dgvFitResults.RowHeadersVisible = false;

            menuEditExport.ShowDropDownArrow = false;
            menuDistributionType.ShowDropDownArrow = false;
            // Matches the Automatic format that UpdateGraph uses when no format is passed, so the
            // checked item agrees with the first graph drawn.
            automaticToolStripMenuItem.Checked = true;
            foreach (System.Windows.Forms.DataGridViewColumn col in dgvFitResults.Columns)
            {
                // Row order must stay the ranking built in OnSelectedFitStatisticTypeChanged; a
                // user sort would hide that ranking.
                col.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            }
            // Removing each handler before adding it leaves exactly one subscription, even when
            // PerformFit runs more than once.
            cboFitStatisticType.SelectedIndexChanged -= OnSelectedFitStatisticTypeChanged;
            cboFitStatisticType.SelectedIndexChanged += OnSelectedFitStatisticTypeChanged;
            dgvFitResults.CellValueChanged -= dgvFitResults_OnCellValueChanged;
            dgvFitResults.CellValueChanged += dgvFitResults_OnCellValueChanged;
            dgvFitResults.CellMouseUp -= dgvFitResults_OnCellMouseUp;
            dgvFitResults.CellMouseUp += dgvFitResults_OnCellMouseUp;
        }

        /// <summary>
        /// Runs the fit and shows the result. The order matters: the selection list is created
        /// before the combo box selection changes, because the SelectedIndexChanged handler reads
        /// that list to set the tick marks.
        /// </summary>
        public void PerformFit()
        {
            try
            {
                InitializeControls();
                m_FitDefinition.PerformFit();
                // Clearing drops the previous selection, so the next SelectedItem assignment
                // raises a fresh index change.
                cboFitStatisticType.Items.Clear();
                // Sample input offers Anderson-Darling, Kolmogorov-Smirnov and Chi-Squared, plus
                // the two information criteria when the input is continuous. Any other input type
                // offers R squared only.
                if (m_FitDefinition.FitInput.m_InputDataType == FitLib.InputDataType.kISample)
                {
                    cboFitStatisticType.Items.Add(RiskFitStatistic.RiskFitStatisticAndersonDarling);
                    cboFitStatisticType.Items.Add(RiskFitStatistic.RiskFitStatisticKolmogorovSmirnov);
                    cboFitStatisticType.Items.Add(RiskFitStatistic.RiskFitStatisticChiSquared);
                    if (!m_FitDefinition.FitInput.m_InputIsDiscrete)
                    {
                        cboFitStatisticType.Items.Add(RiskFitStatistic.RiskFitStatisticInformationCriterionAkaike);
                        cboFitStatisticType.Items.Add(RiskFitStatistic.RiskFitStatisticBayesianInformationCriterion);
                    }
                }
                else
                {
                    cboFitStatisticType.Items.Add(RiskFitStatistic.RiskFitStatisticRSq);
                }
                m_SelectedFitResults = new List<RiskFitResult>();
                // Seeds the selection with the best fit under the definition's selector statistic,
                // so one row starts ticked.
                m_SelectedFitResults.Add(m_FitDefinition.FitResults.BestFit(m_FitDefinition.BestFitSelectorStatistic));
                // When this statistic is among the items just added, the selection change raises
                // OnSelectedFitStatisticTypeChanged, which fills the grid.
                cboFitStatisticType.SelectedItem = m_FitDefinition.BestFitSelectorStatistic;

                //Graph    
                UpdateGraph(PDFResultsToDisplay.FitComparisonGraph);
            }
            catch (Exception exp)
            {
                // Only the message of the original exception is carried into RiskExceptionOther.
                throw new RiskExceptionOther(exp.Message);
            }
        }


        /// <summary>
        /// Rebuilds the graph from m_SelectedFitResults for the requested view, then applies the
        /// display format and updates the PP and QQ check marks. Nothing happens before PerformFit,
        /// while the list is still null.
        /// </summary>
        private void UpdateGraph(PDFResultsToDisplay p_ResultsToDisplay,
            DistributionDisplayFormat p_DistributionDisplayFormat = DistributionDisplayFormat.Automatic)
        {
            if (m_SelectedFitResults != null)
            {
                // The list is empty once the user unticks every row. In that case the graph falls
                // back to the best fit, with the curve removed as the comments below describe.
                if (m_SelectedFitResults.Count == 0)
                {
                    Graph _graph = null;
                    switch (p_ResultsToDisplay)
                    {
                        case PDFResultsToDisplay.FitComparisonGraph:
                            // The fit comparison removes the curve at index 1, while the PP and QQ
                            // cases below remove index 0.
                            _graph = m_FitDefinition.FitResults.BestFit(m_FitDefinition.BestFitSelectorStatistic).GraphFitComparison(null);
                            // remove the sample data curve
                            _graph.Curves.RemoveAt(1);
                            break;
                        case PDFResultsToDisplay.PPPlot:
                            _graph = m_FitDefinition.FitResults.BestFit(m_FitDefinition.BestFitSelectorStatistic).GraphPP(null);
                            // remove the dummy line 
                            _graph.Curves.RemoveAt(0);
                            break;
                        case PDFResultsToDisplay.QQPlot:
                            _graph = m_FitDefinition.FitResults.BestFit(m_FitDefinition.BestFitSelectorStatistic).GraphQQ(null);
                            // remove the dummy line
                            _graph.Curves.RemoveAt(0);
                            break;
                    }
                    // Clears the description text on the fallback graph only; the graphs built
                    // from ticked results keep theirs.
                    _graph.Title.DescriptionText = "";
                    pgcGraphControl.Graph = _graph;
                }
                else
                {
                    // One ticked result is drawn alone, with null passed as the list of comparison
                    // fits.
                    if (m_SelectedFitResults.Count == 1)
                    {
                        switch (p_ResultsToDisplay)
                        {
                            case PDFResultsToDisplay.FitComparisonGraph:
                                pgcGraphControl.Graph = m_SelectedFitResults.First().GraphFitComparison(null);
                                break;
                            case PDFResultsToDisplay.PPPlot:
                                pgcGraphControl.Graph = m_SelectedFitResults.First().GraphPP(null);
                                break;
                            case PDFResultsToDisplay.QQPlot:
                                pgcGraphControl.Graph = m_SelectedFitResults.First().GraphQQ(null);
                                break;
                        }
                    }
                    else if (m_SelectedFitResults.Count > 1)
                    {
                        // With several ticked results, the first is the primary fit and the others
                        // are passed as comparisons. For example, ticking A, then B, then C draws
                        // A with B and C overlaid. If A is then unticked, B becomes the primary
                        // fit.
                        switch (p_ResultsToDisplay)
                        {
                            case PDFResultsToDisplay.FitComparisonGraph:
                                pgcGraphControl.Graph =
                                    m_SelectedFitResults.First().GraphFitComparison(
                                        m_SelectedFitResults.ToArray().Where(val => val != m_SelectedFitResults.First()).ToArray());
                                break;
                            case PDFResultsToDisplay.PPPlot:
                                pgcGraphControl.Graph =
                                    m_SelectedFitResults.First().GraphPP(
                                        m_SelectedFitResults.ToArray().Where(val => val != m_SelectedFitResults.First()).ToArray());
                                break;
                            case PDFResultsToDisplay.QQPlot:
                                pgcGraphControl.Graph =
                                    m_SelectedFitResults.First().GraphQQ(
                                        m_SelectedFitResults.ToArray().Where(val => val != m_SelectedFitResults.First()).ToArray());
                                break;
                        }
                    }
                }

                // Runs for every count, so the check marks always show which view was drawn last.
                // dgvFitResults_OnCellValueChanged relies on this when it picks the plot to
                // redraw.
                switch (p_ResultsToDisplay)
                {
                    case PDFResultsToDisplay.FitComparisonGraph:
                        ((DistributionGraph) pgcGraphControl.Graph).DistributionDisplayFormat = p_DistributionDisplayFormat;
                        // Discrete Probability is offered only for discrete input, and this is
                        // refreshed each time the fit comparison graph is drawn.
                        discreteProbabilityToolStripMenuItem.Enabled = m_FitDefinition.FitInput.m_InputIsDiscrete;
                        // Update system buttons
                        btnPPPlot.Checked = false;
                        // The fit comparison view clears both plot buttons.
                        btnQQPlot.Checked = false;
                        break;
                    case PDFResultsToDisplay.PPPlot:
                        // Update system buttons
                        btnPPPlot.Checked = true;
                        // Only the PP button stays checked.
                        btnQQPlot.Checked = false;
                        break;
                    case PDFResultsToDisplay.QQPlot:
                        // Update system buttons
                        btnPPPlot.Checked = false;
                        // Only the QQ button stays checked.
                        btnQQPlot.Checked = true;
                        break;
                }
            }
        }


        /// <summary>
        /// Rebuilds the grid whenever the ranking statistic changes, including the change made by
        /// PerformFit.
        /// </summary>
        private void OnSelectedFitStatisticTypeChanged(object sender, EventArgs e)
        {
            // Removes the grid rows only; m_SelectedFitResults keeps the current selection.
            dgvFitResults.Rows.Clear();
            // The cast assumes the combo box has a selection; the only items are RiskFitStatistic
            // values added in PerformFit.
            var selectedFitStatistic = (RiskFitStatistic) cboFitStatisticType.SelectedItem;
            // Rows are rebuilt in ranked order for the new statistic. Tick marks are restored from
            // m_SelectedFitResults, so the selection survives a change of statistic.
            // Filling is no user edit (Mono raises CellValueChanged while Rows.Add sets the values).
            dgvFitResults.CellValueChanged -= dgvFitResults_OnCellValueChanged;
            // Each fit result becomes one row, in the order returned for the selected statistic.
            foreach (var fitResult in Utilities.SortFitResults(m_FitDefinition.FitResults, selectedFitStatistic))
            {
                // Row values are tick state, fit name and that fit's test value for the selected
                // statistic. The name written here is later used to look the result up again.
                dgvFitResults.Rows.Add(
                    (m_SelectedFitResults.Contains(fitResult) ? 1 : 0) != 0,
                    fitResult.FitName,
                    fitResult.TestStatistic(selectedFitStatistic).TestValue);
            }
            // Resubscribed only after every row is added, so the filling does not change the
            // selection or trigger redraws.
            dgvFitResults.CellValueChanged += dgvFitResults_OnCellValueChanged;
        }

        /// <summary>
        /// Keeps m_SelectedFitResults in step with the tick boxes and redraws the graph in its
        /// current view.
        /// </summary>
        private void dgvFitResults_OnCellValueChanged(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            // Reacts only to the Selection column, and RowIndex -1 excludes the header row.
            if (e.ColumnIndex == dgvFitResults.Columns["Selection"].Index && e.RowIndex != -1)
            {
                // The fit result is found by the name in the row's Fit cell. Ticking appends it to
                // the selection and unticking removes it, so tick order decides which fit is
                // primary.
                if (dgvFitResults.Rows[e.RowIndex].Cells["Selection"].Value.Equals(true))
                    m_SelectedFitResults.Add(m_FitDefinition.FitResults[dgvFitResults.Rows[e.RowIndex].Cells["Fit"].Value.ToString()]);
                else
                    m_SelectedFitResults.Remove(m_FitDefinition.FitResults[dgvFitResults.Rows[e.RowIndex].Cells["Fit"].Value.ToString()]);
                // Stays in the current view: a distribution graph keeps its display format, and
                // otherwise the PP button's check mark decides between the PP and QQ plots.
                if (pgcGraphControl.Graph.GraphType == GraphType.DistributionGraph)
                    // Refresh the graph to the most current selected selection
                    UpdateGraph(PDFResultsToDisplay.FitComparisonGraph, ((DistributionGraph) pgcGraphControl.Graph).DistributionDisplayFormat);
                else
                    UpdateGraph((btnPPPlot.Checked ? PDFResultsToDisplay.PPPlot : PDFResultsToDisplay.QQPlot));
            }
        }


        /// <summary>
        /// Commits a tick box click as soon as the mouse is released.
        /// </summary>
        private void dgvFitResults_OnCellMouseUp(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
        {
            if (e.ColumnIndex == dgvFitResults.Columns["Selection"].Index && e.RowIndex != -1)
            {
                // Force an explicit end-of-edit on the Checkbox column. This will cause the <<<<OnCellValueChange>>>> event
                // to fire, which is what we need to have happen inorder to trigger a re-draw for the graph.
                //
                // Without this code, the graph re-draw won't happen until the user clicks on/navigates away from
                // the currently selected cell; thus this code makes the control more responsive.
                dgvFitResults.EndEdit();
            }
        }


        /// <summary>
        /// Makes the menu items behave like radio buttons: the given item is checked and every
        /// other ToolStripMenuItem in the collection is unchecked. Separators are skipped by the
        /// type test.
        /// </summary>
        private void UpdateCheck(
            System.Windows.Forms.ToolStripMenuItem p_MenuItemToCheck, System.Windows.Forms.ToolStripItemCollection p_MenuItemCollection)
        {
            foreach (var item in p_MenuItemCollection)
            {
                if (item is System.Windows.Forms.ToolStripMenuItem)
                {
                    var itm = (System.Windows.Forms.ToolStripMenuItem) item;
                    if (itm.Equals(p_MenuItemToCheck))
                        itm.Checked = true;
                    else
                        itm.Checked = false;
                }
            }
        }


        /// <summary>
        /// Each export handler acts on whatever graph is currently shown.
        /// </summary>
        private void printGraphToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            pgcGraphControl.Graph.Print();
        }


        private void saveImageFileToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            // Uses the graph control's current size in pixels as the image size.
            pgcGraphControl.Graph.SaveImageFileQuery(pgcGraphControl.Width, pgcGraphControl.Height);
        }


        private void copyGraphToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            // Copies a metafile sized to the plot area's layout rectangle rather than to the whole
            // control.
            pgcGraphControl.Graph.CopyToClipoard(ImageClipboardFormat.Metafile, false,
                pgcGraphControl.Graph.PlotArea.LayoutRectangle.Width,
                pgcGraphControl.Graph.PlotArea.LayoutRectangle.Height, false);
        }


        private void btnGraphOptions_Click(object sender, EventArgs e)
        {
            // Opens the graph's options dialog, passing this control's Container.
            pgcGraphControl.Graph.ShowOptionsDialogInContext(this.Container);
        }

        /// <summary>
        /// Clicked by user, calls current automatic/pdf/cdf  menu option.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuDistributionType_Click(object sender, System.EventArgs e)
        {
            // Acts only while a distribution graph is shown; on a PP or QQ plot, clicking the
            // button itself does nothing.
            if (this.pgcGraphControl.Graph.GraphType != GraphType.DistributionGraph) return;
            // Replays the click of the checked format item, which redraws the fit comparison in
            // that format.
            foreach (var item in this.menuDistributionType.DropDownItems)
            {
                if (!(item is System.Windows.Forms.ToolStripMenuItem)) continue;
                if (((System.Windows.Forms.ToolStripMenuItem)item).Checked)
                    ((System.Windows.Forms.ToolStripMenuItem)item).PerformClick();
            }
        }


        /// <summary>
        /// Each format item checks itself with UpdateCheck and redraws the fit comparison in its
        /// format; this one uses the default Automatic format.
        /// </summary>
        private void automaticToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            UpdateCheck((System.Windows.Forms.ToolStripMenuItem) sender, menuDistributionType.DropDownItems);
            UpdateGraph(PDFResultsToDisplay.FitComparisonGraph);
        }

        private void probabilityDensityToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            UpdateCheck((System.Windows.Forms.ToolStripMenuItem) sender, menuDistributionType.DropDownItems);
            // Redraws the fit comparison as a probability density.
            UpdateGraph(PDFResultsToDisplay.FitComparisonGraph, DistributionDisplayFormat.ProbabilityDensity);
        }


        private void relativeFrequencyToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            UpdateCheck((System.Windows.Forms.ToolStripMenuItem) sender, menuDistributionType.DropDownItems);
            // Redraws the fit comparison as relative frequencies.
            UpdateGraph(PDFResultsToDisplay.FitComparisonGraph, DistributionDisplayFormat.RelativeFrequency);
        }


        private void discreteProbabilityToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            UpdateCheck((System.Windows.Forms.ToolStripMenuItem) sender, menuDistributionType.DropDownItems);
            // This item is enabled only for discrete input, as set in UpdateGraph.
            UpdateGraph(PDFResultsToDisplay.FitComparisonGraph, DistributionDisplayFormat.DiscreteProbability);
        }


        private void cumulativeAscendingToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            UpdateCheck((System.Windows.Forms.ToolStripMenuItem) sender, menuDistributionType.DropDownItems);
            // Redraws the fit comparison as an ascending cumulative curve.
            UpdateGraph(PDFResultsToDisplay.FitComparisonGraph, DistributionDisplayFormat.CumulativeAscending);
        }

        private void cumulativeDescendingToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            UpdateCheck((System.Windows.Forms.ToolStripMenuItem) sender, menuDistributionType.DropDownItems);
            // Redraws the fit comparison as a descending cumulative curve.
            UpdateGraph(PDFResultsToDisplay.FitComparisonGraph, DistributionDisplayFormat.CumulativeDescending);
        }

        /// <summary>
        /// UpdateGraph sets the PP button's check mark, which the grid handler later reads.
        /// </summary>
        private void btnPPPlot_Click(object sender, System.EventArgs e)
        {
            UpdateGraph(PDFResultsToDisplay.PPPlot);
        }


        /// <summary>
        /// This button is disabled for discrete input in InitializeControls, so the QQ plot is
        /// drawn only for continuous fits.
        /// </summary>
        private void btnQQPlot_Click(object sender, System.EventArgs e)
        {
            UpdateGraph(PDFResultsToDisplay.QQPlot);
        }
    }
}
