using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.Design.WebControls;
using System.Web.UI.WebControls;
using Galvator.DecisionTools.RiskCustomRuntime;
using System.Drawing.Design;

namespace Galvator.DecisionTools.WelleTo.WebForms
{
    /// <summary>
    /// Galvator Web Graph Control
    /// </summary>
    [
        DefaultProperty("Graph"),
        ToolboxData("<{0}:PalGraphControl runat=server></{0}:PalGraphControl>"),
        ToolboxBitmap(typeof(PalGraphControl)),

    ]
    public class PalGraphControl : Panel
    {
        private Galvator.DT.Graphing.Graph m_Graph;
        private bool m_IsThumbnailMode;

        [
        Category("Appearance"),
        DisplayName("IsThumbnailMode"),
        Description("Show image in thumbnail mode."),
        ]
        public bool IsThumbnailMode
        {
            get
            {
                return m_IsThumbnailMode;
            }
            set
            {
                m_IsThumbnailMode = value;
            }
        }

        /// <summary>
        /// Server-side graph object.
        /// </summary>
        [
        Category("Appearance"),
        DisplayName("Graph"),
        Description("The graph object associated to the control."),

        ]
        public Galvator.DT.Graphing.Graph Graph
        {
            get
            {
                return m_Graph;
            }
            set
            {
                m_Graph = value;
            }

        }

        public PalGraphControl()
        {

        }

        /// <summary>
        /// Dispose of all resources held by this control, and its children.
        /// </summary>
        public override void Dispose()
        {
            // Disposal never throws; any failure, including one in the base Dispose, is only
            // logged, and the base Dispose is skipped if disposing the graph fails.
            try
            {
                Library.Logger.WriteLine("Entering PalGraphControl Disposer.");
                // The graph is disposed here even though it is assigned from outside, so the same
                // graph object should not be reused after this control is disposed.
                if (m_Graph != null)
                    m_Graph.Dispose();
                base.Dispose();
                Library.Logger.WriteLine("Exiting PalGraphControl Disposer.");
            }
            catch (Exception ex)
            {
                Library.Logger.WriteLine("Exception thrown by Disposer: " + ex.Message);
            }
        }

        /// <summary>
        /// Sets up context, and starts creating controls.
        /// </summary>
        protected override void CreateChildControls()
        {
            // The flag makes this run once per request, even when called from both OnInit and
            // later page stages.
            if (ChildControlsCreated)
                return;
            if (!DesignMode)
            {
              Library.Logger.WriteLine("Entering PalGraphControl Constructor.");
              Library.Logger.WriteLine("Exiting PalGraphControl Constructor.");
            }

            ChildControlsCreated = true;
        }

        /// <summary>Render this control to the output parameter specified.</summary>
        /// <param name='writer'> The HTML writer to write out to </param>
        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
        }
        /// <summary>OnInit Handler.</summary>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            // Child controls are created early on callbacks only; on normal requests they are
            // created on demand.
            if (Page != null && Page.IsCallback)
                EnsureChildControls();
        }


        /// <summary>
        /// Add attributes to event handler.
        /// </summary>
        /// <param name="writer"></param>
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
        }

        /// <summary>OnPreRender Handler.</summary>
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
        }

        /// <summary>OnDataBinding Handler.</summary>
        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            // An image is only made when a graph is set, the panel is visible and both width and
            // height are given; otherwise BackImageUrl keeps whatever value it had before.
            if (Graph != null)
            {
                if (Visible)
                {
                    if (!Width.IsEmpty)
                    {
                        if (!Height.IsEmpty)
                        {
                            int newWidth = 0;
                            int newHeight = 0;

                            // Only pixel and point widths can be turned into a bitmap size; any
                            // other unit, such as a percentage, ends binding with no image and
                            // leaves BackImageUrl unchanged.
                            switch (Width.Type)
                            {
                                case UnitType.Pixel:
                                    newWidth = (int)Math.Round(Width.Value);
                                    break;
                                case UnitType.Point:
                                    // Points are converted at 96 pixels per inch against 72 points
                                    // per inch, so 72pt becomes 96px and 150pt becomes 200px.
                                    newWidth = (int)Math.Round(Width.Value * (96.0 / 72.0));    // there are 72 screen points (points on the screen) in an inch on the printed "points"
                                    break;
                                default:
                                    return;
                            }
                            switch (Height.Type)
                            {
                                case UnitType.Pixel:
                                    newHeight = (int)Math.Round(Height.Value);
                                    break;
                                case UnitType.Point:
                                    newHeight = (int)Math.Round(Height.Value * (96.0 / 72.0));  // there are 72 screen points (points on the screen) in an inch on the printed "points"
                                    break;
                                default:
                                    return;
                            }

                            byte[] ImageBytes = null;
                            // The bitmap is disposed as soon as its PNG bytes are copied out, so
                            // only the byte array outlives this block.
                            using (Bitmap newBitmap = Graph.ConstructBitmap(new Size(newWidth, newHeight), IsThumbnailMode))
                            {
                                using (MemoryStream ms = new MemoryStream())
                                {
                                    newBitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png);  //save bitmap in memory
                                    // ToArray copies just the written bytes, which is why it is
                                    // taken before the stream is disposed.
                                    ImageBytes = ms.ToArray();
                                }
                            }

                            // The PNG is embedded inline as a base64 data URI, so the page needs
                            // no separate image request, but the page grows by about four thirds
                            // of the PNG size.
                            BackImageUrl = "data:image/png;base64," + Convert.ToBase64String(ImageBytes); ;
                        }

                    }
                }
            }

        }

    }


    /// <summary>
    /// Provides design-time behavior for a composite control.
    /// </summary>
    class PalDistPanelControlDesigner : CompositeControlDesigner
    {
        /// <summary>
        /// Gets a value indicating whether the control can be resized. Overrides
        /// System.Web.UI.Design.WebControls.WebControlDesigner.AllowResize.
        /// </summary>
        public override bool AllowResize
        {
            get
            {
                // Returning false stops the control from being resized on the design surface.
                return false;
            }
        }
    }
}
