/*
 * Captures a range of one sample's iterations from one simulation as a native snapshot and can
 * read back what the snapshot was taken from. The constructor creates the native snapshot and
 * passes its handle to DataSnapshot. Source queries the native side for the source fields and
 * packs them into a SourceSpecification, whose Asciify renders them as text.
 */
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    public sealed class SimulationDataSnapshot : DataSnapshot {
        /// <summary>
        /// The data type is narrowed to short for the native call.
        /// </summary>
        public SimulationDataSnapshot(LibContext LibContext, SampleDataType DataType, int DataIndex, int SimulationNumber, int FirstIteration, int NumberOfIterations) :
                              base(RSKLIB_Funcs.RSK8_SimResultsSnapshotCreateNetH((Galvator.DT.Native.SafeMemoryHandle) LibContext, (short) DataType, DataIndex, SimulationNumber, FirstIteration, NumberOfIterations)) { }

        public SourceSpecification Source {
            get {
                int HVars;
                short DataType;
                int DataIndex;
                int SimulationNumber;
                int FirstIteration, NumberOfIterations;

                // Each read of Source makes a new native query.
                RSKLIB_Funcs.RSK8_SimResultsSnapshotGetSourceNetH(this.safeHandle, out HVars, out DataType, out DataIndex, 
                            out SimulationNumber, out FirstIteration, out NumberOfIterations);

                return new SourceSpecification(HVars, DataType, DataIndex, SimulationNumber, FirstIteration, NumberOfIterations);
            }
        }

        public sealed class SourceSpecification {
            private int HVars;
            private SampleDataType DataType;
            private int DataIndex;
            private int SimulationNumber;
            private int FirstIteration;
            private int NumberOfIterations;

            /// <summary>
            /// Leaves every field at its default, so Asciify prints Iterations=[0, -1].
            /// </summary>
            public SourceSpecification() { }
            /// <summary>
            /// The sixth argument is treated as an end position: firstIter 10 with lastIter 110
            /// gives NumberOfIterations 100.
            /// </summary>
            public SourceSpecification(int hVars, short dataType, int dataIndex, int simNum, int firstIter, int lastIter) {
                this.HVars               = hVars;
                this.DataType            = (SampleDataType) dataType;
                this.DataIndex           = dataIndex;
                this.SimulationNumber    = simNum;
                this.FirstIteration      = firstIter;
                this.NumberOfIterations  = lastIter-firstIter;
            }

            /// <summary>
            /// Prints an inclusive range from the first iteration to first plus count minus one; a
            /// first of 10 and a count of 100 give [10, 109].
            /// </summary>
            public string Asciify() {
                return "hVars=" + this.HVars.ToString() +
                       ", DataType=" + this.DataType.ToString() +
                       ", DataIndex=" + this.DataIndex.ToString() +
                       ", SimNumber=" + this.SimulationNumber.ToString() +
                       ", Iterations=[" + this.FirstIteration.ToString() + ", " + (this.FirstIteration + this.NumberOfIterations - 1).ToString() + "]";
            }
        }
    }
}
