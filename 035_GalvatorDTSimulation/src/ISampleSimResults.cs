/*
 * Query surface over one item's sampled values. It offers single or ranged sample retrieval with
 * optional filtering, error removal and sorting, and percentile-to-value conversions both ways in
 * scalar and array forms. It also gives correlation coefficients against one or several other
 * results, discreteness tests, convergence level, iteration count and statistics.
 */
namespace Galvator.DT.Simulation
{
    using Galvator.DT.Native;

    public interface ISampleSimResults
    {
        double[] CorrelationCoefficients(SampleCorrelationType correlationType, SampleSimResults[] otherData);
        double CorrelationCoefficient(SampleCorrelationType correlationType, SampleSimResults otherData);
        int ConvergenceLevel { get; }
        bool IsDiscrete(IsDiscreteUses purpose);
        int NumIters { get; }
        double PtoX(PercentileMethod percentileMethod, double p);
        double[] PtoX(PercentileMethod percentileMethod, double[] p);
        double Sample(bool filter, int iterNum);
        double[] Samples(bool filter, bool removeErrs, bool sort, int firstIter = 0, int numIters = -1);
        SimulationDataSnapshot SimulationDataSnapshot { get; }
        Statistics Statistics { get; }
        double XtoP(double x);
        double[] XtoP(double[] x);
    }
}
