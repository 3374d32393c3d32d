namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Base of the linear Gaussian models (AR, MA, ARMA, GBM, BMMR): Y(t) = point forecast plus
    /// a weighted sum of normal shocks, so each gives its forecast mean and shock weights.
    /// </summary>
    public abstract class ModelARMA : Model
    {
        /// <summary>Variance of one shock.</summary>
        protected abstract double Variance { get; }

        /// <summary>Expected values of the next periods, given the start state.</summary>
        protected abstract double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues);

        /// <summary>Weights psi(j) of the shock j periods back (MA(∞) form); psi(0) = 1.</summary>
        protected abstract double[] MakePsi(int length);
    }
}
