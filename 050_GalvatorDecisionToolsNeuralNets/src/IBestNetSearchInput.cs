using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("312C71C1-20D7-4F56-9B14-5F50C19BC750")]
    public interface IBestNetSearchInput
    {
        CheckingOutput Check();
        /// <summary>
        /// Both get and set copy, so changing the returned object does not change the search input.
        /// </summary>
        TrainingInput TrainingInput { get; set; } // both set and get make copy in and out respectively
        bool TrainPnnOrGrnn { get; set; }
        int MlfnMinNodeCount { get; set; }
        int MlfnMaxNodeCount { get; set; }
    }

}
