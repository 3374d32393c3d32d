/*
 * Short-backed codes for a distribution's correlation kind; Invalid is -1 and None is 0.
 */
namespace Galvator.DT.Simulation
{
    public enum DistributionCorrelationType : short
    {
        Copula = 6,
        Dep = 5,
        Depc = 3,
        Indep = 4,
        Indepc = 2,
        Invalid = -1,
        None = 0,
        Corrmat = 1
    }
}
