/*
 * Gives one sample's results across simulations. this[simNum] builds a new T from Sims[simNum] and
 * the fixed SampleIndex through ConstructFunc, so with SampleIndex 2, this[1] is sample 2 of the
 * second simulation. An out-of-range simNum throws at the array access.
 */
using System;

namespace Galvator.DT.Simulation {
    public class ResultsIndexer<T> {
        protected readonly SingleSimResults[] Sims;
        protected readonly int SampleIndex;
        protected readonly Func<SingleSimResults, int, T> ConstructFunc;

        internal ResultsIndexer(SingleSimResults[] sims, int sampleIndex, Func<SingleSimResults, int, T> constructFunc) {
            this.Sims             = sims;
            this.SampleIndex      = sampleIndex;
            this.ConstructFunc    = constructFunc;
        }

        public T this[int simNum] {
            get { return this.ConstructFunc(this.Sims[simNum], this.SampleIndex); }
        }

        public int Length {
            get { return this.Sims.Length; }
        }
    }
}
