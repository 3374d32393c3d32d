/*
 * Base for the results of one sample, either an input or an output, in one simulation. Every query
 * sends the owning SingleSimResults' context handle and simulation number, together with this
 * sample's data type and index, to a native routine. Nothing is cached, so each property read
 * repeats the native call. Single-value helpers wrap their argument in a one-element array, call
 * the array version and return element 0.
 */
using System;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    public abstract class SampleSimResults : ISampleSimResults {
        protected SingleSimResults SingleSimResults;

        private SampleDataType DataType;
        protected int Index;

        internal SampleSimResults(SingleSimResults singleSimResults, SampleDataType dataType, int index) {
            this.SingleSimResults  = singleSimResults;
            this.DataType          = dataType;
            this.Index             = index;
        }

        /// <summary>
        /// NumIters bounds the iteration range used by Statistics, XtoP, PtoX and the snapshot.
        /// </summary>
        public int NumIters => this.SingleSimResults.NumItersWithData;

        /// <summary>
        /// numIters defaults to -1 and is passed on unchanged, leaving its meaning to the native
        /// side. dataLength and nErrs are received but not used.
        /// </summary>
        public double[] Samples(bool filter, bool removeErrs, bool sort, int firstIter=0, int numIters=-1) {
            int dataLength, nErrs;
            return RSKLIB_Funcs.GetSampleDataNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                                  this.SingleSimResults.SimNum,
                                                  this.DataType,
                                                  this.Index,
                                                  firstIter,
                                                  numIters,
                                                  filter,
                                                  removeErrs,
                                                  sort,
                                                  out dataLength, out nErrs);
        }

        public double Sample(bool filter, int iterNum) {
            // Requests one iteration starting at iterNum, unsorted and with errors kept, then
            // takes element 0. An empty returned array throws IndexOutOfRangeException.
            double[] samples = Samples(filter, removeErrs: false, sort: false, firstIter: iterNum, numIters: 1);
            return samples[0];
        }

        public Galvator.DT.Native.Statistics Statistics {
            get {
                NativeStatistics nativeStatistics;
                // The statistics cover iterations starting at 0, with NumIters as the count.
                RSKLIB_Funcs.GetSampleStatisticsNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                                     this.SingleSimResults.SimNum,
                                                     this.DataType,
                                                     this.Index,
                                                     0,
                                                     this.NumIters,
                                                     out nativeStatistics);

                // The mode is passed as a delegate rather than computed here, so its native call
                // runs only when Statistics invokes it.
                return new Galvator.DT.Native.Statistics(nativeStatistics,
                                                         delegate() {
                                                             return RSKLIB_Funcs.GetSampleModeNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                                                                                   this.SingleSimResults.SimNum,
                                                                                                   this.DataType,
                                                                                                   this.Index);
                                                         });
            }
        }

        /// <summary>
        /// Computed again natively on every read.
        /// </summary>
        public int ConvergenceLevel => RSKLIB_Funcs.GetConvergenceValueNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                                                            this.SingleSimResults.SimNum,
                                                                            this.DataType,
                                                                            this.Index);

        public double XtoP(double x) {
            // Wraps x in a one-element array, so XtoP(2.5) returns the first entry of XtoP(new[]
            // {2.5}).
            return XtoP(new double[] { x })[0];
        }

        public double[] XtoP(double[] x) {
            // Uses what code 0 and percentile method 0 for value-to-percentile lookups over the
            // full iteration range.
            return RSKLIB_Funcs.GetSampleTargetsNetH((Galvator.DT.Native.SafeMemoryHandle)((LibContext)this.SingleSimResults.SimLibContext),
                                                     this.SingleSimResults.SimNum,
                                                     this.DataType,
                                                     this.Index,
                                                     0,
                                                     this.NumIters,
                                                     (short)TriBool.unspecified, // TriBool.Unknown means that the corresponding sim channel data is evaluated to decide
                                                     0, // what = XtoP
                                                     (short)0,
                                                     x);
        }

        public double PtoX(Galvator.DT.Native.PercentileMethod percentileMethod, double p) {
            return PtoX(percentileMethod, new double[] { p })[0];
        }

        public double[] PtoX(Galvator.DT.Native.PercentileMethod percentileMethod, double[] p) {
            // The same native call as XtoP, but with what code 1 and the caller's percentile
            // method cast to short.
            return RSKLIB_Funcs.GetSampleTargetsNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.SingleSimResults.SimLibContext),
                                                     this.SingleSimResults.SimNum,
                                                     this.DataType,
                                                     this.Index,
                                                     0,
                                                     this.NumIters,
                                                     (short)TriBool.unspecified, // TriBool.Unknown means that the corresponding sim channel data is evaluated to decide
                                                     1, // what = PtoX
                                                     (short)percentileMethod,
                                                     p);
        }

        public bool IsDiscrete(Galvator.DT.Native.IsDiscreteUses purpose) {
            return RSKLIB_Funcs.GetSampleIsDiscreteNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.SingleSimResults.SimLibContext),
                                                        this.SingleSimResults.SimNum,
                                                        this.DataType,
                                                        this.Index,
                                                        purpose);
        }

        /// <summary>
        /// Builds parallel type and index arrays from otherData so the native call can identify
        /// each of the other samples; an empty otherData sends empty arrays.
        /// </summary>
        public double[] CorrelationCoefficients(Galvator.DT.Native.SampleCorrelationType correlationType, SampleSimResults[] otherData) {
            SampleDataType[] otherDataTypes = new SampleDataType[otherData.Length];
            int[]            otherIndices   = new int           [otherData.Length];

            for (int n=0; n<otherData.Length; n++) {
                // DataType is private, but it can be read here because each otherData item is an
                // instance of this same class.
                otherDataTypes[n] = otherData[n].DataType;
            }

            for (int n=0; n<otherData.Length; n++) {
                otherIndices[n] = otherData[n].Index;
            }

            return RSKLIB_Funcs.GetSampleCorrelationsNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.SingleSimResults.SimLibContext),
                                                          this.SingleSimResults.SimNum,
                                                          this.DataType,
                                                          this.Index,
                                                          correlationType,
                                                          otherDataTypes,
                                                          otherIndices);
        }

        public double CorrelationCoefficient(Galvator.DT.Native.SampleCorrelationType correlationType, SampleSimResults otherData) {
            // Wraps otherData in a one-element array and returns element 0.
            double[] corrs = CorrelationCoefficients(correlationType, new SampleSimResults[] { otherData});
            return corrs[0];
        }

        /// <summary>
        /// Each read creates a new snapshot that starts at iteration 0 with NumIters as its count.
        /// </summary>
        public SimulationDataSnapshot SimulationDataSnapshot =>
            new SimulationDataSnapshot(this.SingleSimResults.SimLibContext, this.DataType, this.Index, SingleSimResults.SimNum, 0, NumIters);
    }
}
