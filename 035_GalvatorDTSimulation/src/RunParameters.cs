using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    /// <summary>
    /// The simulation settings a run was made with, as the native side reports them.
    /// </summary>
    public sealed class RunParameters {
        public readonly int  NumStartupSimsToSkip;
        public readonly int  NumSims;
        public readonly int  MaxSecsToRun;
        public readonly int  MaxSamplesSavedPerInput;
        public readonly int  SamplesSavePeriod;
        public readonly int  MinConTrialsPerCheck;
        public readonly int  MaxConCheckInterval;
        public readonly int  NumUpdates;
        public readonly int  NumInputsWithSavedSamples;
        public readonly bool ApplyPrecisionControl;
        public readonly bool ShouldGenerateReport;
        public readonly CorrelationEnabledState CorrelationsEnabledState;
        public readonly bool EnableCullEarlySimulationsWithMemoryUsageExceedsLimit;

        internal RunParameters(int numStartupSimsToSkip, int numSims, int maxSecsToRun, int maxSamplesSavedPerInput,
                               int samplesSavePeriod, int minConTrialsPerCheck, int maxConCheckInterval, int numUpdates,
                               int numInputsWithSavedSamples, bool applyPrecisionControl, bool shouldGenerateReport,
                               CorrelationEnabledState correlationsEnabledState,
                               bool enableCullEarlySimulationsWithMemoryUsageExceedsLimit) {
            this.NumStartupSimsToSkip      = numStartupSimsToSkip;
            this.NumSims                   = numSims;
            this.MaxSecsToRun              = maxSecsToRun;
            this.MaxSamplesSavedPerInput   = maxSamplesSavedPerInput;
            this.SamplesSavePeriod         = samplesSavePeriod;
            this.MinConTrialsPerCheck      = minConTrialsPerCheck;
            this.MaxConCheckInterval       = maxConCheckInterval;
            this.NumUpdates                = numUpdates;
            this.NumInputsWithSavedSamples = numInputsWithSavedSamples;
            this.ApplyPrecisionControl     = applyPrecisionControl;
            this.ShouldGenerateReport      = shouldGenerateReport;
            this.CorrelationsEnabledState  = correlationsEnabledState;
            this.EnableCullEarlySimulationsWithMemoryUsageExceedsLimit = enableCullEarlySimulationsWithMemoryUsageExceedsLimit;
        }
    }
}
