/*
 * Read-only view of one run's data. It is generic over input, output and cell-reference target
 * types, so implementers expose their concrete item types through the indexers. It groups the
 * generating app, run parameters, filters, start and end times, a GUID string and per-simulation
 * results.
 */
namespace Galvator.DT.Simulation
{
    using Galvator.DT.Native;

    internal interface IRunData<INPUT_TYPE, OUTPUT_TYPE, CELLREFFUNCTARGET_TYPE> where INPUT_TYPE: Input where OUTPUT_TYPE: Output where CELLREFFUNCTARGET_TYPE: CellRefFuncTarget
    {
        GalvatorApp GeneratingApp { get; }
        ModelData.IndexedNamedChannelDataIndexer<CELLREFFUNCTARGET_TYPE> CellRefFuncTargets { get; }
        Filters Filters { get; }
        ModelData.IndexedNamedChannelDataIndexer<INPUT_TYPE> Inputs { get; }
        ModelData.IndexedNamedChannelDataIndexer<OUTPUT_TYPE> Outputs { get; }
        long RunEndTime { get; }
        RunParameters RunParameters { get; }
        long RunStartTime { get; }
        string SimulationGUID { get; }
        SingleSimResults[] Sims { get; }
    }
}
