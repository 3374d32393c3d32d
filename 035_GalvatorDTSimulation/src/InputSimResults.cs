/*
 * Result access for one simulation input, with the sample data type fixed to Input. The nested
 * Indexer finds inputs by name or by position.
 */
using System;

namespace Galvator.DT.Simulation {
    public sealed class InputSimResults : SampleSimResults {
        public InputSimResults(SingleSimResults singleSimResults, int inputIndex)
            : base(singleSimResults, SampleDataType.Input, inputIndex) { }

        // type safe lazy-initializer
        public class Indexer {
            private readonly SingleSimResults OwnerSimResults;
            private readonly LazyStringToIndexLookupTable IndexFromName;

            internal Indexer(SingleSimResults ownerSimResults, LazyStringToIndexLookupTable indexFromName) {
                this.OwnerSimResults = ownerSimResults;
                this.IndexFromName = indexFromName;
            }

            /// <summary>
            /// The name is lowercased to match the table's keys. An unknown name throws
            /// KeyNotFoundException.
            /// </summary>
            public InputSimResults this[string name ] => this[IndexFromName[name.ToLower()]];
            public InputSimResults this[int    index] {
                get {
                    // Indexing a new array of size Length with the bad index throws
                    // IndexOutOfRangeException; with Length 3, both 3 and -1 throw.
                    if ((index<0) || (index>=this.Length)) {
                        return (new InputSimResults[this.Length])[index]; // throw out of range-type error
                    } else {
                        // A new wrapper is built on every access.
                        return new InputSimResults(this.OwnerSimResults, index);
                    }
                }
            }

            public int Length => OwnerSimResults.NumInputsWithSavedSamples;
        }
    }
}
