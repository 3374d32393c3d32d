using System;
using System.Linq;
using System.Windows.Forms;
using Galvator.DecisionTools.RiskCustomRuntime;
using Galvator.DecisionTools.WelleTo.WinForms;
using Galvator.DT.Graphing;
using Xunit;

public class ControlTests
{
    private static T Find<T>(Control p_Parent, string p_Name) where T : Control
    {
        return (T)p_Parent.Controls.Find(p_Name, true).Single();
    }

    [Fact]
    public void PanelShowsTheParametersAndWritesTheFormula() { LibraryTests.Started(PanelJob); }

    private static void PanelJob()
    {
        using (var panel = new PalDistPanelControl())
        {
            panel.Text = "=RiskNormal(10,2)";
            Assert.Equal("Normal", panel.FunctionType);
            Assert.Equal("Mean", Find<Label>(panel, "lblP0").Text);
            Assert.Equal("Std. Dev.", Find<Label>(panel, "lblP1").Text);
            Assert.Equal(10m, Find<NumericUpDown>(panel, "nudP0").Value);
            Assert.Single(panel.GraphControl.Graph.Curves.Cast<GraphCurve>());

            Find<NumericUpDown>(panel, "nudP1").Value = 3m;
            Assert.Equal("=RiskNormal(10,3)", panel.Text);
        }
    }

    [Fact]
    public void PanelMarksTheEnteredDistributionsFivePercentTails() { LibraryTests.Started(MarksJob); }

    private static void MarksJob()
    {
        using (var panel = new PalDistPanelControl())
        {
            panel.Text = "=RiskTriang(10,20,40)";
            var marks = (DistributionDelimiterCollection)panel.GraphControl.Graph.Delimiters;
            double left = 0, right = 0;
            marks.GetXValues(ref left, ref right);
            // Triang(10,20,40): F(x) = (x-10)^2/300 below the mode, 1-(40-x)^2/600 above it.
            Assert.Equal(10 + Math.Sqrt(15), left, 6);
            Assert.Equal(40 - Math.Sqrt(30), right, 6);
        }
    }

    [Fact]
    public void MarksKeepTheirPercentilesWhenTheDistributionChanges() { LibraryTests.Started(MovedMarksJob); }

    private static void MovedMarksJob()
    {
        using (var panel = new PalDistPanelControl())
        {
            panel.Text = "=RiskUniform(0,10)";
            var marks = (DistributionDelimiterCollection)panel.GraphControl.Graph.Delimiters;
            marks.SetPValues(0.2, 0.7);
            panel.Text = "=RiskUniform(100,200)";
            double left = 0, right = 0;
            marks.GetXValues(ref left, ref right);
            Assert.Equal(120, left, 6);
            Assert.Equal(170, right, 6);
        }
    }

    [Fact]
    public void FitRanksTheFittedDistributions() { LibraryTests.Started(FitJob); }

    private static void FitJob()
    {
        double[] data = { 4.1, 5.3, 4.8, 6.2, 5.0, 5.7, 4.4, 5.1, 5.9, 4.6, 5.4, 4.9, 5.2, 6.0, 4.3, 5.5 };
        using (var control = new PalDistFitControl())
        {
            control.FitDefinition = new PalDistFitControlFitDefinition("Data", RiskFitDataType.ContinuousSamples, data, false);
            control.PerformFit();
            // The normal fit takes the sample mean and (maximum likelihood) standard deviation.
            double mean = data.Average(), sd = Math.Sqrt(data.Sum(x => (x - mean) * (x - mean)) / data.Length);
            var normal = (RiskNormal)control.FitDefinition.FitResults["Normal"].ProbabilityDistribution;
            Assert.Equal(mean, normal.Mean, 10);
            Assert.Equal(sd, normal.StdDev, 10);
            // The grid ranks every fit by Akaike's criterion; the selected (best) one is the control's function.
            var grid = Find<DataGridView>(control, "dgvFitResults");
            var values = grid.Rows.Cast<DataGridViewRow>().Select(r => (double)r.Cells["Value"].Value).ToArray();
            Assert.Equal(new[] { "Uniform", "Normal", "Triang", "Expon" }, grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["Fit"].Value));
            Assert.Equal(values.OrderBy(v => v), values);
            Assert.Equal("RiskUniform(3.96,6.34)", control.DistributionFunction);
            Assert.IsType<DistributionGraph>(control.GraphControl.Graph);
        }
    }

    [Fact]
    public void RefitGraphFollowsTheTickedFits() { LibraryTests.Started(RefitJob); }

    private static void RefitJob()
    {
        double[] data = { 4.1, 5.3, 4.8, 6.2, 5.0, 5.7, 4.4, 5.1, 5.9, 4.6, 5.4, 4.9, 5.2, 6.0, 4.3, 5.5 };
        using (var control = new PalDistFitControl())
        {
            control.FitDefinition = new PalDistFitControlFitDefinition("Data", RiskFitDataType.ContinuousSamples, data, false);
            control.PerformFit();
            control.PerformFit();
            int curves = control.GraphControl.Graph.Curves.Cast<GraphCurve>().Count();
            // Ticking a second fit adds it to the graph; unticking it takes it off again.
            var tick = Find<DataGridView>(control, "dgvFitResults").Rows[1].Cells["Selection"];
            tick.Value = true;
            Assert.Equal(curves + 1, control.GraphControl.Graph.Curves.Cast<GraphCurve>().Count());
            tick.Value = false;
            Assert.Equal(curves, control.GraphControl.Graph.Curves.Cast<GraphCurve>().Count());
        }
    }
}
