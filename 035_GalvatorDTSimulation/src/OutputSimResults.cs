/*
 * Result access for one simulation output, adding output-only analyses on top of SampleSimResults.
 * Each analysis calls the native library with the context handle, the simulation number and this
 * output's index. Regression, scenario and conditional sensitivity results come back as byte
 * arrays that the nested result classes decode in sequence. They share one offset passed by
 * reference, so each reader starts where the previous one stopped. The nested Indexer resolves
 * outputs by name or by position.
 */
using System;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    public sealed class OutputSimResults : SampleSimResults {
        public OutputSimResults(SingleSimResults singleSimResults, int outputIndex)
            : base(singleSimResults, SampleDataType.Output, outputIndex) { }

        public StepwiseRegressionResults StepwiseRegression(StepwiseRegressionResults.OrderMethod orderMethod) {
            // The order method is sent as its enum position: stdBCoeff is 0 and sssrFraction is 1.
            // The returned bytes are decoded immediately.
            return new StepwiseRegressionResults(RSKLIB_Funcs.GetOutputStepwiseRegressionNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                                                                              this.SingleSimResults.SimNum,
                                                                                              this.Index,
                                                                                              (int)orderMethod));
        }

        public ScenarioResults ScenarioAnalysis(bool targetsArePercentiles, double targetMin, double targetMax) {
            // The three target arguments pass straight through; targetMin and targetMax are not
            // checked against each other here.
            return new ScenarioResults(RSKLIB_Funcs.GetOutputScenariosNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.SingleSimResults.SimLibContext),
                                                                           this.SingleSimResults.SimNum,
                                                                           this.Index,
                                                                           targetsArePercentiles, targetMin, targetMax));
        }

        public ConditionalSensitivityResults[] ConditionalSensitivities(int numBins, ConditionalSensitivityResults.WhichStat whichStatistic, double target, int maxToReturn) {
            // The whichStatistic enum is sent as its integer position.
            byte[] serializedResults = RSKLIB_Funcs.GetOutputConditionalSensitivitiesNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.SingleSimResults.SimLibContext),
                                                                                          this.SingleSimResults.SimNum,
                                                                                          this.Index,
                                                                                          numBins,
                                                                                          (int)whichStatistic,
                                                                                          target,
                                                                                          maxToReturn);
            // One offset is shared by all entries, so each entry begins where the previous one
            // ended.
            int offset = 0;

            // The length of the result comes from this leading count in the bytes, so it need not
            // equal maxToReturn.
            int nInputs = Native.Serializer.deserialize_int(serializedResults, ref offset);
            ConditionalSensitivityResults[] results = new ConditionalSensitivityResults[nInputs];

            for (int i=0; i<nInputs; i++) {
                results[i] = new ConditionalSensitivityResults(serializedResults, ref offset);
            }

            return results;
        }

        public ConditionalSensitivityResults ConditionalSensitivity(int inputIndex, int numBins, ConditionalSensitivityResults.WhichStat whichStatistic, double target) {
            // Passes 1000 as maxToReturn, then scans for the first entry whose InputIndex matches.
            // It returns null if that input is not among the returned entries; for example,
            // inputIndex 5 missing from the set gives null.
            ConditionalSensitivityResults[] allResults = ConditionalSensitivities(numBins, whichStatistic, target, 1000);
            ConditionalSensitivityResults found        = null;
            // The loop stops at the first match, so a repeated InputIndex resolves to its earliest
            // entry.
            for (int n=0; (n<allResults.Length) && (found==null); n++) {
                if (allResults[n].InputIndex == inputIndex) {
                    found = allResults[n];
                }
            }

            return found;
        }

        public CorrelationResult[] SpearmanCorrelations() {
            int[] inputIndices;
            double[] correlationCoefficients;
            // The native call fills two parallel arrays.
            RSKLIB_Funcs.GetOutputSpearmanCorrelationsNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                            this.SingleSimResults.SimNum,
                                            this.Index,
                                            out inputIndices,
                                            out correlationCoefficients);

            // The arrays are paired by position, and the result length follows inputIndices.
            CorrelationResult[] results = new CorrelationResult[inputIndices.Length];
            for (int n=0; n<inputIndices.Length; n++) {
                results[n] = new CorrelationResult(inputIndices[n], correlationCoefficients[n]);
            }

            return results;
        }

        public SixSigmaStatistics SixSigmaStatistics() {
            SixSigmaStatistics results;
            // The native call fills the results through the out parameter.
            RSKLIB_Funcs.GetOutputSixSigmaStatisticsNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                          this.SingleSimResults.SimNum,
                                          this.Index,
                                          out results);

            return results;
        }

        /// <summary>
        /// Decoded stepwise regression result: a status, R squared, the equation constant, and one
        /// coefficient record per entry in the buffer.
        /// </summary>
        public sealed class StepwiseRegressionResults {
            public readonly ResultsStatus Status;
            public readonly double RSquared;
            public readonly double EquationConstant;

            public readonly RegressionCoeffs[] Coeffs;

            internal StepwiseRegressionResults(byte[] serializedRegressionResults) {
                int offset = 0;
                // The read order is fixed: a status int, R squared, the constant, then a
                // coefficient count followed by that many records. Changing the order misaligns
                // every later field.
                Status           = (ResultsStatus)Native.Serializer.deserialize_int    (serializedRegressionResults, ref offset);
                RSquared         = Native.Serializer.deserialize_double (serializedRegressionResults, ref offset);
                EquationConstant = Native.Serializer.deserialize_double (serializedRegressionResults, ref offset);
                int nCoeffs      = Native.Serializer.deserialize_int    (serializedRegressionResults, ref offset);
                Coeffs = new RegressionCoeffs[nCoeffs];

                for (int n=0; n<nCoeffs; n++) {
                    Coeffs[n] = new RegressionCoeffs(serializedRegressionResults, ref offset);
                }
            }

            /// <summary>
            /// One coefficient record: four doubles followed by two ints, read in that order from
            /// the shared offset.
            /// </summary>
            public sealed class RegressionCoeffs {
                public readonly double Equation;
                public readonly double StandardizedB;
                public readonly double Mapped;
                public readonly double SssrFraction;
                public readonly int    InputIndex;
                public readonly int    SssrOrder;

                public RegressionCoeffs(byte[] serializedRegressionCoeffs, ref int offset) {
                    Equation     = Native.Serializer.deserialize_double (serializedRegressionCoeffs, ref offset);
                    StandardizedB = Native.Serializer.deserialize_double (serializedRegressionCoeffs, ref offset);
                    Mapped        = Native.Serializer.deserialize_double (serializedRegressionCoeffs, ref offset);
                    SssrFraction  = Native.Serializer.deserialize_double (serializedRegressionCoeffs, ref offset);
                    InputIndex    = Native.Serializer.deserialize_int    (serializedRegressionCoeffs, ref offset);
                    SssrOrder     = Native.Serializer.deserialize_int    (serializedRegressionCoeffs, ref offset);
                }
            }

            /// <summary>
            /// Each member is sent natively as its integer position.
            /// </summary>
            public enum OrderMethod { stdBCoeff, sssrFraction };
            /// <summary>
            /// The status is cast from the first int of the buffer, so values map by position, from
            /// ok as 0 to manyIterationsRemoved as 4.
            /// </summary>
            public enum ResultsStatus { ok, noDependantData, cancelledWithResults, cancelledWithNoResults, manyIterationsRemoved };
        }

        /// <summary>
        /// Decoded scenario result: a count followed by that many coefficient records.
        /// </summary>
        public sealed class ScenarioResults {
            public ScenarioCoeffs[] Coeffs { get; }

            internal ScenarioResults(byte[] serializedScenarioCoeffs) {
                int offset = 0;

                int nCoeffs = Native.Serializer.deserialize_int(serializedScenarioCoeffs, ref offset);
                Coeffs = new ScenarioCoeffs[nCoeffs];

                for (int n=0; n<nCoeffs; n++) {
                    Coeffs[n] = new ScenarioCoeffs(serializedScenarioCoeffs, ref offset);
                }
            }

            /// <summary>
            /// One record is three doubles followed by an int input index.
            /// </summary>
            public sealed class ScenarioCoeffs {
                public readonly double Significance;
                public readonly double SubsetMedian;
                public readonly double SubsetMedianPercentile;
                public readonly int    InputIndex;

                public ScenarioCoeffs(byte[] serializedScenarioCoeffs, ref int offset) {
                    Significance          = Native.Serializer.deserialize_double(serializedScenarioCoeffs, ref offset);
                    SubsetMedian          = Native.Serializer.deserialize_double(serializedScenarioCoeffs, ref offset);
                    SubsetMedianPercentile = Native.Serializer.deserialize_double(serializedScenarioCoeffs, ref offset);
                    InputIndex            = Native.Serializer.deserialize_int(serializedScenarioCoeffs, ref offset);
                }
            }
        }

        /// <summary>
        /// Conditional sensitivity for one input: the input index, a bin count with its bins, then
        /// the minimum and maximum statistic.
        /// </summary>
        public sealed class ConditionalSensitivityResults {
            public readonly int     InputIndex;
            public readonly BinData[] BinDataList;
            public readonly double MinStat;
            public readonly double MaxStat;

            internal ConditionalSensitivityResults(byte[] serializedResults, ref int offset) {
                InputIndex = Native.Serializer.deserialize_int(serializedResults, ref offset);
                int nBins  = Native.Serializer.deserialize_int(serializedResults, ref offset);
                BinDataList = new BinData[nBins];

                for (int n=0; n<nBins; n++) {
                    BinDataList[n] = new BinData(serializedResults, ref offset);
                }

                // MinStat and MaxStat come after all the bins in the buffer, so they must be read
                // after the bin loop.
                MinStat = Native.Serializer.deserialize_double(serializedResults, ref offset);
                MaxStat = Native.Serializer.deserialize_double(serializedResults, ref offset);
            }

            /// <summary>
            /// One bin: a statistic value and an int list stored as a count followed by that many
            /// ints.
            /// </summary>
            public sealed class BinData {
                public readonly double StatValue;
                public readonly int[] Iterations;

                internal BinData(byte[] serializedBinDataCoeffs , ref int offset) {
                    StatValue   =                      Native.Serializer.deserialize_double(serializedBinDataCoeffs , ref offset);
                    int nIters  =                      Native.Serializer.deserialize_int   (serializedBinDataCoeffs , ref offset);
                    Iterations = new int[nIters];
                    for (int n=0; n< nIters; n++) {
                        Iterations[n]       = Native.Serializer.deserialize_int   (serializedBinDataCoeffs , ref offset);
                    }
                }
            }

            /// <summary>
            /// Each member is sent natively as its integer position, from mean as 0 to value as 11.
            /// </summary>
            public enum WhichStat {
                mean, stdDev, variance, skewness, kurtosis, minimum, maximum, range, mode, percentile, target, value
            }
        }

        /// <summary>
        /// An input index paired with its coefficient, built by SpearmanCorrelations.
        /// </summary>
        public sealed class CorrelationResult {
            public int    InputIndex;
            public double CorrCoeff;

            internal CorrelationResult(int inputIndex, double corrCoeff) {
                InputIndex = inputIndex;
                CorrCoeff = corrCoeff;
            }
        }

        // type safe lazy-initializer
        public class Indexer {
            private readonly SingleSimResults OwnerSimResults;
            private readonly LazyStringToIndexLookupTable IndexFromName;

            internal Indexer(SingleSimResults ownerSimResults, LazyStringToIndexLookupTable indexFromName) {
                this.OwnerSimResults = ownerSimResults;
                this.IndexFromName = indexFromName;
            }

            public OutputSimResults this[string name] {
                // The name is lowercased to match the lazy table's keys. An unknown name throws
                // KeyNotFoundException.
                get { return this[IndexFromName[name.ToLower()]]; }
            }

            public OutputSimResults this[int    index] {
                get {
                    if ((index<0) || (index>=this.Length)) {
                        // Indexing a new array of size Length throws IndexOutOfRangeException for
                        // a bad index, for example 4 when NumOutputs is 4.
                        return (new OutputSimResults[this.Length])[index]; // throw out of range-type error
                    } else {
                        return new OutputSimResults(this.OwnerSimResults, index);
                    }
                }
            }

            /// <summary>
            /// Bounded by NumOutputs, whereas the input indexer uses the count of inputs with saved
            /// samples.
            /// </summary>
            public int Length => OwnerSimResults.NumOutputs;
        }
    }
}
