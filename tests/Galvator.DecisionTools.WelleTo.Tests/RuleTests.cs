/*
 * Tests the library's default distribution formulas, its distribution lists, the ranking of fit
 * results and the distribution panel's editing rules. The formula and list tests need no runtime,
 * but fitting and the panel run inside LibraryTests.Started. Started initializes the library from
 * an installed copy before the job and disposes it afterwards.
 */
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Galvator.DecisionTools.RiskCustomRuntime;
using Galvator.DecisionTools.WelleTo;
using Utilities = Galvator.DecisionTools.WelleTo.Utilities;
using Galvator.DecisionTools.WelleTo.WinForms;
using Xunit;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;

public class RuleTests
{
    [Fact]
    public void DefaultFormulasFollowTheListSeparatorAndDateMode()
    {
        // Saved so the finally block restores it; otherwise later tests on this thread would keep
        // running under de-DE.
        CultureInfo previous = Thread.CurrentThread.CurrentCulture;
        try
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            Assert.Equal("RiskCumul(0,5,{1,2,3,4},{.2,.4,.7,.8})", Utilities.DefaultDistributionDefinition(FitLibDistributionID.Cumul, false));
            Assert.EndsWith(",RiskIsDate(TRUE))", Utilities.DefaultDistributionDefinition(FitLibDistributionID.Normal, true));
            Assert.DoesNotContain("TODAY", Utilities.DefaultDistributionDefinition(FitLibDistributionID.Normal, true));
            // German uses a semicolon as list separator, so the default arguments are joined with
            // ";" instead of ",".
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            Assert.Equal("RiskBeta(2;2)", Utilities.DefaultDistributionDefinition(FitLibDistributionID.Beta, false));
        }
        finally { Thread.CurrentThread.CurrentCulture = previous; }
    }

    [Fact]
    public void DistributionListKeepsToTheCategory()
    {
        var discrete = Utilities.DefaultDistributionList(PDPDistributionCategory.PDPDiscreteDistributions);
        var continuous = Utilities.DefaultDistributionList(PDPDistributionCategory.PDPContinuousDistributions);
        Assert.Contains(FitLibDistributionID.Binomial, discrete);
        Assert.DoesNotContain(FitLibDistributionID.Normal, discrete);
        // The discrete and continuous lists share no distribution.
        Assert.Empty(discrete.Intersect(continuous));
        Assert.Equal(59, Utilities.DefaultDistributionList(PDPDistributionCategory.PDPAllDistributions).Count);
        // The continuous list comes back sorted by the enum names.
        Assert.Equal(continuous.OrderBy(d => d.ToString()), continuous);
    }

    /// <summary>
    /// Minimal fit definition over continuous samples; its bootstrap resample handler does nothing.
    /// </summary>
    private class Definition : RiskFitDefinition
    {
        public Definition(double[] p_Data) : base("Data", RiskFitDataType.ContinuousSamples, p_Data, false) { }
        public override void BootstrapResampleHandler(RiskBootstrapResampleHandlerArgs args) { }
    }

    [Fact]
    public void InvalidFitsRankLast() { LibraryTests.Started(InvalidFitsJob); }

    private static void InvalidFitsJob()
    {
        // Equal values: only the exponential fits (the others need a spread).
        var definition = new Definition(Enumerable.Repeat(5.0, 8).ToArray());
        definition.PerformFit();
        var ranked = Utilities.SortFitResults(definition.FitResults, RiskFitStatistic.RiskFitStatisticAndersonDarling);
        Assert.Equal(definition.FitResults.Count, ranked.Length);
        // Four results: the single valid fit ranks first, and the three invalid ones follow it.
        Assert.Equal(new[] { true, false, false, false }, ranked.Select(r => r.ValidFit));
        Assert.Equal("Expon", ranked[0].FitName);
        // BestFit picks the same object that heads the sorted array.
        Assert.Same(ranked[0], definition.FitResults.BestFit(RiskFitStatistic.RiskFitStatisticAndersonDarling));
    }

    [Fact]
    public void PanelReplacesTheFunctionAndKeepsRowsOnBadText() { LibraryTests.Started(PanelRulesJob); }

    private static void PanelRulesJob()
    {
        using (var panel = new PalDistPanelControl())
        {
            panel.Text = "=2*RiskNormal(10,2)+1";
            // Changing the function swaps only the Risk call inside the formula, keeping the
            // surrounding "2*…+1", and takes Uniform's default arguments.
            panel.FunctionType = "Uniform";
            Assert.Equal("=2*RiskUniform(-1,1)+1", panel.Text);
            // A triangular with minimum above maximum cannot be graphed, so the parameter rows
            // keep the Uniform values (second label "Maximum", first value -1).
            panel.Text = "=RiskTriang(3,2,1)";
            Assert.Equal("Unable to graph distribution", panel.GraphControl.Graph.CustomErrorText);
            Assert.Equal("Maximum", panel.Controls.Find("lblP1", true).Single().Text);
            Assert.Equal(-1m, ((NumericUpDown)panel.Controls.Find("nudP0", true).Single()).Value);
            // Date mode: the mean is a date, the standard deviation a number of days.
            panel.FunctionType = "Normal";
            // Turning on date mode appends RiskIsDate(TRUE) and shows the mean in a date picker
            // set to today.
            panel.IsDate = true;
            Assert.EndsWith("RiskIsDate(TRUE))", panel.Text);
            Assert.Equal(System.DateTime.Today, ((DateTimePicker)panel.Controls.Find("dtpP0", true).Single()).Value);
            Assert.Equal("Std. Dev. (Days)", panel.Controls.Find("lblP1", true).Single().Text);
        }
    }
}
