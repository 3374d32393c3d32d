/*
 * Holds one immutable snapshot of a run's settings. The internal constructor copies its thirteen
 * arguments into readonly fields. It converts the two that arrive as raw ints: samplingType
 * becomes the SamplingType enum, and useSameRandomNumberStreamForEachSim becomes a bool.
 */
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    /// <summary>
    /// The simulation settings a run was made with, as the native side reports them.
    /// </summary>
    public sealed class RunParameters {
        // The native call reports its values in this order (see _GetSimulationParametersNetH);
        // ModelData passes them through by position.
        public readonly int  NumSims;
        public readonly int  ItersPerSim;
        public readonly int  NumStratifications;
        public readonly SamplingType SamplingType;
        public readonly int  Seed;
        public readonly bool UseSameRandomNumberStreamForEachSim;
        public readonly int  RngType;
        /// <summary>
        /// Kept as a raw int, unlike SamplingType.
        /// </summary>
        public readonly int  SaveInputSamplesMode;
        public readonly int  NumInputsWithSavedSamples;
        public readonly bool ConvergenceTestingEnabled;
        public readonly bool TestAllOutputsForConvergence;
        public readonly CorrelationEnabledState CorrelationsEnabledState;
        public readonly bool IsAdvancedAnalysis;

        /// <summary>
        /// Several adjacent parameters are all int, so swapping two at a call site still compiles
        /// and silently mislabels values. The convergence, correlation and analysis flags already
        /// arrive converted.
        /// </summary>
        internal RunParameters(int numSims, int itersPerSim, int numStratifications, int samplingType,
                               int seed, int useSameRandomNumberStreamForEachSim, int rngType, int saveInputSamplesMode,
                               int numInputsWithSavedSamples, bool convergenceTestingEnabled, bool testAllOutputsForConvergence,
                               CorrelationEnabledState correlationsEnabledState,
                               bool isAdvancedAnalysis) {
            this.NumSims                   = numSims;
            this.ItersPerSim               = itersPerSim;
            this.NumStratifications        = numStratifications;
            // A plain enum cast: a value with no named SamplingType member is kept as its number,
            // not rejected.
            this.SamplingType              = (SamplingType)samplingType;
            this.Seed                      = seed;
            // Any nonzero value, such as 1 or -1, gives true; only 0 gives false.
            this.UseSameRandomNumberStreamForEachSim = useSameRandomNumberStreamForEachSim != 0;
            this.RngType                   = rngType;
            this.SaveInputSamplesMode      = saveInputSamplesMode;
            this.NumInputsWithSavedSamples = numInputsWithSavedSamples;
            this.ConvergenceTestingEnabled = convergenceTestingEnabled;
            this.TestAllOutputsForConvergence = testAllOutputsForConvergence;
            this.CorrelationsEnabledState  = correlationsEnabledState;
            this.IsAdvancedAnalysis        = isAdvancedAnalysis;
        }
    }
}
