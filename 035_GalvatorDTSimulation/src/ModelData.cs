/*
 * Abstract base holding the native context and channel for a model's data, plus a generic indexer
 * that reaches named channel items by position, by case-insensitive name, or by enumeration. A
 * supplied retrieval function produces the items on each access, and name lookups go through a
 * table built lazily.
 */
using System;

namespace Galvator.DT.Simulation {
    public abstract class ModelData {
        internal readonly SimLibContext SimLibContext;
        internal readonly ChannelType   Channel;

        internal ModelData(SimLibContext simLibContext, ChannelType channel) {
            this.SimLibContext = simLibContext;
            this.Channel       = channel;
        }

        public class IndexedNamedChannelDataIndexer<T> : System.Collections.Generic.IEnumerable<T> where T : IIndexedNamedChannelData {
            protected readonly ModelData ModelData;
            protected readonly int       N;
            private readonly   Func<int, T>  RetrieveFunc;
            internal readonly  LazyStringToIndexLookupTable IndexFromName;

            /// <summary>
            /// n fixes both Length and the size of the name table. retrieveNameFunc runs only when
            /// a name is looked up for the first time.
            /// </summary>
            internal IndexedNamedChannelDataIndexer(ModelData modelData, int n, Func<int, T> retrieveFunc, Func<int, string> retrieveNameFunc) {
                this.ModelData    = modelData;
                this.N            = n;
                this.RetrieveFunc = retrieveFunc;
                this.IndexFromName = new LazyStringToIndexLookupTable(this.N, retrieveNameFunc);
            }

            public int Length => N;

            public T this[int index] {
                // There is no range check here; an out-of-range index gets whatever RetrieveFunc
                // does with it.
                get { return this.RetrieveFunc(index); }
            }

            public T this[string name] {
                // Lowercasing matches the keys that the lazy table stores.
                get { return this[IndexFromName[name.ToLower()]]; }
            }

            /// <summary>Items in index order (callers walk the cells or functions of a scan with For Each).</summary>
            public System.Collections.Generic.IEnumerator<T> GetEnumerator() {
                for (int i = 0; i < N; i++) yield return this[i];
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
        }
    }
}
