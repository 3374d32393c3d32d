namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Where a forecast or sample starts: the model's own start state taken from synchronization
    /// data, and the start values and offset of the transformation.
    /// </summary>
    public class StartParameters
    {
        /// <summary>Base of each model's start state (last values, innovations, volatility).</summary>
        public abstract class ModelSpecificStartUpValues { }

        /// <summary>Transformed data the model start state was taken from.</summary>
        public double[] SynchronizationForTimeSeries { get; set; }

        public ModelSpecificStartUpValues StartValuesForTimeSeries { get; set; }

        /// <summary>Untransformed values the inverse transformation starts from.</summary>
        public double[] StartValuesForTransform { get; set; }

        /// <summary>Position of the first forecast period relative to the transformation's data.</summary>
        public int Offset { get; set; }
    }

    internal static class Constants
    {
        /// <summary>Synchronization points an ARMA(1,1) start state needs.</summary>
        internal const int min_SYNC_LEN = 1;
    }
}
