/*
 * Provides a WinForms panel for editing one @RISK-style distribution function held in Text: the
 * left pane shows a function picker and one label/editor row per argument, and the right pane
 * graphs the parsed distribution. Setting Text goes through SetDistributionFunctionToControls,
 * which parses the string with RiskDistribution.TryParse, reads the result's properties by
 * reflection, rebuilds the argument rows below the fixed rows of tlpSettings and replaces the
 * graph curve. Editing an argument runs the other way: GetDistributionFunctionFromControls
 * rebuilds a function string from the editors in TabIndex order, and the result is merged into the
 * current Text and reparsed without rebuilding the rows. Picking a function, toggling IsDate or
 * changing the category replaces Text with a default definition for the chosen type. Handlers on
 * the formula box and the function combo are detached around programmatic writes, so an update
 * does not re-enter the Text setter.
 */
namespace Galvator.DecisionTools.WelleTo.WinForms
{
    using Galvator.DecisionTools.Core;
    using Galvator.DT.Graphing;
    using Galvator.DecisionTools.RiskCustomRuntime;
    using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;
    using Galvator.DecisionTools.RiskCustomRuntime.RskLib;
    // Core and the runtime both hold a FitLib, and the runtime a Utilities: these are the ones meant here.
    using FitLib = Galvator.DecisionTools.RiskCustomRuntime.FitLib;
    using Utilities = Galvator.DecisionTools.WelleTo.Utilities;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Forms;
    using System.Reflection;

    /// <summary>
    /// This user control allows a programmer to use a Distribution control in their own code.  This control allows
    /// a user to set distribution parameters for a variety of different distributions that @RISK supports and view what the resulting
    /// distribution would look like.  Since this is a user control, it would be up to the programmer
    /// to implement the Save and OK buttons that are used by all @RISK forms (the save button generaly causes the distribution 
    /// function to be put in the cell via code[PalCore.UpdateAtRiskDistribution], the OK button closes the form)
    /// </summary>
    [ToolboxBitmap(typeof(PalDistPanelControl))]
    public class PalDistPanelControl : UserControl
    {
        /// <summary>
        /// Backing field for IsDate; SetDistributionFunctionToControls also writes it directly from
        /// the parsed distribution, which skips the setter's reset of Text.
        /// </summary>
        private bool m_IsDate = false;
        /// <summary>
        /// Read when argument labels are built; changing it through the property re-runs the parse
        /// so the labels are rebuilt.
        /// </summary>
        private bool m_ShowSymbolsAsArgumentNames = false;
        private bool m_ShowFormulaBar = false;
        /// <summary>
        /// Starts empty, so the first assignment of FunctionType in the constructor always differs
        /// from it and produces a default definition.
        /// </summary>
        private string m_FunctionType = string.Empty;
        private PDPDistributionCategory m_DistributionSupportedCategory;
        /// <summary>
        /// Rows 0 to 2 of tlpSettings are fixed: the Function row, the Parameters row and a 2-pixel
        /// spacer row. Argument number i goes in row i + 3, so the first argument (index 0) lands
        /// in row 3.
        /// </summary>
        private const int NumberOfFixedRows = 3;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TableLayoutPanel tlpMainPanel;
        private System.Windows.Forms.TableLayoutPanel tlpSettings;
        private System.Windows.Forms.Label lblFunction;
        private System.Windows.Forms.Label lblParameters;
        private System.Windows.Forms.ComboBox cboFunction;
        private System.Windows.Forms.ComboBox cboParameters;
        private System.Windows.Forms.Label lblFormula;
        /// <summary>
        /// Its Graph is replaced once in InitializeControls; after that only its curve is swapped
        /// on each successful parse.
        /// </summary>
        private Galvator.DT.Graphing.GraphControl pgcGraphControl;
        private System.Windows.Forms.TextBox txtFormula;
        private System.Windows.Forms.SplitContainer splitContainer1;

        /// <summary>The user control constructor defaults the control to English, the RiskLibrary HVars, no Cumulative and Descending
        /// percentiles, and all distributions.
        ///<para>p_DistributionSupportedCategory: PalAllDistributions-0, PalContinuousDistributions-1, PalDiscreteDistributions-2</para></summary>
        public PalDistPanelControl() :
            this(PalLanguageID.English, Dtools.HVars, false, PDPDistributionCategory.PDPAllDistributions)
        {
        }

        /// <summary>The user control constructor accepts the language ID, RiskLibrary HVars, whether to default the control
        /// to Cumulative and Descending percentiles, and whether the distributions will be continuous or discrete.
        ///<para>p_DistributionSupportedCategory: PalAllDistributions-0, PalContinuousDistributions-1, PalDiscreteDistributions-2</para></summary>
        public PalDistPanelControl(PDPDistributionCategory p_DistributionSupportedCategory) :
            this(PalLanguageID.English, Dtools.HVars, false, p_DistributionSupportedCategory)
        {
        }

        /// <summary>
        /// Of the arguments, only the category is stored; the public constructors pass English,
        /// Dtools.HVars and false for the others.
        /// </summary>
        private PalDistPanelControl(PalLanguageID p_UserInterfaceLanguage, int p_RskLibHVars,
            bool p_DefaultToCumulativeDescendingPercentiles, PDPDistributionCategory p_DistributionSupportedCategory = PDPDistributionCategory.PDPAllDistributions)
        {
            // Stored before InitializeControls runs, because that method reads
            // DistributionSupportedCategory to fill the function list.
            this.m_DistributionSupportedCategory = p_DistributionSupportedCategory;
            this.InitializeComponent();
            // In the designer only the layout is built: no graph, no function list and no default
            // function, so the design surface does not need the runtime libraries.
            if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
            {
                Library.Logger.WriteLine("Entering PalDistPanelControl Constructor.");
                this.InitializeControls();
                // The FunctionType setter turns this into a full Text: Binomial for a
                // discrete-only panel and Normal otherwise. That Text is parsed, which builds the
                // argument rows and the first graph curve.
                FunctionType = (this.m_DistributionSupportedCategory == PDPDistributionCategory.PDPDiscreteDistributions) ?
                    FitLibDistributionID.Binomial.ToString() :
                    FitLibDistributionID.Normal.ToString();
                Library.Logger.WriteLine("Exiting PalDistPanelControl Constructor.");
            }
        }

        /// <summary>
        /// Dispose objects that were manually created.
        /// </summary>
        /// <param name="disposing">Whether it's safe to dispose unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // components is only disposed on an explicit Dispose; the null check covers a control
            // whose container was never created.
            if (disposing)
            {
                Library.Logger.WriteLine("Entering PalDistPanelControl Disposer.");
                if (components != null)
                {
                    components.Dispose();
                }
                Library.Logger.WriteLine("Exiting PalDistPanelControl Disposer.");
            }
            // The base call disposes the child controls, including the argument editors added at
            // runtime.
            base.Dispose(disposing);
        }

        private void InitializeControls()
        {
            // Starts with an empty DistributionGraph; curves are only added by a successful parse.
            this.pgcGraphControl.Graph = new DistributionGraph(GraphUsage.Normal, LanguageID.English, "");
            // The formula bar starts hidden unless ShowFormulaBar was set; the same flag drives
            // both the label and the box.
            this.txtFormula.Visible = this.lblFormula.Visible = this.m_ShowFormulaBar;
            this.txtFormula.TextChanged += this.OnFormulaChanged;
            this.txtFormula.KeyDown += this.OnFormulaKeyDown;

            // Items are added as FitLibDistributionID values, not strings. IndexOf in
            // SetDistributionFunctionToControls matches on the enum value, and
            // SelectedItem.ToString() and cboFunction.Text give the enum name used to build "Risk"
            // + name.
            foreach (var item in Utilities.DefaultDistributionList(DistributionSupportedCategory, true))
            {
                if (item != FitLibDistributionID.UnknownContinuous)
                {
                    this.cboFunction.Items.Add(item);
                }
            }

            // DropDownList keeps the user to the listed distributions, so the text used to build
            // the function name is always one of the enum names.
            this.cboFunction.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboFunction.SelectedIndexChanged += this.OnSelectedFunctionChanged;
            
            // The Parameters combo is display-only: a parse sets index 0 for standard or 1 for
            // alternate parameters, and the user cannot change it.
            this.cboParameters.Items.Add("Standard");
            this.cboParameters.Items.Add("Alternate");
            this.cboParameters.Enabled = false;

            // Draws the separator line under the Parameters row; see OnCellPaint.
            this.tlpSettings.CellPaint += this.OnCellPaint;
        }

        #region Properties

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        /// <summary>
        /// A Distribution function, such as '=RiskNormal(1,2)'.
        /// </summary>
        [Category("Data"), DisplayName("Text"),
        Description("The string associated to the control."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
        public override string Text
        {
            // Returns the last stored function string, which may differ from what the editors show
            // if the last parse failed.
            get { return base.Text; }
            set
            {
                // The string is parsed and the editors rebuilt before base.Text changes, so
                // TextChanged subscribers see the rebuilt controls. An unparsable or blank string
                // is still stored below.
                if (!DesignMode)
                {
                    this.SetDistributionFunctionToControls(value);
                }
                // Setting base.Text raises OnTextChanged, which also fires this control's own
                // TextChanged event.
                base.Text = value;
            }
        }

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Data"), DisplayName("CustomUserSessionID"),
         Description("The session ID associated to the control."),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public string CustomUserSessionID { get; set; }

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Behavior"), DisplayName("DistributionSupportedCategory"),
         Description("The category to filter distribution list."),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public PDPDistributionCategory DistributionSupportedCategory
        {
            // Returns the stored category; the constructor and setter write it, but the function
            // list filled in InitializeControls is not refilled here.
            get { return this.m_DistributionSupportedCategory; }
            set
            {
                if(!DesignMode)
                { 
                    // Changing the category resets the function to Binomial for discrete or Normal
                    // otherwise, before the new category is stored. The reset is skipped when
                    // FunctionType already has that name.
                    FunctionType = (value == PDPDistributionCategory.PDPDiscreteDistributions) ?
                        FitLibDistributionID.Binomial.ToString() :
                        FitLibDistributionID.Normal.ToString();
                }
                this.m_DistributionSupportedCategory = value;
            }
        }

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Behavior"), DisplayName("FunctionType"),
        Description("The function type associated to this control."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public string FunctionType
        {
            // Holds the name last assigned or parsed; the parse writes the enum's canonical name,
            // while the setter stores the value exactly as given.
            get { return this.m_FunctionType; }
            set
            {
                FitLibDistributionID functionType;
                // Text is rewritten only outside the designer, only for a new value, and only if
                // the value parses case-insensitively as a FitLibDistributionID; any other string
                // is still stored in m_FunctionType.
                if (!DesignMode && FunctionType != value && Enum.TryParse(value, true, out functionType))
                {
                    // The default definition for the new type, date-aware when IsDate is set, is
                    // merged into the current Text by UpdateAtRiskDistribution. Assigning Text
                    // then parses it and rebuilds every argument row.
                    var strToUpdate = RiskCustomRuntime.Utilities.UpdateAtRiskDistribution(Text, Utilities.DefaultDistributionDefinition(functionType, IsDate));
                    this.Text = strToUpdate;
                }
                // Stored after the Text assignment, so it overwrites the canonical name the parse
                // wrote into m_FunctionType.
                this.m_FunctionType = value;
            }
        }

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Appearance"), DisplayName("GraphControl"),
        Description("The graph object associated to the control."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public GraphControl GraphControl => !DesignMode ? pgcGraphControl : null;

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Appearance"), DisplayName("ShowFormulaBar"),
        Description("Tells whether to show the formula bar."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool ShowFormulaBar
        {
            get { return this.m_ShowFormulaBar; }
            // The chained assignment sets the field and the visibility of both the label and the
            // formula box in one step.
            set { this.m_ShowFormulaBar = lblFormula.Visible = txtFormula.Visible = value; }
        }

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Appearance"), DisplayName("ShowSymbolsAsArgumentNames"),
        Description("Tells whether to show distribution parameters as symbols."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool ShowSymbolsAsArgumentNames
        {
            get { return this.m_ShowSymbolsAsArgumentNames; }
            set
            {
                this.m_ShowSymbolsAsArgumentNames = value;
                // Re-assigning the same Text re-runs the parse with row recreation, so every label
                // is rebuilt with the new naming style.
                if (!DesignMode) Text = Text;
            }
        }

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Category("Data"), DisplayName("IsDate"),
        Description("Tells whether to show distribution parameters and graph in date format."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool IsDate
        {
            get { return this.m_IsDate; }
            set
            {
                FitLibDistributionID functionType;
                // A real change of IsDate with a parsable FunctionType replaces Text outright with
                // the type's default definition in the new format. Unlike the FunctionType setter,
                // nothing of the old string is merged in.
                if (!DesignMode && IsDate != value && Enum.TryParse(FunctionType, true, out functionType))
                {
                    this.Text = Utilities.DefaultDistributionDefinition(functionType,value);
                }
                // Stored after the reparse, so it overrides whatever IsDate value the parse read
                // from the default definition.
                this.m_IsDate = value;
            }
        }

        #endregion

        #region Events

        /// <release type="public" from="6.0" note="This is part of the newly supported DecisionTools model of the WelleTo."/>
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
        public event EventHandler TextChanged;

        /// <summary>
        /// This overridden event is required since we handled the Text DesignerSerializationVisibility.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnTextChanged(EventArgs e)
        {
            // The base call raises Control.TextChanged; the next line raises the TextChanged event
            // declared on this type, so subscribers to either are notified.
            base.OnTextChanged(e);
            TextChanged?.Invoke(this, EventArgs.Empty);
        }

        #endregion

        #region Methods

        /// <summary>
        /// With p_RecreateControls true, every argument row is rebuilt from the parsed
        /// distribution. With false, only the formula box, function combo, Parameters combo,
        /// backing fields and graph are refreshed, and the existing editors are kept.
        /// </summary>
        private void SetDistributionFunctionToControls(string p_DistributionFunction, bool p_RecreateControls = true)
        {
            // A blank string leaves every control and the graph as they were.
            if (string.IsNullOrWhiteSpace(p_DistributionFunction)) return;

            RiskDistribution distribution = null;
            // Parsing uses CustomUserSessionID; on failure the editors stay as they were and the
            // graph shows the error text set at the end of this method.
            if (RiskDistribution.TryParse(CustomUserSessionID, p_DistributionFunction, ref distribution))
            {
                // The properties of the parsed object's runtime type decide which rows appear, in
                // the order this array returns them.
                PropertyInfo[] properties = ((object)distribution).GetType().GetProperties();
                // The culture's list separator joins array values here and arguments in
                // GetDistributionFunctionFromControls, e.g. "," under en-US and ";" under many
                // European cultures.
                string separator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;
                // Starts at -1 so the first argument's increment gives index 0, which is row 3.
                short argumentIndex = -1;
                // Set by each ParamType property and read by the ParamValue property that follows
                // it, to pick the date format for that value.
                short altParameterArgIndex = short.MinValue;

                FitLibDistributionID functionType;
                // Alternate-parameter types are folded into their base type by removing "Alt",
                // e.g. NormalAlt becomes Normal. A type that is still not a FitLibDistributionID
                // ends the method with nothing updated.
                if (!Enum.TryParse(distribution.DistributionType.ToString().Replace("Alt", ""), true, out functionType))
                {
                    return;
                }

                // The backing fields are written directly so the IsDate and FunctionType setters
                // do not run and replace Text while it is being parsed.
                m_IsDate = distribution.IsDate;
                m_FunctionType = functionType.ToString();

                FitLibAltParameterMode altParameterMode = FitLibAltParameterMode.Standard;

                // "AltD" is tested before "Alt" because every string starting with the "AltD" form
                // also starts with the "Alt" form. The match is case-insensitive and only at the
                // start of the string, e.g. "RiskNormalAltD(" gives AlternateWithStdDev and
                // "RiskNormalAlt(" gives Alternate.
                if (p_DistributionFunction.StartsWith("Risk" + functionType.ToString() + "AltD", StringComparison.OrdinalIgnoreCase))
                {
                    altParameterMode = FitLibAltParameterMode.AlternateWithStdDev;
                    this.cboParameters.SelectedIndex = 1;
                }
                else if (p_DistributionFunction.StartsWith("Risk" + functionType.ToString() + "Alt", StringComparison.OrdinalIgnoreCase))
                {
                    altParameterMode = FitLibAltParameterMode.Alternate;
                    this.cboParameters.SelectedIndex = 1;
                }
                else
                {
                    this.cboParameters.SelectedIndex = 0;
                }

                // Detaching OnFormulaChanged while writing the box prevents the write from calling
                // the Text setter and parsing the same string again.
                this.txtFormula.TextChanged -= this.OnFormulaChanged;
                this.txtFormula.Text = p_DistributionFunction;
                this.txtFormula.TextChanged += this.OnFormulaChanged;

                // Detaching the handler keeps this selection from going through the FunctionType
                // setter, which would replace Text with a default definition. IndexOf returns -1
                // for a type missing from the list, which clears the selection.
                this.cboFunction.SelectedIndexChanged -= this.OnSelectedFunctionChanged;
                this.cboFunction.SelectedIndex = this.cboFunction.Items.IndexOf(functionType);
                this.cboFunction.SelectedIndexChanged += this.OnSelectedFunctionChanged;

                // The new curve is taken from the graph the parsed distribution builds; only its
                // first curve is copied.
                DistributionGraph distGraph = distribution.Graph();
                GraphCurve source = distGraph.Curves[0];
                // A removed curve leaves the graph's marks at its last x values: they keep their percentiles on the new one.
                var delimiters = (DistributionDelimiterCollection)this.pgcGraphControl.Graph.Delimiters;
                // The percentiles stay NaN when the graph has no curve yet, as on the first parse,
                // and are then not restored.
                double leftP = double.NaN, rightP = double.NaN;
                if (this.pgcGraphControl.Graph.Curves.Count > 0) delimiters.GetPValues(ref leftP, ref rightP);
                this.pgcGraphControl.Graph.Curves.Clear();
                // The copied curve keeps the source's type, data source and description but is
                // classified Standard.
                GraphCurve curve = this.pgcGraphControl.Graph.Curves.AddEx(source.CurveType, CurveClassification.Standard, source.DataSource, source.Description);
                // Percentiles are restored only when both were read, so the marks keep their
                // probabilities on the new curve, e.g. 5% and 95%.
                if (!double.IsNaN(leftP) && !double.IsNaN(rightP)) delimiters.SetPValues(leftP, rightP);
                curve.AutomaticColor = source.AutomaticColor;
                Graph distGraph2 = distGraph;
                // Date scaling follows the parsed graph, so a date distribution shows dates on the
                // x axis.
                this.pgcGraphControl.Graph.XAxis.DateScaling = distGraph2.XAxis.DateScaling;

                // The false case comes from OnParameterValueChanged: the editor that raised the
                // event stays in place, so it can take focus back afterwards.
                if (p_RecreateControls)
                {
                    //Since we are parsing the string we need to delete all of the controls
                    //That will allow us to leave the case of argument name blank when 
                    // the parameter is a constant or a reference
                    while (this.tlpSettings.Controls.Count > PalDistPanelControl.NumberOfFixedRows + 1)
                    {
                        // Removes from the end until only the first four controls remain: the
                        // designer's Function and Parameters labels and combos.
                        this.tlpSettings.Controls.RemoveAt(this.tlpSettings.Controls.Count - 1);
                    }
                }
                else
                {
                    return;
                }

                // Each supported property type adds a label in column 0 and an editor in column 1
                // of row argumentIndex + 3. Properties of any other type add no row.
                foreach (PropertyInfo p in properties)
                {
                    // Double properties come in three kinds: ParamType entries for alternate
                    // parameters, the ParamValue that follows each one, and plain numeric
                    // arguments.
                    if (p.PropertyType == typeof(double))
                    {
                        var propValue = p.GetValue(distribution, null).ToString();
                        if (p.Name.StartsWith("ParamType"))
                        {
                            // Only ParamType advances the index, so it and its following
                            // ParamValue share one row: label from the type, editor from the
                            // value.
                            argumentIndex++;

                            var argumentDateFormat = distribution.IsDate ? 
                                RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.AlternateParameter, altParameterArgIndex) : 
                                FitLibArgumentDateUsage.Standard;
                            Label label = Utilities.SetNameFormatToLabel(propValue, functionType, altParameterArgIndex, this.ShowSymbolsAsArgumentNames, argumentDateFormat);
                            label.Name = "lblP" + argumentIndex;

                            // The ParamType value is numeric; when it is a defined
                            // RiskDistributionAltParamParameterType code, it is turned into that
                            // member's name.
                            int altParameterTypeValue = 0;
                            if (int.TryParse(propValue, out altParameterTypeValue) &&
                                Enum.IsDefined(typeof(RiskDistributionAltParamParameterType), altParameterTypeValue))
                            {
                                propValue = ((RiskDistributionAltParamParameterType)altParameterTypeValue).ToString();
                                // Keeps the text after the first underscore and shortens "most_"
                                // to "m. ". For example, a name of the form "P_most_likely" would
                                // become "m. likely".
                                propValue = propValue.Substring(propValue.IndexOf("_") + 1);
                                propValue = propValue.Replace("most_", "m. ");

                                //Get the argument index of the parameter in string form to make sure we get the right
                                //range for the parameters
                                FitLib.PDFGetArgIndexWrapper(functionType, propValue, ref altParameterArgIndex);
                            }
                            else
                            {
                                // -2 marks a ParamType with no recognised parameter name.
                                altParameterArgIndex = -2;
                            }

                            this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        }
                        else if (p.Name.StartsWith("ParamValue"))
                        {
                            // The date usage is looked up through altParameterArgIndex, as set by
                            // the ParamType before it; a Date result gives a date picker,
                            // otherwise a decimal spinner stepping by 0.1.
                            int argumentDateFormat = distribution.IsDate ? 
                                (int)RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.AlternateParameter, altParameterArgIndex) : 
                                (int)FitLibArgumentDateUsage.Standard;

                            Control valueControl = null;

                            if(argumentDateFormat == (int)FitLibArgumentDateUsage.Date)
                            {
                                valueControl = Utilities.SetDateFormatToControl(Convert.ToDouble(propValue));
                                ((DateTimePicker)valueControl).ValueChanged += this.OnParameterValueChanged;
                                valueControl.Name = "dtpP" + argumentIndex;
                            }
                            else
                            {
                                valueControl = Utilities.SetNumberFormatToControl(Convert.ToDouble(propValue), decimal.MinValue, decimal.MaxValue, 0.1);
                                ((NumericUpDown)valueControl).ValueChanged += this.OnParameterValueChanged;
                                valueControl.Name = "nudP" + argumentIndex;
                            }

                            // Column 1 of the row opened by the preceding ParamType.
                            this.tlpSettings.Controls.Add(valueControl, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        }
                        else
                        {
                            // A plain double argument: its label comes from the property name, and
                            // its date usage from its own position.
                            argumentIndex++;

                            var argumentDateFormat = distribution.IsDate ? RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.Numeric, argumentIndex) : FitLibArgumentDateUsage.Standard;
                            Label label = Utilities.SetNameFormatToLabel(p.Name, functionType, argumentIndex, this.ShowSymbolsAsArgumentNames, argumentDateFormat);
                            label.Name = "lblP" + argumentIndex;

                            Control valueControl = null;

                            if (argumentDateFormat == FitLibArgumentDateUsage.Date)
                            {
                                valueControl = Utilities.SetDateFormatToControl(Convert.ToDouble(propValue));
                                ((DateTimePicker)valueControl).ValueChanged += this.OnParameterValueChanged;
                                valueControl.Name = "dtpP" + argumentIndex;
                            }
                            else
                            {
                                valueControl = Utilities.SetNumberFormatToControl(Convert.ToDouble(propValue), decimal.MinValue, decimal.MaxValue, 0.1);
                                ((NumericUpDown)valueControl).ValueChanged += this.OnParameterValueChanged;
                                valueControl.Name = "nudP" + argumentIndex;
                            }

                            this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                            this.tlpSettings.Controls.Add(valueControl, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        }
                    }
                    else if (p.PropertyType.IsArray)
                    {
                        // Array arguments are shown as a single text box listing the values joined
                        // by the list separator.
                        argumentIndex++;

                        double[] values = (double[])p.GetValue(distribution, null);
                        // Names ending in "_X" ask for the date usage of the first data array
                        // (index 0); every other array uses index 1.
                        int index = p.Name.EndsWith("_X") ? 0 : 1;

                        var argumentDateFormat = distribution.IsDate ? RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.DataArray, (short)index) : FitLibArgumentDateUsage.Standard;
                        Label label = Utilities.SetNameFormatToLabel(p.Name, functionType, argumentIndex, this.ShowSymbolsAsArgumentNames, argumentDateFormat);
                        label.Name = "lblP" + argumentIndex;

                        TextBox textBox = new TextBox();
                        textBox.Name = "txtP" + argumentIndex;
                                                
                        if (argumentDateFormat == FitLibArgumentDateUsage.Date)
                        {
                            // In date format, each value is shown as a date string in the "G"
                            // format before joining.
                            string[] stringValues = values.Select(x => { return x.ConvertToDateFormat("G"); }).ToArray();
                            textBox.Text = stringValues.VectorToString(separator);
                        }
                        else
                        { 
                            textBox.Text = values.VectorToString(separator);
                        }

                        textBox.TextChanged += this.OnParameterValueChanged;
                        textBox.Dock = DockStyle.Fill;

                        this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(textBox, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }
                    else if (p.PropertyType == typeof(RiskDistribution))
                    {
                        argumentIndex++;

                        // A nested distribution argument is never date-formatted and is edited as
                        // its own function text.
                        Label label = Utilities.SetNameFormatToLabel(p.Name, functionType, argumentIndex, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        label.Name = "lblP" + argumentIndex;

                        TextBox textBox = new TextBox();
                        RiskDistribution rangeGraph = (RiskDistribution)p.GetValue(distribution, null);
                        textBox.Name = "txtP" + argumentIndex;
                        // The nested distribution is written back as function text so the user can
                        // edit it in the box.
                        textBox.Text = rangeGraph.ToAtRISKFunction("G", true);
                        textBox.TextChanged += this.OnParameterValueChanged;
                        textBox.Dock = DockStyle.Fill;

                        this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(textBox, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }
                    else if (p.PropertyType == typeof(int))
                    {
                        argumentIndex++;

                        // Integer arguments get a spinner stepping by 1 across the full int range,
                        // or a date picker when the date usage is Date.
                        int propValue = System.Convert.ToInt32(p.GetValue(distribution, null));

                        var argumentDateFormat = distribution.IsDate ? RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.Numeric, argumentIndex) : FitLibArgumentDateUsage.Standard;
                        Label label = Utilities.SetNameFormatToLabel(p.Name, functionType, argumentIndex, this.ShowSymbolsAsArgumentNames, argumentDateFormat);
                        label.Name = "lblP" + argumentIndex;

                        Control valueControl = null;

                        if (argumentDateFormat == FitLibArgumentDateUsage.Date)
                        {
                            valueControl = Utilities.SetDateFormatToControl(propValue);
                            valueControl.Name = "dtpP" + argumentIndex;
                            ((DateTimePicker)valueControl).ValueChanged += this.OnParameterValueChanged;
                        }
                        else
                        {
                            valueControl = Utilities.SetNumberFormatToControl(propValue, int.MinValue, int.MaxValue, 1);
                            valueControl.Name = "nudP" + argumentIndex;
                            ((NumericUpDown)valueControl).ValueChanged += this.OnParameterValueChanged;
                        }

                        this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(valueControl, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }
                    else if (p.PropertyType == typeof(RiskResampleSamplingMethod))
                    {
                        argumentIndex++;

                        int propValue = System.Convert.ToInt32(p.GetValue(distribution, null));

                        Label label = Utilities.SetNameFormatToLabel(p.Name, functionType, argumentIndex, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        label.Name = "lblP" + argumentIndex;

                        // The spinner is bounded by the smallest and largest underlying values of
                        // RiskResampleSamplingMethod, so only defined codes within that span can
                        // be chosen.
                        NumericUpDown integerUpDown = Utilities.SetNumberFormatToControl(propValue, Enum.GetValues(typeof(RiskResampleSamplingMethod)).Cast<int>().Min(), Enum.GetValues(typeof(RiskResampleSamplingMethod)).Cast<int>().Max(), 1);
                        integerUpDown.Name = "nudP" + argumentIndex;
                        integerUpDown.ValueChanged += this.OnParameterValueChanged;

                        this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(integerUpDown, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }
                    else if (p.PropertyType == typeof(short))
                    {
                        argumentIndex++;

                        int propValue = System.Convert.ToInt32(p.GetValue(distribution, null));

                        Label label = Utilities.SetNameFormatToLabel(p.Name, functionType, argumentIndex, this.ShowSymbolsAsArgumentNames, FitLibArgumentDateUsage.Standard);
                        label.Name = "lblP" + argumentIndex;

                        // Short arguments are bounded by the short range, stepping by 1.
                        NumericUpDown integerUpDown = Utilities.SetNumberFormatToControl(propValue, short.MinValue, short.MaxValue, 1);
                        integerUpDown.Name = "nudP" + argumentIndex;
                        integerUpDown.ValueChanged += this.OnParameterValueChanged;

                        this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(integerUpDown, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }
                }

                //Time to do the modifiers
                if (distribution.Modifiers.m_DefaultsModified)
                {
                    //If at least 1 is set we need to show the one(s) that don't match the default value (i.e. they were changed)
                    if (!double.IsNaN(distribution.Modifiers.TruncationMinX) || !double.IsNaN(distribution.Modifiers.TruncationMaxX))
                    {
                        // Both the Trunc. Min and Trunc. Max rows are added when either bound is
                        // set. Their names (nudTruncMin, nudTruncMax and the dtp forms) are the
                        // ones GetDistributionFunctionFromControls matches to build RiskTruncate.
                        var argumentDateFormat = distribution.IsDate ? RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.Truncation, 0) : FitLibArgumentDateUsage.Standard;

                        // Modifier labels pass -1 as the argument index and never use symbols.
                        Label labelTruncMin = Utilities.SetNameFormatToLabel("Trunc. Min", functionType, -1, false, argumentDateFormat);
                        Label labelTruncMax = Utilities.SetNameFormatToLabel("Trunc. Max", functionType, -1, false, argumentDateFormat);
                        Control valueControlMin = null;
                        Control valueControlMax = null;

                        if (argumentDateFormat == FitLibArgumentDateUsage.Date)
                        {
                            valueControlMin = Utilities.SetDateFormatToControl(distribution.Modifiers.TruncationMinX);
                            valueControlMax = Utilities.SetDateFormatToControl(distribution.Modifiers.TruncationMaxX);
                            valueControlMin.Name = "dtpTruncMin";
                            valueControlMax.Name = "dtpTruncMax";
                            ((DateTimePicker)valueControlMin).ValueChanged += this.OnParameterValueChanged;
                            ((DateTimePicker)valueControlMax).ValueChanged += this.OnParameterValueChanged;
                        }
                        else
                        {
                            valueControlMin = Utilities.SetNumberFormatToControl(distribution.Modifiers.TruncationMinX, decimal.MinValue, decimal.MaxValue, 0.1);
                            valueControlMax = Utilities.SetNumberFormatToControl(distribution.Modifiers.TruncationMaxX, decimal.MinValue, decimal.MaxValue, 0.1);
                            valueControlMin.Name = "nudTruncMin";
                            valueControlMax.Name = "nudTruncMax";
                            ((NumericUpDown)valueControlMin).ValueChanged += this.OnParameterValueChanged;
                            ((NumericUpDown)valueControlMax).ValueChanged += this.OnParameterValueChanged;
                        }

                        // Min goes in before Max, so in TabIndex order its value is read first and
                        // is already stored when the Max control builds the RiskTruncate text.
                        argumentIndex++;
                        this.tlpSettings.Controls.Add(labelTruncMin, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(valueControlMin, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        argumentIndex++;
                        this.tlpSettings.Controls.Add(labelTruncMax, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(valueControlMax, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }

                    // Percentile truncation rows appear only when the range is narrower than the
                    // full 0 to 1 span.
                    if ((distribution.Modifiers.TruncationMinP > 0.0) || (distribution.Modifiers.TruncationMaxP < 1.0))
                    {
                        Label labelTruncMin = Utilities.SetNameFormatToLabel("Trunc. Min P", functionType, -1, false, FitLibArgumentDateUsage.Standard);
                        Label labelTruncMax = Utilities.SetNameFormatToLabel("Trunc. Max P", functionType, -1, false, FitLibArgumentDateUsage.Standard);
                        NumericUpDown valueControlMin = Utilities.SetNumberFormatToControl(distribution.Modifiers.TruncationMinP, decimal.MinValue, decimal.MaxValue, 0.1);
                        NumericUpDown valueControlMax = Utilities.SetNumberFormatToControl(distribution.Modifiers.TruncationMaxP, decimal.MinValue, decimal.MaxValue, 0.1);
                        valueControlMin.Name = "nudTruncMinP";
                        valueControlMax.Name = "nudTruncMaxP";
                        valueControlMin.ValueChanged += this.OnParameterValueChanged;
                        valueControlMax.ValueChanged += this.OnParameterValueChanged;

                        argumentIndex++;
                        this.tlpSettings.Controls.Add(labelTruncMin, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(valueControlMin, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        argumentIndex++;
                        this.tlpSettings.Controls.Add(labelTruncMax, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(valueControlMax, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }

                    // A Shift row appears only when the shift differs from the library default;
                    // nudShift or dtpShift becomes a RiskShift argument when the function is
                    // rebuilt.
                    if (distribution.Modifiers.Shift != PdfDistModifiers.DefaultShift())
                    {
                        var argumentDateFormat = distribution.IsDate ? RiskCustomRuntime.Utilities.DetermineDateUsage(functionType, altParameterMode, RiskDistributionParameterType.Shift, 0) : FitLibArgumentDateUsage.Standard;

                        Label label = Utilities.SetNameFormatToLabel("Shift", functionType, -1, false, argumentDateFormat);
                        Control valueControl = null;

                        if (argumentDateFormat == FitLibArgumentDateUsage.Date)
                        {
                            valueControl = Utilities.SetDateFormatToControl(distribution.Modifiers.Shift);
                            valueControl.Name = "dtpShift";
                            ((DateTimePicker)valueControl).ValueChanged += this.OnParameterValueChanged;
                        }
                        else
                        {
                            valueControl = Utilities.SetNumberFormatToControl(distribution.Modifiers.Shift, decimal.MinValue, decimal.MaxValue, 0.1);
                            valueControl.Name = "nudShift";
                            ((NumericUpDown)valueControl).ValueChanged += this.OnParameterValueChanged;
                        }

                        argumentIndex++;
                        this.tlpSettings.Controls.Add(label, 0, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                        this.tlpSettings.Controls.Add(valueControl, 1, argumentIndex + PalDistPanelControl.NumberOfFixedRows);
                    }
                }
            }
            else
            {
                // On a failed parse only this graph message changes; the editors and the previous
                // curve stay.
                this.pgcGraphControl.Graph.CustomErrorText = "Unable to graph distribution";
            }
        }

        /// <summary>
        /// Rebuilds the function from the current editors, reading them by control name. For
        /// example, nudP0 = 10, nudP1 = 2 and a shift of 5 with separator "," under Normal give
        /// "RiskNormal(10,2,RiskShift(5))". IsDate appends ",RiskIsDate(TRUE)" last.
        /// </summary>
        private string GetDistributionFunctionFromControls()
        {
            string separator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;

            var strAtRISKFunction = string.Empty;

            var strFunction = this.cboFunction.Text;
            string strParameters = string.Empty;
            string argument = string.Empty;
            string truncationMin = string.Empty;
            string truncationMax = string.Empty;
            string shift = string.Empty;
            // The date flag is added as the last argument, after shift and truncation.
            string isDate = this.IsDate ? separator + "RiskIsDate(TRUE)" : string.Empty;

            // Arguments are appended in TabIndex order, so the editors' tab indices must follow
            // the argument order.
            foreach (Control control in this.tlpSettings.Controls.Cast<Control>().OrderBy(c => c.TabIndex))
            {
                // Skips the designer's Function and Parameters labels and combos, whose names
                // contain those words.
                if (control.Name.Contains("Function") || control.Name.Contains("Parameters"))
                {
                    continue;
                }

                // Labels match no type test here and no name prefix below, so they add nothing.
                if (control is NumericUpDown)
                {
                    argument = ((NumericUpDown)control).Value.ToString();
                }
                else if (control is DateTimePicker)
                {
                    argument = ((DateTimePicker)control).Value.ConvertToDateFormat("G");
                }
                else if(control is ComboBox)
                {
                    // A combo's selected item is emitted as a quoted string.
                    argument = "\"" + ((ComboBox)control).SelectedItem.ToString() + "\"";
                }
                else if (control is TextBox)
                {
                    argument = ((TextBox)control).Text;
                }

                if (control.Name.StartsWith("nudP") || control.Name.StartsWith("dtpP") || control.Name.StartsWith("cboP") || control.Name.StartsWith("txtP"))
                {
                    // Parameters are joined with the list separator, e.g. "10" then "2" becomes
                    // "10,2".
                    strParameters = string.IsNullOrEmpty(strParameters) ? argument : strParameters + separator + argument;
                }
                else if (control.Name.StartsWith("nudShift") || control.Name.StartsWith("dtpShift"))
                {
                    shift = separator + string.Format("RiskShift({0})", argument);
                }
                else if (control.Name.StartsWith("nudTruncMin") || control.Name.StartsWith("dtpTruncMin"))
                {
                    // StartsWith also matches nudTruncMinP, so either kind of minimum is held
                    // until its Max control is reached.
                    truncationMin = argument;
                }
                else if (control.Name.Equals("nudTruncMax") || control.Name.Equals("dtpTruncMax"))
                {
                    // The truncate text uses the minimum read earlier in tab order; if no minimum
                    // was read, the first argument is empty.
                    truncationMax = separator + string.Format("RiskTruncate({0}{1}{2})", truncationMin, separator, argument);
                }
                else if (control.Name.Equals("nudTruncMaxP") || control.Name.Equals("dtpTruncMaxP"))
                {
                    truncationMax = separator + string.Format("RiskTruncate({0}{1}{2})", truncationMin, separator, argument);
                }
            }

            // Assembled as parameters, then shift, then truncate, then date flag, with no leading
            // "=".
            strAtRISKFunction = @"Risk" + strFunction + "(" + strParameters + shift + truncationMax + isDate + ")";

            return strAtRISKFunction;
        }

        #region Event Handlers For Controls

        private void OnSelectedFunctionChanged(object sender, EventArgs e)
        {
            // The item is a FitLibDistributionID, so ToString gives the enum name the FunctionType
            // setter parses.
            var strFunction = ((ComboBox)sender).SelectedItem.ToString();

            if (strFunction != this.FunctionType)
            {
                // Going through the setter replaces the arguments with the new type's default
                // definition and rebuilds the rows.
                this.FunctionType = strFunction;
            }

            ((Control)sender).Focus();
        }

        private void OnParameterValueChanged(object sender, EventArgs e)
        {
            // The rebuilt string is compared with Text, so when it is unchanged no merge, reparse
            // or TextChanged happens.
            var strAtRISKFunction = this.GetDistributionFunctionFromControls();
            if (strAtRISKFunction != this.Text)
            {
                // The rebuilt string is merged into the current Text rather than replacing it.
                var finalFunction = RiskCustomRuntime.Utilities.UpdateAtRiskDistribution(this.Text, strAtRISKFunction);

                // Reparsed with recreate off: the graph and combos follow the new values and the
                // editors, including the sender, stay in place.
                this.SetDistributionFunctionToControls(finalFunction, false);
                // base.Text is written directly, skipping this class's setter, which would rebuild
                // every editor. TextChanged is still raised through OnTextChanged.
                base.Text = finalFunction;
            }

            ((Control)sender).Focus();
        }

        private void OnFormulaChanged(object sender, EventArgs e)
        {
            var strFunction = ((TextBox)sender).Text;
            if (strFunction != this.Text)
            {
                // Each edit of the formula box goes through the full Text setter: a parsable
                // string rebuilds all rows, while an unparsable one only sets the graph error
                // text, yet is still stored as Text.
                this.Text = strFunction;
            }

            ((Control)sender).Focus();
        }

        private void OnFormulaKeyDown(object sender, KeyEventArgs e)
        {
            // The formula box is multiline for wrapping; suppressing Enter keeps a line break out
            // of the function text.
            if (e.KeyCode == Keys.Return)
            {
                e.SuppressKeyPress = true;
            }
        }

        private void OnCellPaint(object sender, TableLayoutCellPaintEventArgs e)
        {
            //Puts a line under the menus
            if (e.Column == 0 && e.Row == 1 || e.Column == 1 && e.Row == 1)
            {
                // Draws a black line along the bottom of both cells of row 1, under the Parameters
                // row, so the fixed selectors are set apart from the argument rows.
                e.Graphics.DrawLine(new Pen(Color.Black), e.CellBounds.Left, e.CellBounds.Bottom, e.CellBounds.Right, e.CellBounds.Bottom);
            }
        }
        #endregion

        #endregion

        #region Designer Code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tlpMainPanel = new System.Windows.Forms.TableLayoutPanel();
            this.lblFormula = new System.Windows.Forms.Label();
            this.tlpSettings = new System.Windows.Forms.TableLayoutPanel();
            this.lblFunction = new System.Windows.Forms.Label();
            this.cboFunction = new System.Windows.Forms.ComboBox();
            this.cboParameters = new System.Windows.Forms.ComboBox();
            this.lblParameters = new System.Windows.Forms.Label();
            this.txtFormula = new System.Windows.Forms.TextBox();
            this.pgcGraphControl = new Galvator.DT.Graphing.GraphControl();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.tlpMainPanel.SuspendLayout();
            this.tlpSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tlpMainPanel
            // 
            this.tlpMainPanel.ColumnCount = 3;
            this.tlpMainPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tlpMainPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tlpMainPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpMainPanel.Controls.Add(this.lblFormula, 0, 0);
            this.tlpMainPanel.Controls.Add(this.txtFormula, 1, 0);
            this.tlpMainPanel.Controls.Add(this.splitContainer1, 0, 1);
            this.tlpMainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlpMainPanel.Location = new System.Drawing.Point(0, 0);
            this.tlpMainPanel.Margin = new System.Windows.Forms.Padding(0);
            this.tlpMainPanel.Name = "tlpMainPanel";
            this.tlpMainPanel.RowCount = 2;
            this.tlpMainPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpMainPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpMainPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tlpMainPanel.Size = new System.Drawing.Size(800, 500);
            this.tlpMainPanel.TabIndex = 0;
            // 
            // lblFormula
            // 
            this.lblFormula.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFormula.AutoSize = true;
            this.lblFormula.Location = new System.Drawing.Point(2, 17);
            this.lblFormula.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblFormula.Name = "lblFormula";
            this.lblFormula.Size = new System.Drawing.Size(96, 13);
            this.lblFormula.TabIndex = 4;
            this.lblFormula.Text = "Formula";
            this.lblFormula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tlpSettings
            // 
            this.tlpSettings.ColumnCount = 2;
            this.tlpSettings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tlpSettings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tlpSettings.Controls.Add(this.lblFunction, 0, 0);
            this.tlpSettings.Controls.Add(this.cboFunction, 1, 0);
            this.tlpSettings.Controls.Add(this.cboParameters, 1, 1);
            this.tlpSettings.Controls.Add(this.lblParameters, 0, 1);
            this.tlpSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlpSettings.Location = new System.Drawing.Point(0, 0);
            this.tlpSettings.Margin = new System.Windows.Forms.Padding(0);
            this.tlpSettings.Name = "tlpSettings";
            this.tlpSettings.RowCount = 14;
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 2F));
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.Size = new System.Drawing.Size(201, 453);
            this.tlpSettings.TabIndex = 1;
            // 
            // lblFunction
            // 
            this.lblFunction.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFunction.AutoSize = true;
            this.lblFunction.Location = new System.Drawing.Point(2, 6);
            this.lblFunction.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblFunction.Name = "lblFunction";
            this.lblFunction.Size = new System.Drawing.Size(96, 13);
            this.lblFunction.TabIndex = 0;
            this.lblFunction.Text = "Function";
            this.lblFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboFunction
            // 
            this.cboFunction.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cboFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFunction.FormattingEnabled = true;
            this.cboFunction.Location = new System.Drawing.Point(102, 2);
            this.cboFunction.Margin = new System.Windows.Forms.Padding(2);
            this.cboFunction.Name = "cboFunction";
            this.cboFunction.Size = new System.Drawing.Size(97, 21);
            this.cboFunction.TabIndex = 1;
            // 
            // cboParameters
            // 
            this.cboParameters.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cboParameters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboParameters.FormattingEnabled = true;
            this.cboParameters.Location = new System.Drawing.Point(102, 27);
            this.cboParameters.Margin = new System.Windows.Forms.Padding(2);
            this.cboParameters.Name = "cboParameters";
            this.cboParameters.Size = new System.Drawing.Size(97, 21);
            this.cboParameters.TabIndex = 3;
            // 
            // lblParameters
            // 
            this.lblParameters.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.lblParameters.AutoSize = true;
            this.lblParameters.Location = new System.Drawing.Point(2, 31);
            this.lblParameters.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblParameters.Name = "lblParameters";
            this.lblParameters.Size = new System.Drawing.Size(96, 13);
            this.lblParameters.TabIndex = 2;
            this.lblParameters.Text = "Parameters";
            this.lblParameters.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtFormula
            // 
            this.tlpMainPanel.SetColumnSpan(this.txtFormula, 2);
            this.txtFormula.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtFormula.Location = new System.Drawing.Point(100, 0);
            this.txtFormula.Margin = new System.Windows.Forms.Padding(0, 0, 0, 3);
            this.txtFormula.Multiline = true;
            this.txtFormula.Name = "txtFormula";
            this.txtFormula.Size = new System.Drawing.Size(700, 44);
            this.txtFormula.TabIndex = 5;
            // 
            // pgcGraphControl
            // 
            this.pgcGraphControl.BackColor = System.Drawing.Color.White;
            this.pgcGraphControl.ChartInExcelEnabled = false;
            this.pgcGraphControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pgcGraphControl.Graph = null;
            this.pgcGraphControl.HelpFilePath = null;
            this.pgcGraphControl.InfoPanelEnabled = true;
            this.pgcGraphControl.Location = new System.Drawing.Point(0, 0);
            this.pgcGraphControl.Margin = new System.Windows.Forms.Padding(2);
            this.pgcGraphControl.Name = "pgcGraphControl";
            this.pgcGraphControl.Redraw = true;
            this.pgcGraphControl.RightClickEnabled = true;
            this.pgcGraphControl.Size = new System.Drawing.Size(595, 453);
            this.pgcGraphControl.TabIndex = 3;
            // 
            // splitContainer1
            // 
            this.tlpMainPanel.SetColumnSpan(this.splitContainer1, 3);
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 47);
            this.splitContainer1.Margin = new System.Windows.Forms.Padding(0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.tlpSettings);
            this.splitContainer1.Panel1MinSize = 100;
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.pgcGraphControl);
            this.splitContainer1.Size = new System.Drawing.Size(800, 453);
            this.splitContainer1.SplitterDistance = 201;
            this.splitContainer1.TabIndex = 6;
            // 
            // PalDistPanelControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tlpMainPanel);
            this.Margin = new System.Windows.Forms.Padding(2);
            this.Name = "PalDistPanelControl";
            this.Size = new System.Drawing.Size(800, 500);
            this.tlpMainPanel.ResumeLayout(false);
            this.tlpMainPanel.PerformLayout();
            this.tlpSettings.ResumeLayout(false);
            this.tlpSettings.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
