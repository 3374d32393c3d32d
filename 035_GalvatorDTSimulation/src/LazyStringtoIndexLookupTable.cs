/*
 * Maps names to indices, building the whole dictionary on the first lookup from the count and name
 * function given at construction.
 */
using System;
using System.Collections.Generic;

namespace Galvator.DT.Simulation {
    internal class LazyStringToIndexLookupTable {
        private readonly int N;
        private readonly Func<int, string> RetrieveNameFunc;

        internal Dictionary<string, int> IndexFromName;

        internal LazyStringToIndexLookupTable(int n, Func<int, string> retrieveNameFunc) {
            this.N = n;
            this.RetrieveNameFunc = retrieveNameFunc;
        }

        internal int this[string name] {
            // input name should be lower case
            get {
                if (this.IndexFromName == null) {
                    this.IndexFromName = new Dictionary<string, int>();
                    // The table is filled from the highest index down, so a lower index overwrites
                    // a duplicate: if names 1 and 4 both lowercase to "cost", "cost" maps to 1.
                    for (int v = this.N - 1; v >= 0; v--) {
                        this.IndexFromName[this.RetrieveNameFunc(v).ToLower()] = v;
                    }
                }

                // A name that is not in the table throws KeyNotFoundException.
                return this.IndexFromName[name];
            }
        }
    }
}
