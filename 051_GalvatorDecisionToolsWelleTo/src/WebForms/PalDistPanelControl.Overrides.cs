using System;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Galvator.DecisionTools.RiskCustomRuntime;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;
using Galvator.DT.Graphing;

namespace Galvator.DecisionTools.WelleTo.WebForms
{
    /// <summary>
    /// A control that encapsulates a distribution function control, which allows the
    /// user to edit it, not its value.
    /// It is primarily to be used by the distribution data source control, although
    /// it can also be used independently.
    /// </summary>
    [ToolboxBitmap(typeof(PalDistPanelControl))]
    [System.Web.UI.ToolboxData("<{0}:PalDistPanelControl runat=server></{0}:PalDistPanelControl>")]
    [Designer(typeof(PalDistPanelControlDesigner))]
    public partial class PalDistPanelControl : System.Web.UI.WebControls.CompositeControl
    {
        #region Protected and Override Methods
        /// <summary>
        /// Adds any top-level child Web server controls recursively to the 
        /// System.Web.UI.Control.ControlCollection object of the server control that 
        /// the System.Web.UI.Control.HasChildViewState method is called on.
        /// </summary>
        protected override void CreateChildControls()
        {
            // This guard makes repeated calls harmless. The DistributionSupportedCategory setter
            // clears the flag to force a rebuild.
            if (this.ChildControlsCreated) return;
            // Could be this.Page.DesignMode or another Property related to design-mode - Using Constructor won't work.
            if (!this.DesignMode)
            {
                // This is obviously runtime - just create the controls and init.
                Library.Logger.WriteLine("Entering PalDistPanelControl Constructor.");
                
                // InitializeComponent clears Controls first, so a rebuild replaces the whole tree
                // and re-creates every child control and trigger.
                InitializeComponent();

                Library.Logger.WriteLine("Exiting PalDistPanelControl Constructor.");
            }
            else
            {
                // This is a designer instance - need to init the component and hide sub-controls
                // so those won't pick up any ViewState events from this Control just because
                // it is running in Designer context.
                InitializeComponent();

                // Hide all textboxes and labels, expect the names' ones.
                foreach(TableRow r in this.tblMainPanel.Rows)
                {
                    // Only direct children of the main table's cells are hidden. Labels inside
                    // tblSettings are reached only because the table itself is not a Label or
                    // TextBox.
                    foreach (TableCell c in r.Cells)
                    {
                        foreach (System.Web.UI.Control ctrl in c.Controls)
                        {
                            if ((ctrl is Label) || (ctrl is TextBox))
                            {
                                ctrl.Visible = false;
                            }
                        }
                    }
                }
                // In the designer, only the function and parameter captions stay visible.
                this.lblFunction.Visible = this.lblParameters.Visible = true;
            }
            // The flag is set after building, so re-entrant calls during InitializeComponent would
            // still build again.
            this.ChildControlsCreated = true;
        }
        
        /// <summary>
        /// Forces the recreation of controls in the hierarchy of child controls.
        /// </summary>
        protected override void RecreateChildControls()
        {
            // Controls are created only if missing and are not rebuilt. A full rebuild needs
            // ChildControlsCreated set to false first.
            this.EnsureChildControls();
        }

        /// <summary>
        /// Raises the init event.
        /// </summary>
        /// <param name="e">The arguments fpr the event</param>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            // Callbacks skip the normal rendering path, so child controls are created here, before
            // the callback is handled.
            if ((this.Page != null) && (this.Page.IsCallback))
            {
                this.EnsureChildControls();
            }
        }

        /// <summary>
        /// Restores view-state information from a previous request that was saved 
        /// with the System.Web.UI.WebControls.WebControl.SaveViewState() method.
        /// </summary>
        /// <param name="savedState">An System.Object that represents the control state to restore.</param>
        protected override void LoadViewState(object savedState)
        {
            base.LoadViewState(savedState);
        }
        
        /// <summary>
        /// Raises the System.Web.UI.Control.Load event.
        /// </summary>
        /// <param name="e">An System.EventArgs object that contains the event data.</param>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
        }

        /// <summary>
        /// Raises the System.Web.UI.Control.PreRender event.
        /// </summary>
        /// <param name="e">An System.EventArgs object that contains the event data.</param>
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
        }

        /// <summary>
        /// Outputs server control content to a provided System.Web.UI.HtmlTextWriter object
        /// and stores tracing information about the control if tracing is enabled.
        /// </summary>
        /// <param name="writer">The System.Web.UI.HtmlTextWriter object that receives the control content.</param>
        public override void RenderControl(HtmlTextWriter writer)
        {
            base.RenderControl(writer);
        }
        
        /// <summary>
        /// Raises the data-binding event.
        /// </summary>
        /// <param name="e">An System.EventArgs object that contains the event data.</param>
        protected override void OnDataBinding(EventArgs e)
        {
            // Controls are filled from Text before the base binding runs. This runs on every Text
            // assignment, because the setter calls DataBind.
            SetDistributionFunctionToControls(this.Text);

            base.OnDataBinding(e);
            switch (this.Width.Type)
            {
                case System.Web.UI.WebControls.UnitType.Pixel:
                    // 200 px is taken for the two 100 px settings columns. For example, the
                    // default 600 px leaves a 400 px graph.
                    this.pdgGraphControl.Width = Unit.Pixel((int)Math.Round(this.Width.Value - 200));
                    break;
                case System.Web.UI.WebControls.UnitType.Point:
                    // 150 pt equals 200 px at 72/96.
                    this.pdgGraphControl.Width = Unit.Point((int)Math.Round(this.Width.Value - 150));
                    break;
                default:
                    break;
            }
            switch (this.Height.Type)
            {
                case System.Web.UI.WebControls.UnitType.Pixel:
                    this.pdgGraphControl.Height =
                        Unit.Pixel((int)Math.Round(this.Height.Value - ((this.ShowFormulaBar)? DefaultCellHeight : 0) * 2));
                    break;
                case System.Web.UI.WebControls.UnitType.Point:
                    this.pdgGraphControl.Height =
                        Unit.Point((int)Math.Round(this.Height.Value - ((this.ShowFormulaBar) ? DefaultCellHeight : 0) * 2 * 72/96.0));
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Places the control content in the provided System.Web.UI.HtmlTextWriter 
        /// object for display on the client.
        /// </summary>
        /// <param name="writer">An System.Web.UI.HtmlTextWriter that contains the output stream to render on the client.</param>
        protected override void Render(System.Web.UI.HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        /// <summary>
        /// Releases unmanaged resources and optionally releases managed resources.
        /// </summary>
        public override void Dispose()
        {
            // Any exception from base disposal is logged and swallowed, so Dispose never throws.
            try
            {
                Library.Logger.WriteLine("Entering PalDistPanelControl Disposer.");
                base.Dispose();
                Library.Logger.WriteLine("Exiting PalDistPanelControl Disposer.");
            }
            catch (Exception x)
            {
                Library.Logger.WriteLine("Exception thrown by Disposer: " + x.Message);
            }
        }

        /// <summary>
        /// In deriving classes, override this method to carry out any 
        /// processing that needs to occur when the server control is unloaded 
        /// from memory.
        /// </summary>
        /// <param name="e">
        /// An System.EventArgs object that contains event date for the Unload event.
        /// </param>
        protected override void OnUnload(EventArgs e)
        {
            base.OnUnload(e);
        }

        /// <summary>
        /// Adds any HTML attributes that have been set on a control to the specified 
        /// System.Web.UI.HtmlTextWriter object, and then clears the control's attribute 
        /// collection.
        /// </summary>
        /// <param name="writer">An System.Web.UI.HtmlTextWriter that represents the output stream.</param>
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
        }

        #endregion
    }
}
