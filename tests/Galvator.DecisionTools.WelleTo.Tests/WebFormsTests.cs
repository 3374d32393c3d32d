using System.IO;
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
}
