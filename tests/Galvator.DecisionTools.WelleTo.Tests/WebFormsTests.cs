using System.IO;
using System.Reflection;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Xunit;
using WebPanel = Galvator.DecisionTools.WelleTo.WebForms.PalDistPanelControl;

public class WebFormsTests
{
    [Fact]
    public void PanelRendersTheDistributionAndItsGraph() { LibraryTests.Started(RenderJob); }

    private static void RenderJob()
    {
        // The request the server is answering.
        HttpContext.Current = new HttpContext(new HttpRequest("page.aspx", "http://localhost/page.aspx", ""), new HttpResponse(new StringWriter()));
        try
        {
            var panel = new WebPanel { ID = "dist" };
            panel.Text = "=RiskTriang(1,2,4)";
            Assert.Equal("Most Likely", ((Label)panel.FindControl("lblP1")).Text);
            Assert.Equal("2", ((TextBox)panel.FindControl("txtP1")).Text);
            // The graph goes to the browser as a PNG inside the page.
            var graph = (Galvator.DecisionTools.WelleTo.WebForms.PalGraphControl)panel.FindControl("pgcGraph");
            Assert.StartsWith("data:image/png;base64,", graph.BackImageUrl);
        }
        finally { HttpContext.Current = null; }
    }

    [Fact]
    public void PanelTakesTypedFormulasAndEditedParameters() { LibraryTests.Started(EditJob); }

    private static void EditJob()
    {
        HttpContext.Current = new HttpContext(new HttpRequest("page.aspx", "http://localhost/page.aspx", ""), new HttpResponse(new StringWriter()));
        try
        {
            // A panel for continuous distributions: its function drop-down does not list a typed binomial.
            var panel = new WebPanel { ID = "dist", DistributionSupportedCategory = Galvator.DecisionTools.WelleTo.PDPDistributionCategory.PDPContinuousDistributions };
            panel.Text = "=RiskBinomial(10,0.5)";
            Assert.Equal("=RiskBinomial(10,0.5)", ((TextBox)panel.FindControl("txtDistributionFunction")).Text);

            // A decimal typed into a parameter box stays a number in the formula read from the boxes (an edit then
            // focuses its box, which needs an ASP.NET host).
            panel.Text = "=RiskNormal(10,2)";
            ((TextBox)panel.FindControl("txtP0")).Text = "10.5";
            var formula = typeof(WebPanel).GetMethod("GetDistributionFunctionFromControls", BindingFlags.Instance | BindingFlags.NonPublic);
            Assert.Equal("RiskNormal(10.5,2)", formula.Invoke(panel, null));
        }
        finally { HttpContext.Current = null; }
    }
}
