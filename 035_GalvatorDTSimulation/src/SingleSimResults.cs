using System;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    /// <summary>
    /// Base for the results of one simulation of a run: its number, name and seed, and indexers
    /// over the inputs and outputs whose samples were saved for it.
    /// </summary>
    public abstract class SingleSimResults {
        public readonly SimLibContext SimLibContext;
        public readonly int SimNum;
        public readonly string Name;
        public readonly int Seed;
        public readonly int NumInputsWithSavedSamples;
        public readonly int NumOutputs;
        public readonly InputSimResults.Indexer InputResultsList;
        public readonly OutputSimResults.Indexer OutputResultsList;

        private readonly Func<int, int> NumItersWithDataFunc;

        internal SingleSimResults(SimLibContext simLibContext, int simNum, string name, int seed,
                                  Func<int, int> numItersWithDataFunc, int numInputsWithSavedSamples, int numOutputs,
                                  LazyStringToIndexLookupTable inputIndexFromName, LazyStringToIndexLookupTable outputIndexFromName) {
            this.SimLibContext             = simLibContext;
            this.SimNum                    = simNum;
            this.Name                      = name;
            this.Seed                      = seed;
            this.NumItersWithDataFunc      = numItersWithDataFunc;
            this.NumInputsWithSavedSamples = numInputsWithSavedSamples;
            this.NumOutputs                = numOutputs;
            this.InputResultsList          = new InputSimResults.Indexer(this, inputIndexFromName);
            this.OutputResultsList         = new OutputSimResults.Indexer(this, outputIndexFromName);
        }

        /// <summary>
        /// Asked of the native side on every read, so it follows a simulation that is still running.
        /// </summary>
        public int NumItersWithData => this.NumItersWithDataFunc(this.SimNum);
    }
}
