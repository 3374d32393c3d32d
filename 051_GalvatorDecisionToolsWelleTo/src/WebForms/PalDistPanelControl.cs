/*
 * Keeps an editable distribution formula in view state as Text and shows it as a formula bar, a
 * function drop-down, up to five parameter rows, truncation and shift rows, and a graph, all
 * inside one update panel. InitializeComponent builds the child tree and wires each edit control
 * to a handler and an async trigger. Each handler rebuilds or takes a formula and assigns it to
 * Text. The Text setter calls DataBind, and OnDataBinding calls SetDistributionFunctionToControls,
 * which parses the formula and refills the rows by reflecting over the parsed distribution's
 * properties. The property setters that change Text also go through this path.
 * SetDistributionFunctionToControls writes FunctionType and IsDate straight into view state so
 * that it does not re-enter their setters.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Web.UI.WebControls;
using Galvator.DT.Graphing;
using Galvator.DecisionTools.RiskCustomRuntime;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;

namespace Galvator.DecisionTools.WelleTo.WebForms
{
    /// <summary>
    /// A set of variables and methods that may be used by this control and related data source controls.
    /// </summary>
    public partial class PalDistPanelControl : System.Web.UI.WebControls.CompositeControl
    {
        #region Constants
        /// <summary>
        /// The number of title rows in the DistPanel.
        /// </summary>
        private const int NumberOfFixedRows = 3;

        /// <summary>
        /// The maximum number of distribution arguments permitted in the DistPanel.
        /// </summary>
        private const int MaxNumberOfDistArgs = 5;

        /// <summary>
        /// The maximum number of truncation arguments permitted in the DistPanel.
        /// </summary>
        private const int MaxNumberOfTruncArgs = 2;

        /// <summary>
        /// The default width of a DistPanel cell.
        /// </summary>
        private const int DefaultCellWidth = 100;

        /// <summary>
        /// The default height of a DistPanel cell.
        /// </summary>
        private const int DefaultCellHeight = 20;
        #endregion

        #region DistSupportedCategory Property
        /// <summary>
        /// Tells whether this DistPanel should display all distributions or only discrete distributions.
        /// </summary>
        [System.ComponentModel.Category("Behavior")]
        [System.ComponentModel.DisplayName("DistributionSupportedCategory")]
        [System.ComponentModel.Description("The category to filter distribution list.")]
        [System.ComponentModel.DefaultValue(PDPDistributionCategory.PDPAllDistributions)]
        public PDPDistributionCategory DistributionSupportedCategory
        {
            // An unset view-state entry reads as PDPAllDistributions, so the getter never returns
            // null even before any assignment.
            get
            {
                object v = this.ViewState["DistributionSupportedCategory"];
                if (null != v)
                {
                    return (PDPDistributionCategory)v;
                }
                return PDPDistributionCategory.PDPAllDistributions;
            }
            set
            {
                // The second test lets the first explicit assignment through even when it equals
                // the default, so that first assignment always stores the value and resets
                // FunctionType. Assigning the same stored value again does nothing.
                if (this.DistributionSupportedCategory != value || null == this.ViewState["DistributionSupportedCategory"])
                {
                    // Clearing ChildControlsCreated makes the next EnsureChildControls run
                    // InitializeComponent again, which reads this property to fill the function
                    // drop-down. Without it the list would keep the old category's items.
                    this.ChildControlsCreated = false;
                    this.ViewState["DistributionSupportedCategory"] = value;
                    // The FunctionType setter rewrites Text, and the Text setter calls DataBind.
                    // For example, switching to PDPDiscreteDistributions leaves Text holding
                    // Binomial's default definition merged into the previous formula.
                    this.FunctionType = (value == PDPDistributionCategory.PDPDiscreteDistributions) ?
                        FitLibDistributionID.Binomial.ToString() : FitLibDistributionID.Normal.ToString();
                }
            }
        }
        #endregion

        #region FunctionType Property
        /// <summary>
        /// The FunctionType argument.
        /// </summary>
        [System.ComponentModel.Category("Behavior")]
        [System.ComponentModel.DisplayName("FunctionType")]
        [System.ComponentModel.Description("The function type associated to this control.")]
        public string FunctionType
        {
            // Reads the stored type name. When nothing is stored yet, the getter derives a default
            // from the category instead.
            get
            {
                object v = this.ViewState["FunctionType"];
                if (null != v)
                {
                    return (String)v;
                }
                else
                {
                    // Uses the same defaults as the DistributionSupportedCategory setter, so an
                    // unset FunctionType and a freshly set category agree: Binomial for discrete,
                    // Normal otherwise.
                    return (this.DistributionSupportedCategory == PDPDistributionCategory.PDPDiscreteDistributions) ?
                        FitLibDistributionID.Binomial.ToString() : FitLibDistributionID.Normal.ToString();
                }
            }
            set
            {
                FitLibDistributionID newDistributionType;
                // The parse ignores case. A name that does not parse is dropped without any change
                // to view state or Text.
                if (Enum.TryParse(value, true, out newDistributionType))
                {
                    // Stores the enum's own spelling, so an input of "normal" is stored and later
                    // compared as "Normal".
                    this.ViewState["FunctionType"] = newDistributionType.ToString();
                    // The default definition depends on IsDate, so a date panel gets date-style
                    // defaults for the new type.
                    string defaultDistributionFormula = Utilities.DefaultDistributionDefinition(newDistributionType, this.IsDate);
                    // Merges the new type's default formula into the current Text instead of
                    // replacing it outright. The null third argument is passed through unchanged.
                    string distributionFormula = RiskCustomRuntime.Utilities
                        .UpdateAtRiskDistribution(this.Text, defaultDistributionFormula, null);
                    // The Text setter rebinds the panel even when the merged result equals the old
                    // text.
                    this.Text = distributionFormula;
                }
            }
        }
        #endregion

        #region ShowSymbolsAsArgumentNames
        /// <summary>
        /// Tells whether to show distribution argument names using the conventional symbol set.
        /// </summary>
        [System.ComponentModel.Category("Appearance")]
        [System.ComponentModel.DisplayName("ShowSymbolsAsArgumentNames")]
        [System.ComponentModel.Description("Tells whether to show distribution parameters as symbols.")]
        public bool ShowSymbolsAsArgumentNames
        {
            get
            {
                object v = this.ViewState["ShowSymbolsAsArgumentNames"];
                // A missing entry reads as false. The cast assumes anything stored under this key
                // is a bool.
                return (null != v && (bool)v);
            }
            set
            {
                if (this.ShowSymbolsAsArgumentNames != value)
                {
                    this.ViewState["ShowSymbolsAsArgumentNames"] = value;
                    // Assigning Text to itself raises no TextChanged because the value is
                    // unchanged, but the setter still calls DataBind, so the labels are redrawn
                    // with or without symbols.
                    this.Text = this.Text;
                }
            }
        }
        #endregion

        #region DistPanel Formula Bar
        /// <summary>
        /// Tells whether to show the DistPanel Formula Bar.
        /// </summary>
        [System.ComponentModel.Category("Appearance")]
        [System.ComponentModel.DisplayName("ShowFormulaBar")]
        [System.ComponentModel.Description("Tells whether to show the formula bar.")]
        public bool ShowFormulaBar
        {
            get
            {
                object v = this.ViewState["ShowFormulaBar"];
                // A missing entry reads as false, so the formula bar row is hidden until this is
                // set.
                return (null != v && (bool)v);
            }
            set
            {
                if (this.ShowFormulaBar != value)
                {
                    this.ViewState["ShowFormulaBar"] = value;
                    // Same self-assignment as for symbols: it triggers a rebind, which sets the
                    // visibility of the formula bar row from this flag.
                    this.Text = this.Text;
                }
            }
        }

        #endregion

        #region IsDate Property
        /// <summary>
        /// Tells whether to show distribution parameters as dates.
        /// </summary>
        [System.ComponentModel.Category("Data")]
        [System.ComponentModel.DisplayName("IsDate")]
        [System.ComponentModel.Description("Tells whether to show distribution parameters and graph in date format.")]
        public bool IsDate
        {
            get
            {
                object v = this.ViewState["IsDate"];
                // A missing entry reads as false, meaning parameters and graph use numbers rather
                // than dates.
                return (null != v && (bool)v);
            }
            set
            {
                FitLibDistributionID distributionType;
                // Nothing changes unless the flag really flips and FunctionType parses as a known
                // distribution type.
                if (this.IsDate != value && Enum.TryParse(this.FunctionType, true, out distributionType))
                {
                    // The flag is stored before Text is assigned, so the rebind triggered by the
                    // Text setter already sees the new value.
                    this.ViewState["IsDate"] = value;
                    // Text is replaced by the type's default definition for the new date mode, not
                    // merged, so any parameter values the user entered are discarded.
                    this.Text = Utilities.DefaultDistributionDefinition(distributionType, value);
                }
            }
        }
        #endregion

        #region Text Property
        /// <summary>
        /// The Text argument.
        /// </summary>
        [System.ComponentModel.Category("Data")]
        [System.ComponentModel.DisplayName("Text")]
        [System.ComponentModel.Description("The string associated to the control.")]
        public string Text
        {
            get
            {
                // Returns null until a value is set. SetDistributionFunctionToControls treats
                // null, empty and whitespace text as nothing to show.
                return (string)this.ViewState["Text"];
            }
            set
            {
                // String equality is by value, so assigning the same formula again raises no
                // event.
                if (this.Text != value)
                {
                    this.ViewState["Text"] = value;
                    // Listeners run after the new value is stored, so reading Text inside a
                    // handler already gives the new formula.
                    if (null != this.TextChanged)
                    {
                        this.TextChanged(this, new EventArgs());
                    }
                }
                // Runs on every assignment, even an unchanged one. The property setters above rely
                // on this to force a refresh.
                this.DataBind();
            }
        }

        /// <summary>
        /// An event raised whenever the Text property has changed.
        /// </summary>
        public event EventHandler TextChanged;
        #endregion

        #region Custom User Session ID Property
        /// <summary>
        /// The CUSTOM_USER_SESSION_ID of the DistPanel object.
        /// </summary>
        [System.ComponentModel.Category("Data")]
        [System.ComponentModel.DisplayName("CustomUserSessionID")]
        [System.ComponentModel.Description("The session ID associated to the control.")]
        public string CustomUserSessionID
        {
            get
            {
                // Passed to RiskDistribution.TryParse as the first argument on every rebind. It is
                // null until set.
                return (string)this.ViewState["CustomUserSessionID"];
            }
            set
            {
                // Stored as given with no validation and no rebind.
                this.ViewState["CustomUserSessionID"] = value;
            }
        }
        #endregion

        #region GraphControl Property
        /// <summary>
        /// The GraphControl .
        /// </summary>
        [System.ComponentModel.Category("Appearance")]
        [System.ComponentModel.DisplayName("GraphControl")]
        [System.ComponentModel.Description("The graph object associated to the control.")]
        public PalGraphControl GraphControl
        {
            get
            {
                // Builds the child tree on first access, so the graph control returned is never
                // null after this call.
                this.EnsureChildControls();
                return this.pdgGraphControl;
            }
        }
        #endregion

        #region Utility Functions
        /// <summary>
        /// Initializes the components of this control.
        /// </summary>
        private void InitializeComponent()
        {
            this.Controls.Clear();
            
            // Check the control's Width and Height. Set them if undefined
            this.Width = this.Width.IsEmpty ? Unit.Pixel(600) : this.Width;
            this.Height = this.Height.IsEmpty ? Unit.Pixel(460) : this.Height;

            // Initialize the Main Panel.
            this.upMainPanel = new System.Web.UI.UpdatePanel();
            this.upMainPanel.UpdateMode = System.Web.UI.UpdatePanelUpdateMode.Conditional;
            this.upMainPanel.ClientIDMode = System.Web.UI.ClientIDMode.AutoID;
            this.upMainPanel.ID = "upMainPanel";
            this.upMainPanel.ChildrenAsTriggers = true;
            this.upMainPanel.Unload += OnUpdatePanelUnload;

            // Initialize the DistPanel Formula Bar.
            this.lblFormula = new Label();
            this.lblFormula.ID = "lblDistributionFunction";
            this.lblFormula.Text = "Formula";
            this.txtFormula = new TextBox();
            this.txtFormula.ID = "txtDistributionFunction";
            
            // Initialize the Graph control.
            this.pdgGraphControl = new PalGraphControl();
            this.pdgGraphControl.ID = "pgcGraph";
            this.pdgGraphControl.Graph = new DistributionGraph(GraphUsage.Normal, LanguageID.English, String.Empty);

            // Initialize the Main Table and Settings Table.
            this.tblMainPanel = new Table();
            tblMainPanel.Width = Unit.Percentage(100);
            tblMainPanel.Height = Unit.Percentage(100);
            tblMainPanel.CellPadding = 0;
            tblMainPanel.CellSpacing = 0;
            this.tblSettings = new Table();
            tblSettings.Width = Unit.Percentage(100);
            tblSettings.CellPadding = 0;
            tblSettings.CellSpacing = 0;

            // Initialize the Distribution Function controls.
            this.lblFunction = new Label();
            this.lblFunction.ID = "lblFunction";
            this.lblFunction.Text = "Function";
            this.lblParameters = new Label();
            this.lblParameters.ID = "lblParameters";
            this.lblParameters.Text = "Parameters";
            this.ddlFunction = new DropDownList();
            this.ddlFunction.ID = "ddlFunction";
            foreach (var distributionType in Utilities.DefaultDistributionList(this.DistributionSupportedCategory, true))
            {
                if (distributionType != FitLibDistributionID.DUniform)
                {
                    this.ddlFunction.Items.Add(distributionType.ToString());
                }
            }
            this.ddlParameters = new DropDownList();
            this.ddlParameters.ID = "ddlParameters";
            this.ddlParameters.Items.Add("Standard");
            this.ddlParameters.Items.Add("Alternate");
            this.ddlParameters.Enabled = false;

            // Initialize the parameter labels and text boxes.
            this.lblP0 = new Label(); this.lblP0.ID = "lblP0"; this.lblP0.Text = "lblP0";
            this.lblP1 = new Label(); this.lblP1.ID = "lblP1"; this.lblP1.Text = "lblP1";
            this.lblP2 = new Label(); this.lblP2.ID = "lblP2"; this.lblP2.Text = "lblP2";
            this.lblP3 = new Label(); this.lblP3.ID = "lblP3"; this.lblP3.Text = "lblP3";
            this.lblP4 = new Label(); this.lblP4.ID = "lblP4"; this.lblP4.Text = "lblP4";
            this.txtP0 = new TextBox(); this.txtP0.ID = "txtP0";
            this.txtP1 = new TextBox(); this.txtP1.ID = "txtP1";
            this.txtP2 = new TextBox(); this.txtP2.ID = "txtP2";
            this.txtP3 = new TextBox(); this.txtP3.ID = "txtP3";
            this.txtP4 = new TextBox(); this.txtP4.ID = "txtP4";

            // If the distribution is truncated (or modified in general), the following controls are showed.
            this.lblShift = new Label(); this.lblShift.ID = "lblShift"; this.lblShift.Text = "Shift";
            this.lblTruncMin = new Label(); this.lblTruncMin.ID = "lblTruncMin"; this.lblTruncMin.Text = "Trunc. Min";
            this.lblTruncMax = new Label(); this.lblTruncMax.ID = "lblTruncMax"; this.lblTruncMax.Text = "Trunc. Max";
            this.txtShift = new TextBox(); this.txtShift.ID = "txtShift";
            this.txtTruncMin = new TextBox(); this.txtTruncMin.ID = "txtTruncMin";
            this.txtTruncMax = new TextBox(); this.txtTruncMax.ID = "txtTruncMax";

            // Add control rows in the Settings Table.
            AddControlsToTable(this.tblSettings, this.lblFunction, this.ddlFunction);
            AddControlsToTable(this.tblSettings, this.lblParameters, this.ddlParameters);
            AddControlsToTable(this.tblSettings, null, null);
            AddControlsToTable(this.tblSettings, this.lblP0, this.txtP0);
            AddControlsToTable(this.tblSettings, this.lblP1, this.txtP1);
            AddControlsToTable(this.tblSettings, this.lblP2, this.txtP2);
            AddControlsToTable(this.tblSettings, this.lblP3, this.txtP3);
            AddControlsToTable(this.tblSettings, this.lblP4, this.txtP4);
            AddControlsToTable(this.tblSettings, this.lblTruncMin, this.txtTruncMin);
            AddControlsToTable(this.tblSettings, this.lblTruncMax, this.txtTruncMax);
            AddControlsToTable(this.tblSettings, this.lblShift, this.txtShift);

            // Add control rows in the Main Table.
            AddControlsToTable(this.tblMainPanel, this.lblFormula, this.txtFormula);
            AddControlsToTable(this.tblMainPanel, this.tblSettings, null, this.pdgGraphControl);

            // Add Main Table in Update Panel Container.
            this.upMainPanel.ContentTemplateContainer.Controls.Add(this.tblMainPanel);

            // Add Update Panel to DistPanel Controls.
            this.Controls.Add(this.upMainPanel);
        }

        /// <summary>
        /// Add control to distribution panel.
        /// </summary>
        /// <param name="table">The table to add control.</param>
        /// <param name="ctrl1">The first control added in new cell.</param>
        /// <param name="ctrl2">The second control added in the same cell with the first one.</param>
        /// <param name="ctrl3">The third control added in the last cell.</param>
        private void AddControlsToTable(Table table, System.Web.UI.Control ctrl1, System.Web.UI.Control ctrl2, 
            System.Web.UI.Control ctrl3 = null)
        {
            // Each call appends one row with up to three cells. The third cell is attached only
            // when ctrl3 is given, and the second only when ctrl2 is given.
            var row = new System.Web.UI.WebControls.TableRow();
            var cell1 = new System.Web.UI.WebControls.TableCell();
            var cell2 = new System.Web.UI.WebControls.TableCell();
            var cell3 = new System.Web.UI.WebControls.TableCell();

            // Set cells properties.
            cell1.Width = Unit.Pixel(DefaultCellWidth);
            // Label and input cells share DefaultCellWidth, so the label and value columns line up
            // across rows.
            cell2.Width = Unit.Pixel(DefaultCellWidth);
            // The third cell takes the remaining width. Only the main table's settings row uses
            // it, to hold the graph beside the settings table.
            cell3.Width = Unit.Percentage(100);
            cell1.VerticalAlign = VerticalAlign.Top;
            cell2.VerticalAlign = VerticalAlign.Top;
            cell3.VerticalAlign = VerticalAlign.Top;
            cell1.HorizontalAlign = HorizontalAlign.Left;
            cell2.HorizontalAlign = HorizontalAlign.Left;
            cell3.HorizontalAlign = HorizontalAlign.Left;

            // Fill in the first cell.
            if (ctrl1 is Label)
            {
                ((ctrl1 as Label)).Width = cell1.Width;
                // Labels are sized to the cell width so that every label in the column gets the
                // same width.
                cell1.Controls.Add(ctrl1);
            }
            else if (null == ctrl1) // Draw an empty divider.
            {
                // A null first control draws a one-pixel gray divider across both columns. In the
                // settings table this is the third header row, after function and parameters,
                // which is why NumberOfFixedRows is 3.
                cell1.Height = Unit.Pixel(1);
                cell1.BackColor = System.Drawing.Color.Gray;
                cell1.ColumnSpan = 2;
            }
            else // Any other control (like the tblSettings table) fills in the first cell.
            {
                // With no second control the first cell spans both columns. A value of 0 is the
                // TableCell default and renders no colspan attribute.
                cell1.ColumnSpan = (null == ctrl2) ? 2 : 0;
                cell1.Controls.Add(ctrl1);
            }

            // Fill in the second cell.
            if (ctrl2 is TextBox)
            {
                // The formula bar text box is picked out by its ID. It spans two columns, is
                // multi-line, and its edits go to OnFormulaChanged.
                if (ctrl2.ID.Equals("txtDistributionFunction"))
                {
                    // Two columns at full width let the formula take the whole row above the
                    // settings and graph.
                    cell2.ColumnSpan = 2;
                    cell2.Width = Unit.Percentage(100);
                    (ctrl2 as TextBox).TextMode = TextBoxMode.MultiLine;
                    (ctrl2 as TextBox).TextChanged += OnFormulaChanged;
                    (ctrl2 as TextBox).Width = cell2.Width;
                }
                else
                {
                    (ctrl2 as TextBox).TextChanged += OnParameterValueChanged;
                    (ctrl2 as TextBox).Width = Unit.Pixel((int)cell2.Width.Value - 4);
                }
                (ctrl2 as TextBox).AutoPostBack = true;
                // Every text box gets AutoPostBack and an async trigger, so each edit posts back
                // through the update panel rather than reloading the whole page.
                this.AddTriggerToUpdatePanel(ctrl2);
            }
            else if (ctrl2 is DropDownList)
            {
                // Matched by ID prefix. The "ddlP" branch also matches "ddlParameters", so the
                // parameters drop-down is wired to OnParameterValueChanged.
                if (ctrl2.ID.StartsWith("ddlFunction"))
                {
                    (ctrl2 as DropDownList).SelectedIndexChanged += OnSelectedFunctionChanged;
                }
                else if (ctrl2.ID.StartsWith("ddlP"))
                {
                    (ctrl2 as DropDownList).SelectedIndexChanged += OnParameterValueChanged;
                }
                (ctrl2 as DropDownList).AutoPostBack = true;
                (ctrl2 as DropDownList).Width = cell2.Width;
                // Drop-downs also get AutoPostBack and a trigger, so a selection change posts back
                // asynchronously.
                this.AddTriggerToUpdatePanel(ctrl2);
            }

            // Add cells and control(s).
            row.Cells.Add(cell1);
            // A null second control adds no second cell. The first cell's column span covers that
            // column instead.
            if (null != ctrl2)
            {
                cell2.Controls.Add(ctrl2);
                row.Cells.Add(cell2);
            }
            // Only the main table's second row passes a third control, the graph.
            if (null != ctrl3)
            {
                cell3.Controls.Add(ctrl3);
                row.Cells.Add(cell3);
            }

            // Add row to table.
            row.TabIndex = Convert.ToInt16(table.Rows.Count);
            // TabIndex is set to the row's position before the row is added, so the first row gets
            // 0. GetDistributionFunctionFromControls compares it with NumberOfFixedRows to skip
            // the header rows.
            table.Rows.Add(row);
        }

        /// <summary>
        /// Add the given control to UpdatePanel triggers.
        /// </summary>
        /// <param name="ctrl">The control to add in triggers</param>
        private void AddTriggerToUpdatePanel(System.Web.UI.Control ctrl)
        {
            // One trigger per control, keyed by the control's ID.
            var trigger = new System.Web.UI.AsyncPostBackTrigger();
            trigger.ControlID = ctrl.ID;
            if (ctrl is TextBox)
            {
                // The event names match the server events wired in AddControlsToTable, TextChanged
                // for text boxes and SelectedIndexChanged for drop-downs.
                trigger.EventName = "TextChanged";
            }
            else if (ctrl is DropDownList)
            {
                trigger.EventName = "SelectedIndexChanged";
            }
            // Added to the panel's trigger list. Because the panel is Conditional, these triggers
            // decide which postbacks refresh it.
            this.upMainPanel.Triggers.Add(trigger);
        }

        /// <summary>
        /// Setting up the distribution function to the design controls
        /// </summary>
        /// <param name="p_DistributionFunction">The distribution function.</param>
        private void SetDistributionFunctionToControls(string p_DistributionFunction)
        {
            // Ensure that the child controls have been created.
            this.EnsureChildControls();
            // Runs after EnsureChildControls, so the controls exist even when there is no formula.
            // On empty input they keep whatever they last showed.
            if (string.IsNullOrWhiteSpace(p_DistributionFunction)) return;

            // Try to get a RiskDistribution object.
            RiskDistribution distribution = null;

            // The session ID is passed along with the formula. On failure only the graph's error
            // text is set, at the else branch.
            if (RiskDistribution.TryParse(this.CustomUserSessionID, p_DistributionFunction, ref distribution))
            {
                // Get distribution properties.
                var distAtts = distribution.GetType().GetProperties();
                // This separator joins array values and matches the one
                // GetDistributionFunctionFromControls uses, for example "," in en-US and ";" in
                // many European cultures.
                var listSeparator = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator;
                // Starts at -1 so the first increment gives 0, which matches lblP0/txtP0 and
                // settings row 3.
                short parameterIndex = -1;
                // Holds short.MinValue until a ParamType property resolves an argument index for
                // the ParamValue that follows it.
                short altParameterArgIndex = short.MinValue;

                // Get the distribution type from the distribution.
                FitLibDistributionID distributionType;
                // Removing "Alt" maps an alternate-parameter type name to its base type, so a name
                // such as XAlt parses as X. A type that still does not parse leaves the controls
                // untouched.
                if (!Enum.TryParse(distribution.DistributionType.ToString().Replace("Alt", ""), true, out distributionType))
                {
                    // If the the distribution type can't be parsed - return.
                    return;
                }

                // Set FunctionType + IsDate based on the distribution type.
                this.ViewState["FunctionType"] = distributionType.ToString();
                // Written to view state directly rather than through the setters, because those
                // setters rewrite Text and rebind, which would re-enter this method.
                this.ViewState["IsDate"] = distribution.IsDate;

                // Check if the given formula is alternative, and set the ParameterMode.
                var parameterMode = FitLibAltParameterMode.Standard;
                // The "AltD" prefix is tested first because every "AltD" formula also starts with
                // "Alt". For example "RiskNormalAltD(" takes this branch and never reaches the
                // plain Alt branch.
                if (p_DistributionFunction.StartsWith("Risk" + distributionType.ToString() + "AltD", StringComparison.OrdinalIgnoreCase))
                {
                    parameterMode = FitLibAltParameterMode.AlternateWithStdDev;
                    // Index 1 is the "Alternate" item added in InitializeComponent.
                    this.ddlParameters.SelectedIndex = 1;
                }
                else if (p_DistributionFunction.StartsWith("Risk" + distributionType.ToString() + "Alt", StringComparison.OrdinalIgnoreCase))
                {
                    parameterMode = FitLibAltParameterMode.Alternate;
                    // Plain alternate mode also selects "Alternate". Only parameterMode tells it
                    // apart from AltD.
                    this.ddlParameters.SelectedIndex = 1;
                }
                else
                {
                    // Index 0 is "Standard", chosen for any formula without an Alt prefix.
                    this.ddlParameters.SelectedIndex = 0;
                }

                // Set formula text box and function drop down.
                txtFormula.Text = p_DistributionFunction;
                // A DropDownList allows only one selected item, so the old selection is cleared
                // before the new one is marked.
                this.ddlFunction.ClearSelection();
                // The type may be missing from the drop-down items. FindByValue returns null for a
                // value that is not listed, and then nothing is selected.
                var functionItem = this.ddlFunction.Items.FindByValue(distributionType.ToString());
                if (null != functionItem) functionItem.Selected = true;

                // Show graph.
                DistributionGraph distGraph = distribution.Graph() as DistributionGraph;
                // Takes the first curve of the distribution's own graph.
                GraphCurve originalCurve = distGraph.Curves[0];
                // Curves are cleared first, so each rebind shows a single curve and curves from
                // earlier bindings do not pile up.
                this.pdgGraphControl.Graph.Curves.Clear();
                this.pdgGraphControl.Graph.Curves.AddEx(originalCurve.CurveType,
                    CurveClassification.Standard,
                    originalCurve.DataSource,
                    originalCurve.Description).AutomaticColor = originalCurve.AutomaticColor;
                // Copies date scaling from the distribution's graph, so a date distribution gets a
                // date-scaled X axis.
                this.pdgGraphControl.Graph.XAxis.DateScaling = distGraph.XAxis.DateScaling;
                
                // Clear parameters section.
                this.tblMainPanel.Rows[0].Visible = this.ShowFormulaBar;
                // Hides every row from index 3 onward: the five parameter rows, then truncation
                // min, truncation max and shift. The loop below makes visible again only the rows
                // this distribution uses.
                for (int r = NumberOfFixedRows; r < this.tblSettings.Rows.Count; r++)
                {
                    this.tblSettings.Rows[r].Visible = false;
                }

                // Update the parameters section to be visible, based on the distribution parameters.
                foreach (var property in distAtts)
                {
                    // A double property is either an alternate parameter type (ParamType...), its
                    // value (ParamValue...) or an ordinary numeric argument.
                    if (property.PropertyType == typeof(double)) // Value parameters
                    {
                        var valueString = property.GetValue(distribution, null).ToString();

                        // A ParamType property takes a new row. Its value is an integer code that
                        // names which argument the next ParamValue stands for.
                        if (property.Name.StartsWith("ParamType")) // Distribution types
                        {
                            parameterIndex++;
                            // The offset of 3 equals NumberOfFixedRows, so parameter indices 0 to
                            // 4 map to settings rows 3 to 7.
                            this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                            // Date usage is looked up with the alternate-parameter kind and the
                            // index resolved so far. The first time through that is still
                            // short.MinValue.
                            FitLibArgumentDateUsage argumentUsage = (this.IsDate) ?
                                RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.AlternateParameter, altParameterArgIndex) :
                                FitLibArgumentDateUsage.Standard;
                            // The label is built from the raw code string, not a property name.
                            Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, valueString,
                                distributionType, altParameterArgIndex, this.ShowSymbolsAsArgumentNames, argumentUsage);
                            
                            int intvalue =0;
                            // The code is turned into a name only when it is a defined member of
                            // RiskDistributionAltParamParameterType.
                            if (int.TryParse(valueString, out intvalue) && Enum.IsDefined(typeof(RiskDistributionAltParamParameterType), intvalue))
                            {
                                valueString = ((RiskDistributionAltParamParameterType)intvalue).ToString();  // Keep the part after the first "_".
                                // Taking the text after the first underscore turns a name such as
                                // "A_most_b" into "most_b", and the next line shortens it to "m.
                                // b". A name without an underscore gives IndexOf -1, so the whole
                                // name is kept.
                                valueString = valueString.Substring(valueString.IndexOf("_") + 1);
                                valueString = valueString.Replace("most_", "m. ");
                                // This resolves the argument index for the following ParamValue's
                                // date check, by updating altParameterArgIndex through ref.
                                RiskCustomRuntime.FitLib.PDFGetArgIndexWrapper(distributionType, valueString, ref altParameterArgIndex);
                            }
                            else
                            {
                                // -2 is stored for a code that is not a defined member, and the
                                // argument index for the next ParamValue is taken from it.
                                altParameterArgIndex = -2;   // Special value that will show as "(None)"
                            }
                        }
                        else if (property.Name.StartsWith("ParamValue")) // Value parameters
                        {
                            // ParamValue takes no new row. It fills txtP at the current
                            // parameterIndex, so it expects its ParamType to have come earlier in
                            // the reflected property order.
                            var dateUsage = (this.IsDate) ?
                                (int)RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.AlternateParameter, altParameterArgIndex) :
                                (int)FitLibArgumentDateUsage.Standard;
                            TextBox txtParameter = this.FindControl("txtP" + parameterIndex) as TextBox;
                            if (dateUsage == (int)FitLibArgumentDateUsage.Date)
                            {
                                // The double is shown as a date when the resolved argument is a
                                // date one.
                                Utilities.SetDateFormatToTextBox(txtParameter, System.Convert.ToDouble(valueString));
                            }
                            else
                            {
                                // Numeric values are shown with the full double range and a step
                                // of 0.1.
                                Utilities.SetNumberFormatToTextBox(txtParameter, System.Convert.ToDouble(valueString), 
                                    double.MinValue, double.MaxValue, 0.1);
                            }
                        }
                        else
                        {
                            // Any other double is a plain numeric argument. Its row index is also
                            // passed as the argument index for date usage and label naming.
                            parameterIndex++;
                            this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                            FitLibArgumentDateUsage argumentUsage = (this.IsDate) ?
                                RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.Numeric, parameterIndex) :
                                FitLibArgumentDateUsage.Standard;
                            Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, property.Name,
                                distributionType, parameterIndex, this.ShowSymbolsAsArgumentNames, argumentUsage);
                            
                            TextBox txtParameter = this.FindControl("txtP" + parameterIndex) as TextBox;
                            // The text box format follows the date usage found for this argument
                            // index.
                            if (argumentUsage == FitLibArgumentDateUsage.Date)
                            {
                                Utilities.SetDateFormatToTextBox(txtParameter, System.Convert.ToDouble(valueString));
                            }
                            else
                            {
                                Utilities.SetNumberFormatToTextBox(txtParameter, System.Convert.ToDouble(valueString), double.MinValue, 
                                    double.MaxValue, 0.1);
                            }
                        }
                    }
                    else if (property.PropertyType.IsArray) // Array parameters
                    {
                        // Array properties also take one row each, with the whole array shown as a
                        // single line of text.
                        parameterIndex++;
                        this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                        var arrayValue = (double[])property.GetValue(distribution, null);
                        // A name ending in "_X" is array 0 for date usage and any other name is
                        // array 1. For example, a property "Values_X" checks date usage of array
                        // 0.
                        int arrayIndex = (property.Name.EndsWith("_X")) ? 0 : 1;
                        FitLibArgumentDateUsage argumentUsage = (this.IsDate) ?
                            RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.DataArray, (short)arrayIndex) :
                            FitLibArgumentDateUsage.Standard;

                        Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, property.Name,
                            distributionType, parameterIndex, this.ShowSymbolsAsArgumentNames, argumentUsage);
                        TextBox txtParameter = this.FindControl("txtP" + parameterIndex) as TextBox;
                        // Set to single line so that GetDistributionFunctionFromControls, which
                        // only converts dates in single-line or date-time boxes, handles this box.
                        txtParameter.TextMode = TextBoxMode.SingleLine;
                        if (argumentUsage == FitLibArgumentDateUsage.Date) // Date vector as string (dd-mmm-yyyy).
                        {
                            // Each value is formatted with "G" one by one before the list is
                            // joined.
                            var dateArray = (from x in arrayValue
                                             select (RiskCustomRuntime.Utilities.ConvertToDateFormat(x, "G"))).ToArray();
                            txtParameter.Text = RiskCustomRuntime.Utilities.VectorToString(dateArray, listSeparator);
                        }
                        else // Double --> string.
                        {
                            // Numbers are joined with the culture's list separator, for example 1,
                            // 2 and 3 become "1,2,3" in en-US.
                            txtParameter.Text = RiskCustomRuntime.Utilities.VectorToString(arrayValue, listSeparator);
                        }
                    }
                    else if (property.PropertyType == typeof(RiskDistribution))
                    {
                        // A nested distribution argument is shown as its own function text in a
                        // single-line box.
                        parameterIndex++;
                        this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                        Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, property.Name,
                            distributionType, parameterIndex, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        TextBox txtParameter = this.FindControl("txtP" + parameterIndex) as TextBox;
                        var parameterDistribution = (RiskDistribution)property.GetValue(distribution, null);
                        txtParameter.TextMode = TextBoxMode.SingleLine;
                        // Formats the nested distribution with "G" and true, the format string
                        // also used for dates above.
                        txtParameter.Text = parameterDistribution.ToAtRISKFunction("G", true);
                    }
                    else if (property.PropertyType == typeof(int))
                    {
                        // Integer arguments get a row of their own and can still be dates when
                        // IsDate is set.
                        parameterIndex++;
                        this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                        int intValue = Convert.ToInt32(property.GetValue(distribution, null));
                        FitLibArgumentDateUsage argumentUsage = (this.IsDate) ?
                            RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.Numeric, parameterIndex) :
                            FitLibArgumentDateUsage.Standard;
                        Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, property.Name,
                            distributionType, parameterIndex, this.ShowSymbolsAsArgumentNames, argumentUsage);
                        TextBox txtParameter = this.FindControl("txtP" + parameterIndex) as TextBox;
                        if (argumentUsage == FitLibArgumentDateUsage.Date)
                        {
                            Utilities.SetDateFormatToTextBox(txtParameter, intValue);
                        }
                        else
                        {
                            // Integer values use the full Int32 range and a step of 1.
                            Utilities.SetNumberFormatToTextBox(txtParameter, intValue, Int32.MinValue, 
                                Int32.MaxValue, 1);
                        }
                    }
                    else if (property.PropertyType == typeof(RiskResampleSamplingMethod))
                    {
                        // The sampling-method enum is shown as its integer value and is never
                        // treated as a date.
                        parameterIndex++;
                        this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                        int intValue = Convert.ToInt32(property.GetValue(distribution, null));
                        Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, property.Name,
                            distributionType, parameterIndex, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        // The bounds come from the enum's smallest and largest defined values, so
                        // the box allows exactly that numeric range.
                        Utilities.SetNumberFormatToTextBox(this.FindControl("txtP" + parameterIndex) as TextBox, intValue,
                            Enum.GetValues(typeof(RiskResampleSamplingMethod)).Cast<Int32>().Min(),
                            Enum.GetValues(typeof(RiskResampleSamplingMethod)).Cast<Int32>().Max(), 1);
                    }
                    else if (property.PropertyType == typeof(short))
                    {
                        // Short arguments are bounded by the Int16 range with a step of 1 and are
                        // never treated as dates.
                        parameterIndex++;
                        this.tblSettings.Rows[parameterIndex + 3].Visible = true;
                        int intValue = Convert.ToInt32(property.GetValue(distribution, null));
                        Utilities.SetNameFormatToLabel(this.FindControl("lblP" + parameterIndex) as Label, property.Name,
                            distributionType, parameterIndex, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        Utilities.SetNumberFormatToTextBox(this.FindControl("txtP" + parameterIndex) as TextBox, intValue,
                            Int16.MinValue, Int16.MaxValue, 1);
                    }
                }
                
                // Update the truncation controls.
                if (distribution.Modifiers.m_DefaultsModified)
                {
                    // Determine whether distribution has been truncated (double.NaN means that the curve is not truncated).
                    if (!double.IsNaN(distribution.Modifiers.TruncationMinX) ||
                        !double.IsNaN(distribution.Modifiers.TruncationMaxX))
                    {
                        // Rows 8 and 9, that is 3 + 5 and 3 + 5 + 1, hold truncation min and max.
                        // Both are shown whenever either bound is set.
                        this.tblSettings.Rows[NumberOfFixedRows + MaxNumberOfDistArgs].Visible = true;
                        this.tblSettings.Rows[NumberOfFixedRows + MaxNumberOfDistArgs + 1].Visible = true;
                        // Both truncation labels share the date usage of truncation argument 0.
                        var argumentUsage = (this.IsDate) ?
                            RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.Truncation, (short)0) :
                            FitLibArgumentDateUsage.Standard;
                        // The plain labels are written again here because the percentile branch
                        // may have left them ending in " P".
                        Utilities.SetNameFormatToLabel(this.lblTruncMin, "Trunc. Min", 
                            distributionType, -1, this.ShowSymbolsAsArgumentNames, argumentUsage);
                        Utilities.SetNameFormatToLabel(this.lblTruncMax, "Trunc. Max", 
                            distributionType, -1, this.ShowSymbolsAsArgumentNames, argumentUsage);
                        // Both bounds are shown in the same format, dates or numbers.
                        if (argumentUsage == FitLibArgumentDateUsage.Date)
                        {
                            Utilities.SetDateFormatToTextBox(this.txtTruncMin, distribution.Modifiers.TruncationMinX);
                            Utilities.SetDateFormatToTextBox(this.txtTruncMax, distribution.Modifiers.TruncationMaxX);
                        }
                        else
                        {
                            Utilities.SetNumberFormatToTextBox(this.txtTruncMin, distribution.Modifiers.TruncationMinX, 
                                double.MinValue, double.MaxValue, 0.1);
                            Utilities.SetNumberFormatToTextBox(this.txtTruncMax, distribution.Modifiers.TruncationMaxX, 
                                double.MinValue, double.MaxValue, 0.1);
                        }
                        
                    }
                    // Percentile truncation is present when the lower P is above 0 or the upper P
                    // is below 1. If X truncation was also found above, this branch runs second
                    // and its labels and values replace those.
                    if ((distribution.Modifiers.TruncationMinP > 0) || (distribution.Modifiers.TruncationMaxP < 1))
                    {
                        // The same two rows hold percentile bounds. Only the label suffix tells
                        // the two kinds apart later.
                        this.tblSettings.Rows[NumberOfFixedRows + MaxNumberOfDistArgs].Visible = true;
                        this.tblSettings.Rows[NumberOfFixedRows + MaxNumberOfDistArgs + 1].Visible = true;
                        // A label ending in "P" makes GetDistributionFunctionFromControls emit
                        // RiskTruncateP instead of RiskTruncate.
                        Utilities.SetNameFormatToLabel(this.lblTruncMin, "Trunc. Min P", 
                            distributionType, -1, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        Utilities.SetNameFormatToLabel(this.lblTruncMax, "Trunc. Max P", 
                            distributionType, -1, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        // Percentile bounds are always plain numbers and never dates.
                        Utilities.SetNumberFormatToTextBox(this.txtTruncMin, distribution.Modifiers.TruncationMinP, 
                            double.MinValue, double.MaxValue, 0.1);
                        Utilities.SetNumberFormatToTextBox(this.txtTruncMax, distribution.Modifiers.TruncationMaxP, 
                            double.MinValue, double.MaxValue, 0.1);
                    }
                    
                    // Determine whether the distribution has been shifted (a shift other than the default one).
                    if (distribution.Modifiers.Shift != RiskCustomRuntime.RskLib.PdfDistModifiers.DefaultShift())
                    {
                        // Row 10, that is 3 + 5 + 2, is the shift row. It is shown only for a
                        // shift other than the default.
                        this.tblSettings.Rows[NumberOfFixedRows + MaxNumberOfDistArgs + 2].Visible = true;
                        // The shift's date usage is looked up as shift argument 0.
                        var argumentUsage = (this.IsDate) ?
                            RiskCustomRuntime.Utilities.DetermineDateUsage(distributionType, parameterMode, RiskDistributionParameterType.Shift, (short)0) :
                            FitLibArgumentDateUsage.Standard;
                        Utilities.SetNameFormatToLabel(this.lblShift, "Shift", 
                            distributionType, -1, this.ShowSymbolsAsArgumentNames, argumentUsage);
                        if (argumentUsage == FitLibArgumentDateUsage.Date)
                        {
                            // A date shift is shown in date form. Otherwise it is a number with a
                            // step of 0.1.
                            Utilities.SetDateFormatToTextBox(this.txtShift, distribution.Modifiers.Shift);
                        }
                        else
                        {
                            Utilities.SetNumberFormatToTextBox(this.txtShift, distribution.Modifiers.Shift,
                            double.MinValue, double.MaxValue, 0.1);
                        }
                    }
                }
            }
            else
            {
                // On a failed parse the graph shows this text, and every other control keeps what
                // it showed before.
                this.pdgGraphControl.Graph.CustomErrorText = "Unable to graph distribution";
            }
        }
        
        /// <summary>
        /// Getting the distribution function from all control values.
        /// </summary>
        /// <returns>The distribution function as string</returns>
        private string GetDistributionFunctionFromControls()
        {
            // Ensure that the child controls have been created.
            this.EnsureChildControls();

            // The same culture list separator joins arguments here as in
            // SetDistributionFunctionToControls.
            var listSeparator = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator;
            // Items were added as plain strings, so the selected value is the distribution type's
            // name.
            var functionName = ddlFunction.SelectedValue;
            var parameters = string.Empty;
            var shift = string.Empty;
            var truncation = string.Empty;
            // When IsDate is set, a date marker is appended as a final argument, for example
            // ",RiskIsDate(TRUE)".
            var isDate = (IsDate) ? listSeparator + "RiskIsDate(TRUE)" : string.Empty;

            // Get the string values of parameters, for the visible rows.
            foreach (TableRow row in this.tblSettings.Rows)
            {
                // Only visible rows past the three header rows count. Hidden rows add no
                // arguments, so the argument count matches the rows the last binding showed.
                if (row.Visible && row.TabIndex >= NumberOfFixedRows)
                {
                    foreach (TableCell cell in row.Cells)
                    {
                        foreach (System.Web.UI.Control ctrl in cell.Controls)
                        {
                            if (ctrl is TextBox)
                            {
                                var txtBox = (ctrl as TextBox);
                                var value = txtBox.Text;
                                DateTime valueDate;
                                // Any single-line or date-time text that parses as a date is
                                // converted to the runtime's date form. A plain number is left as
                                // it is.
                                if ((TextBoxMode.SingleLine == txtBox.TextMode || TextBoxMode.DateTimeLocal == txtBox.TextMode) && !double.TryParse(value, out _) && DateTime.TryParse(value, out valueDate))
                                {
                                    value = RiskCustomRuntime.Utilities.ConvertToDateFormat(valueDate, "G");
                                }

                                // Parameter boxes are taken in row order, which is the order the
                                // binding assigned to them.
                                if (ctrl.ID.StartsWith("txtP")) // Type and parameters
                                {
                                    // The first value is taken as it is and later ones follow a
                                    // separator, for example "10" then "2" gives "10,2".
                                    parameters = String.IsNullOrEmpty(parameters) ? value : parameters + listSeparator + value;
                                }
                                else if (ctrl.ID == "txtShift") // Shift
                                {
                                    // The shift is wrapped as its own argument, for example a
                                    // value 5 gives ",RiskShift(5)".
                                    shift = listSeparator + string.Format("RiskShift({0})", value);
                                }
                                else if (ctrl.ID == "txtTruncMin") // Truncation
                                {
                                    // The min value is held for a moment, because the max row
                                    // comes right after it and builds the truncation argument from
                                    // both.
                                    truncation = value;
                                }
                                else if (ctrl.ID == "txtTruncMax")
                                {
                                    // For example min 0, max 5 and separator "," give
                                    // ",RiskTruncate(0,5)". With a label ending in "P" they give
                                    // ",RiskTruncateP(0,5)".
                                    truncation = listSeparator + string.Format("RiskTruncate{0}({1}{2}{3})",
                                        ((this.lblTruncMax.Text.EndsWith("P"))? "P" : ""), truncation, listSeparator, value);
                                }
                            }
                            else if (ctrl is DropDownList)
                            {
                                var drpDown = (ctrl as DropDownList);
                                // The selected item text is appended as a quoted string argument
                                // after a separator.
                                parameters = parameters + listSeparator + string.Format("\"{0}\"", drpDown.SelectedItem.Text);
                            }
                        }
                    }
                }
            }
            // For example Normal with values "10" and "2", no modifiers and IsDate false gives
            // "RiskNormal(10,2)".
            return "Risk" + functionName + "(" + parameters + shift + truncation + isDate + ")";
        }

        /// <summary>
        /// When the function's drop down child control changed, this method makes the changes in statistics and graph.
        /// </summary>
        /// <param name="sender">This control.</param>
        /// <param name="e">Event arguments.</param>
        private void OnSelectedFunctionChanged(object sender, EventArgs e)
        {
            // ListItem.ToString returns the item's Text, which matches the stored type name.
            var functionTypeString = (String)((sender as DropDownList).SelectedItem.ToString());
            // Skips the setter when the type is unchanged, so the current formula is not merged
            // with that type's defaults again.
            if (functionTypeString != this.FunctionType)
            {
                // The setter merges the new type's defaults into Text and rebinds, which redraws
                // the rows and graph for the new type.
                this.FunctionType = functionTypeString;
            }
            (sender as System.Web.UI.Control).Focus();
        }

        /// <summary>
        /// When the function's parameters list changed, this method makes the changes in statistics and graph.
        /// </summary>
        /// <param name="sender">This control.</param>
        /// <param name="e">Event arguments.</param>
        private void OnParameterValueChanged(object sender, EventArgs e)
        {
            // The formula is rebuilt from every visible row, not just the one that changed.
            var newDistributionFormula = GetDistributionFunctionFromControls();
            // An unchanged formula skips the merge. Focus is still returned to the edited control.
            if (newDistributionFormula != this.Text)
            {
                // Merges the rebuilt formula into the current Text. The null third argument is
                // passed as in the FunctionType setter.
                var textChanged = RiskCustomRuntime.Utilities.UpdateAtRiskDistribution(this.Text, newDistributionFormula, null);
                // Assigning Text raises TextChanged and rebinds, so the controls are refreshed
                // from the merged formula.
                this.Text = textChanged;
            }
            (sender as System.Web.UI.Control).Focus();
        }

        /// <summary>
        /// Updates the whole DistPanel, when text changed in DistPanel formula bar.
        /// </summary>
        /// <param name="sender">This control</param>
        /// <param name="e">Event arguments</param>
        void OnFormulaChanged(object sender, EventArgs e)
        {
            // The sender is the formula bar text box, the only control wired to this handler.
            var ctrl = (sender as TextBox);
            // Only a changed formula is assigned. The rebind then parses it and updates every row
            // and the graph.
            if (ctrl.Text != this.Text)
            {
                // The typed formula is taken as it is, with no merge, unlike parameter edits.
                this.Text = ctrl.Text;
            }
            (sender as System.Web.UI.Control).Focus();
        }

        /// <summary>
        /// When the update panel is unloaded, it registers itself with the page's ScriptManager
        /// so that its triggers are known.
        /// </summary>
        /// <param name="sender">This control.</param>
        /// <param name="e">Event arguments.</param>
        void OnUpdatePanelUnload(object sender, EventArgs e)
        {
            // Finds the ScriptManager's non-public explicit interface method RegisterUpdatePanel
            // by name and calls it on the page's current ScriptManager with the panel. First
            // throws if no such method exists, and the call needs a ScriptManager on the page.
            typeof(System.Web.UI.ScriptManager).GetMethods(BindingFlags.Instance | BindingFlags.NonPublic)
                 .Where(i => i.Name.Equals("System.Web.UI.IScriptManagerInternal.RegisterUpdatePanel"))
                 .First().Invoke(System.Web.UI.ScriptManager.GetCurrent(Page), new object[] { (sender as System.Web.UI.UpdatePanel) });
        }
        #endregion

        #region Child Controls and Control Properties
        /// <summary>
        /// The MainPanel UpdatePanel control.
        /// </summary>
        private System.Web.UI.UpdatePanel upMainPanel;

        /// <summary>
        /// The PalGraphControl.
        /// </summary>
        private PalGraphControl pdgGraphControl;

        /// <summary>
        /// The DistPanel formula label. 
        /// </summary>
        private System.Web.UI.WebControls.Label lblFormula;

        /// <summary>
        /// The DistPanel formula text box.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtFormula;

        /// <summary>
        /// The function label.
        /// </summary>
        private System.Web.UI.WebControls.Label lblFunction;

        /// <summary>
        /// The function drop-down.
        /// </summary>
        private System.Web.UI.WebControls.DropDownList ddlFunction;

        /// <summary>
        /// The parameters label.
        /// </summary>
        private System.Web.UI.WebControls.Label lblParameters;

        /// <summary>
        /// The parameters drop-down.
        /// </summary>
        private System.Web.UI.WebControls.DropDownList ddlParameters;

        /// <summary>
        /// Label for the first parameter.
        /// </summary>
        private System.Web.UI.WebControls.Label lblP0;

        /// <summary>
        /// Text box for the first parameter.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtP0;

        /// <summary>
        /// Label for the second parameter.
        /// </summary>
        private System.Web.UI.WebControls.Label lblP1;

        /// <summary>
        /// Text box for the second parameter.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtP1;

        /// <summary>
        /// Label for the third parameter.
        /// </summary>
        private System.Web.UI.WebControls.Label lblP2;

        /// <summary>
        /// Text box for the third parameter.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtP2;

        /// <summary>
        /// Label for the forth parameter.
        /// </summary>
        private System.Web.UI.WebControls.Label lblP3;

        /// <summary>
        /// Text box for the forth parameter.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtP3;

        /// <summary>
        /// Label for the fifth parameter.
        /// </summary>
        private System.Web.UI.WebControls.Label lblP4;

        /// <summary>
        /// Text box for the fifth parameter.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtP4;

        /// <summary>
        /// The shift label.
        /// </summary>
        private System.Web.UI.WebControls.Label lblShift;

        /// <summary>
        /// The shift text box.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtShift;
        
        /// <summary>
        /// Truncation low label.
        /// </summary>
        private System.Web.UI.WebControls.Label lblTruncMin;

        /// <summary>
        /// Truncation low text box.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtTruncMin;

        /// <summary>
        /// Truncation high label.
        /// </summary>
        private System.Web.UI.WebControls.Label lblTruncMax;
        
        /// <summary>
        /// Truncation high text box.
        /// </summary>
        private System.Web.UI.WebControls.TextBox txtTruncMax;

        /// <summary>
        /// The main panel table control.
        /// </summary>
        private System.Web.UI.WebControls.Table tblMainPanel;
        
        /// <summary>
        /// The panel settings table control.
        /// </summary>
        private System.Web.UI.WebControls.Table tblSettings;
        #endregion
    }
}
