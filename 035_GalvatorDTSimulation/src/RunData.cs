/*
 * Holds the state of one run: indexers over inputs, outputs and cell reference function targets,
 * per-simulation results, run parameters, start and end times, filters, a simulation GUID and the
 * generating app, all tied to a context and channel through ModelData. The type constraints make
 * each indexer's T satisfy IIndexedNamedChannelData, which all three base classes implement
 * through InputOrOutput.
 */
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    internal class RunData< INPUT_TYPE, OUTPUT_TYPE, CELLREFFUNCTARGET_TYPE> : ModelData
        where INPUT_TYPE             : Input
        where OUTPUT_TYPE            : Output
        where CELLREFFUNCTARGET_TYPE : CellRefFuncTarget
    {
        internal readonly IndexedNamedChannelDataIndexer <INPUT_TYPE>             Inputs;
        internal readonly IndexedNamedChannelDataIndexer <OUTPUT_TYPE>            Outputs;
        internal readonly IndexedNamedChannelDataIndexer <CELLREFFUNCTARGET_TYPE> CellRefFuncTargets;

        /// <summary>
        /// One entry per simulation in the run; arrays of this kind are what ResultsIndexer indexes
        /// by simulation number.
        /// </summary>
        internal readonly SingleSimResults[] Sims;
        internal readonly RunParameters RunParameters;
        internal readonly long          RunStartTime;
        /// <summary>
        /// This is the only field left writable, so the end time can be set after construction
        /// while everything else stays fixed.
        /// </summary>
        internal          long          RunEndTime;
        internal readonly Filters       Filters;
        internal readonly string        SimulationGUID;
        internal readonly Galvator.DT.Native.GalvatorApp GeneratingApp;

        internal RunData(SimLibContext simLibContext, ChannelType channel,
                         IndexedNamedChannelDataIndexer <INPUT_TYPE>             inputs,
                         IndexedNamedChannelDataIndexer <OUTPUT_TYPE>            outputs,
                         IndexedNamedChannelDataIndexer <CELLREFFUNCTARGET_TYPE> cellRefFuncTargets,
                         SingleSimResults[] sims, RunParameters runParameters, long runStartTime, long runEndTime,
                         Filters filters, string simulationGUID, Galvator.DT.Native.GalvatorApp generatingApp) : base(simLibContext, channel) {
            this.Inputs           = inputs;
            this.Outputs          = outputs;
            this.CellRefFuncTargets = cellRefFuncTargets;

            this.Sims             = sims;
            this.RunParameters    = runParameters;
            this.RunStartTime     = runStartTime;
            this.RunEndTime       = runEndTime;
            this.Filters          = filters;
            this.SimulationGUID   = simulationGUID;
            this.GeneratingApp    = generatingApp;
        }
    }
}
