/*
 * Wraps the model data of one channel of an Excel simulation context as indexed, named collections
 * of inputs, outputs, cell-reference functions split by kind, their targets and workbooks. Counts
 * are fetched once at construction, from RSKLIB_Funcs and from a cell-reference function map.
 * Items are built on demand by lambdas that create a new wrapper from a flat index or from a
 * workbook, worksheet, cell and in-cell position. ScanResults adds lazily decoded correlation
 * groups and distribution errors read from byte buffers. RunResults swaps in run-result
 * collections held in a RunData snapshot that Refresh rebuilds whenever the simulation GUID
 * changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Galvator.DT.Native;
using Galvator.DT.ParseExcelFormula;
using Galvator.DT.Simulation;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Shared base for the scan and run channels; it fixes every collection size in the
    /// constructor, so data added to the workbook later is not counted until a new instance is
    /// built.
    /// </summary>
    public abstract class ExcelModelData : ModelData
    {
        /// <summary>
        /// Kept as the concrete Excel context so the RSKLIB_Funcs and DTOOLS_Funcs calls below can
        /// be passed it directly along with the channel.
        /// </summary>
        readonly public ExcelSimLibContext ExcelSimLibContext;
        /// <summary>
        /// Declared with the nested indexer type, so besides a flat index these collections can
        /// also be addressed by workbook, worksheet, cell and position within the cell.
        /// </summary>
        public readonly IndexedNamedChannelDataIndexer<Input> Inputs;
        public readonly IndexedNamedChannelDataIndexer<Output> Outputs;
        public readonly IndexedNamedChannelDataIndexer<CellRefFunc> CellRefFuncs;
        public readonly IndexedNamedChannelDataIndexer<StatisticFunc> StatisticFuncs;
        public readonly IndexedNamedChannelDataIndexer<TheoStatisticFunc> TheoStatisticFuncs;
        public readonly IndexedNamedChannelDataIndexer<RiskResultsGraphFunc> RiskResultsGraphFuncs;
        public readonly IndexedNamedChannelDataIndexer<SixSigmaFunc> SixSigmaFuncs;
        /// <summary>
        /// Workbooks and CellRefFuncTargets use the plain base indexer, so they can only be reached
        /// by flat index or name, not by cell location.
        /// </summary>
        public readonly ModelData.IndexedNamedChannelDataIndexer<CellRefFuncTarget> CellRefFuncTargets;
        public readonly ModelData.IndexedNamedChannelDataIndexer<Workbook> Workbooks;

        /// <summary>
        /// Built from this instance and used in the constructor to count each kind of
        /// cell-reference function; internal so the function wrappers can convert between index
        /// spaces.
        /// </summary>
        internal CellRefFuncIndexMap cellRefFuncIndexConverter;

        /// <summary>
        /// Size queries run first and every indexer is created before the constructor returns, so
        /// derived constructors such as RunResults can read base.Inputs.Length and similar counts.
        /// </summary>
        public ExcelModelData(ExcelSimLibContext excelSimLibContext, ChannelType channel) : base(excelSimLibContext, channel)
        {
            ExcelSimLibContext = excelSimLibContext;
            int numInputs, numInputsWithSavedSamples, numOutputs, numCellRefFuncs, numCellRefFuncTargets;
            // One call returns five counts for this channel; the count of inputs with saved
            // samples is read here but not used by this class.
            RSKLIB_Funcs.GetNumDataNetH(ExcelSimLibContext, channel, out numInputs, out numInputsWithSavedSamples, out numOutputs, out numCellRefFuncs, out numCellRefFuncTargets);
            int numWorkbooks = RSKLIB_Funcs.GetNumWorkbooksWithInputOrOutputInfoNetH(ExcelSimLibContext, Channel);
            // Each lambda builds a fresh Workbook per call, including the name lookup, which
            // builds a whole Workbook only to read its Name.
            Workbooks = new ModelData.IndexedNamedChannelDataIndexer<Workbook>(this, numWorkbooks,
                                                                     index => new Workbook(this, index),
                                                                     index => new Workbook(this, index).Name
                                                                    );
            // Two retrieval paths are supplied: by flat index, and by the four-part cell location;
            // both create a new Input each time, so two lookups of the same item give different
            // objects.
            Inputs = new IndexedNamedChannelDataIndexer<Input>(this, numInputs,
                                                               index => new Input(this, index),
                                                               (workbookIndex, worksheetIndex, cellIndex, inputIndexInCell) => new Input(this, workbookIndex, worksheetIndex, cellIndex, inputIndexInCell),
                                                               index => new Input(this, index).Name
                                                              );
            Outputs = new IndexedNamedChannelDataIndexer<Output>(this, numOutputs,
                                                                 index => new Output(this, index),
                                                                 (workbookIndex, worksheetIndex, cellIndex, outputIndexInCell) => new Output(this, workbookIndex, worksheetIndex, cellIndex, outputIndexInCell),
                                                                 index => new Output(this, index).Name
                                                                );
            CellRefFuncs = new IndexedNamedChannelDataIndexer<CellRefFunc>(this, numCellRefFuncs,
                                                                           index => new CellRefFunc(this, index),
                                                                           (workbookIndex, worksheetIndex, cellIndex, cellRefFuncIndexInCell) => new CellRefFunc(this, workbookIndex, worksheetIndex, cellIndex, cellRefFuncIndexInCell),
                                                                           index => new CellRefFunc(this, index).Name
                                                                          );
            // Created only after CellRefFuncs is assigned; the four function-kind counts below
            // come from this map rather than from GetNumDataNetH, so it must exist before those
            // indexers are built.
            cellRefFuncIndexConverter = new CellRefFuncIndexMap(this);
            // Counts only the cell-reference functions whose parsed token type is
            // RiskStatisticFunction; the same pattern is repeated below for the theoretical
            // statistic, results graph and six sigma kinds.
            int numStatisticFuncs = cellRefFuncIndexConverter.Count(ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction);
            StatisticFuncs = new IndexedNamedChannelDataIndexer<StatisticFunc>(this, numStatisticFuncs,
                                                                               index => new StatisticFunc(this, index),
                                                                               (workbookIndex, worksheetIndex, cellIndex, statisticFuncIndexInCell) => new StatisticFunc(this, workbookIndex, worksheetIndex, cellIndex, statisticFuncIndexInCell),
                                                                               index => new StatisticFunc(this, index).Name
                                                                              );
            int numTheoStatisticFuncs = cellRefFuncIndexConverter.Count(ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction);
            TheoStatisticFuncs = new IndexedNamedChannelDataIndexer<TheoStatisticFunc>(this, numTheoStatisticFuncs,
                                                                                       index => new TheoStatisticFunc(this, index),
                                                                                       (workbookIndex, worksheetIndex, cellIndex, theoStatisticFuncIndexInCell) => new TheoStatisticFunc(this, workbookIndex, worksheetIndex, cellIndex, theoStatisticFuncIndexInCell),
                                                                                       index => new TheoStatisticFunc(this, index).Name
            );
            int numRiskResultsGraphFuncs = cellRefFuncIndexConverter.Count(ParsedExcelFormula.Token.TokenTypes.RiskResultsGraphFunction);
            RiskResultsGraphFuncs = new IndexedNamedChannelDataIndexer<RiskResultsGraphFunc>(this, numRiskResultsGraphFuncs,
                                                                                             index => new RiskResultsGraphFunc(this, index),
                                                                                             (workbookIndex, worksheetIndex, cellIndex, riskResultsGraphFuncIndexInCell) => new RiskResultsGraphFunc(this, workbookIndex, worksheetIndex, cellIndex, riskResultsGraphFuncIndexInCell),
                                                                                             index => new RiskResultsGraphFunc(this, index).Name
            );
            int numSixSigmaFuncs = cellRefFuncIndexConverter.Count(ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction);
            SixSigmaFuncs = new IndexedNamedChannelDataIndexer<SixSigmaFunc>(this, numSixSigmaFuncs,
                                                                             index => new SixSigmaFunc(this, index),
                                                                             (workbookIndex, worksheetIndex, cellIndex, sixSigmaFuncIndexInCell) => new SixSigmaFunc(this, workbookIndex, worksheetIndex, cellIndex, sixSigmaFuncIndexInCell),
                                                                             index => new SixSigmaFunc(this, index).Name
            );
            CellRefFuncTargets = new ModelData.IndexedNamedChannelDataIndexer<CellRefFuncTarget>(this, numCellRefFuncTargets,
                                                                                       index => new CellRefFuncTarget(this, index),
                                                                                       index => new CellRefFuncTarget(this, index).Name
            );
        }

        /// <summary>
        /// Resolves a data source string, either a cell reference or not, to a sample id on this
        /// channel. dataType is passed by ref, so the native call may change it, and the returned
        /// SampleId carries that updated type. Returns null when the source is not recognised.
        /// </summary>
        public SampleId IdentifyDataSource(string dataSource, bool dataSourceIsCellReference, ref SampleDataType dataType)
        {
            int dataIndex;
            if (DTOOLS_Funcs.IdentifyDataSourceNetH(ExcelSimLibContext, Channel, dataSource, dataSourceIsCellReference, ref dataType, out dataIndex))
                return new SampleId(dataType, dataIndex);
            else
                return null;
        }

        /// <summary>
        /// Delegates to DTOOLS_Funcs for this context and channel; nothing is cached here, so
        /// wrappers read afresh after this call.
        /// </summary>
        public void CalcCellRefFuncValues()
        {
            DTOOLS_Funcs.CalcCellRefFuncValuesNetH(ExcelSimLibContext, Channel);
        }

        /// <summary>
        /// Queried on every read, with no caching.
        /// </summary>
        public bool HasRiskLibrary { get { return RSKLIB_Funcs.GetHasRiskLibraryNetH(ExcelSimLibContext, Channel); } }

        /// <summary>
        /// Returns positions in StatisticFuncs whose cell sits on a worksheet not named with the
        /// prefix from GetSraHiddenSheetNamePrefixNet. For example, with three statistic functions
        /// where only the second is on a sheet with that prefix, the result is [0, 2]. The indices
        /// keep ascending order.
        /// </summary>
        public int[] GetStatisticFunctionsNonSraIndices()
        {
            string sraHiddenSheetNamePrefix = DTOOLS_Funcs.GetSraHiddenSheetNamePrefixNet();
            List<int> nonSraIndices = new List<int>();
            for(int i = 0; i  < StatisticFuncs.Length; ++i)
            {
                // Each StatisticFuncs[i] builds a new wrapper and then walks Cell to its
                // ParentWorksheet, so this loop costs one wrapper construction per function.
                if (!StatisticFuncs[i].Cell.ParentWorksheet.name.StartsWith(sraHiddenSheetNamePrefix))
                    nonSraIndices.Add(i);
            }
            return nonSraIndices.ToArray();
        }

        /// <summary>
        /// Shadows the base indexer name inside ExcelModelData, so unqualified uses of
        /// IndexedNamedChannelDataIndexer in this class and its subclasses refer to this
        /// location-aware version.
        /// </summary>
        public class IndexedNamedChannelDataIndexer<T> : ModelData.IndexedNamedChannelDataIndexer<T> where T : IIndexedNamedChannelData
        {
            /// <summary>
            /// Stored as given; the indexer below calls it on every access with no bounds check of
            /// its own.
            /// </summary>
            Func<int, int, int, int, T> RetrieveByLocationFunc;

            internal IndexedNamedChannelDataIndexer(ModelData modelData, int n, Func<int, T> retrieveByIndexFunc, Func<int, int, int, int, T> retrieveByLocationFunc, Func<int, string> retrieveNameFunc) : base(modelData, n, retrieveByIndexFunc, retrieveNameFunc)
            {
                RetrieveByLocationFunc = retrieveByLocationFunc;
            }

            /// <summary>
            /// The fourth index is the position of the datum among the items of its kind within
            /// that one cell, since a cell formula can hold more than one.
            /// </summary>
            public T this[int workbookIndex, int worksheetIndex, int cellIndex, int datumIndex] { get { return RetrieveByLocationFunc(workbookIndex, worksheetIndex, cellIndex, datumIndex); } }
        }
    }
    
    /// <summary>
    /// Scan-channel model data; correlation groups and distribution errors are decoded from byte
    /// buffers returned by DTOOLS_Funcs.
    /// </summary>
    public sealed class ScanResults : ExcelModelData
    {

        /// <summary>
        /// Null until the first read of Correlations, then holds the decoded list for the life of
        /// this object.
        /// </summary>
        CorrelationsList Correlations_private;
        readonly object Correlations_lock;
        /// <summary>
        /// Lazy, one-time decode guarded by Correlations_lock. If two threads read it first at
        /// once, only one calls FindCorrelationsNet and the other waits and gets the same list. The
        /// field is read again after the lock is released, which is fine because it is never reset.
        /// </summary>
        public CorrelationsList Correlations
        {
            get
            {
                lock(Correlations_lock)
                {
                    if(Correlations_private == null)
                    {
                        // The buffer starts with the correlation count, so decoding begins at
                        // offset zero and every nested constructor advances the same offset.
                        int offset = 0;
                        Correlations_private = new CorrelationsList(this, DTOOLS_Funcs.FindCorrelationsNet(), ref offset);
                    }
                }
                return Correlations_private;
            }
        }

        public ScanResults(ExcelSimLibContext excelSimLibContext) : base(excelSimLibContext, ChannelType.Scan)
        {
            // Assigned after the base constructor has run; nothing in the base constructor reads
            // Correlations, so the lock exists before any access.
            Correlations_lock = new object();
        }

        /// <summary>
        /// The buffer holds an int count followed by that many records. Each DistributionErrInfo
        /// constructor consumes its own record and advances offset, so records must be read
        /// strictly in order. A count of zero gives an empty array.
        /// </summary>
        public RunningExcelSimLibContext.DistributionErrInfo[] GetInputErrors()
        {
            byte[] errInfo = DTOOLS_Funcs.GetScanDistributionErrorsNet();
            int offset = 0; // start from the beginning.
            int numErrs = Serializer.deserialize_int(errInfo, ref offset);
            RunningExcelSimLibContext.DistributionErrInfo[] distributionErrorInfoArray = new RunningExcelSimLibContext.DistributionErrInfo[numErrs];
            for (int i = 0; i < numErrs; ++i)
            {
                distributionErrorInfoArray[i] = new RunningExcelSimLibContext.DistributionErrInfo(errInfo, ref offset);
            }
            return distributionErrorInfoArray;
        }

        /// <summary>
        /// One correlated input of a correlation instance, decoded as seven consecutive fields from
        /// the scan buffer.
        /// </summary>
        public sealed class CorrelatedInput
        {
            internal readonly CorrelationInstance owner;

            /// <summary>
            /// Used as a flat index into the scan channel's Inputs to find the input's cell.
            /// </summary>
            public readonly int SortedPositionInList;
            public readonly string Col;
            public readonly string ResolvedFormula;
            public readonly bool IsTimeSeries;
            public readonly int CorrColumnTokenTypes;
            public readonly int CorrInstanceTokenTypes;
            public readonly string CorrId;

            /// <summary>
            /// The reads must stay in this order: int, string, string, bool, int, int, string.
            /// Reordering them would shift every later field in the shared buffer.
            /// </summary>
            internal CorrelatedInput(CorrelationInstance _owner, byte[] serializedResults, ref int offset)
            {
                owner = _owner;
                SortedPositionInList = Serializer.deserialize_int(serializedResults, ref offset);
                Col = Serializer.deserialize_string(serializedResults, ref offset);
                ResolvedFormula = Serializer.deserialize_string(serializedResults, ref offset);
                IsTimeSeries = Serializer.deserialize_bool(serializedResults, ref offset);
                CorrColumnTokenTypes = Serializer.deserialize_int(serializedResults, ref offset);
                CorrInstanceTokenTypes = Serializer.deserialize_int(serializedResults, ref offset);
                CorrId = Serializer.deserialize_string(serializedResults, ref offset);
            }

            /// <summary>
            /// Walks instance, then Correlation, then CorrelationsList, then ScanResults to reach
            /// the scan Inputs, so this input must have been built inside a full correlation list.
            /// </summary>
            public Cell Cell { get { return owner.owner.owner.owner.Inputs[SortedPositionInList].Cell; } }
            public string FullyQualifiedCellAddress { get { return Cell.FullyQualifiedAddress; } }

            /// <summary>
            /// Indents by three spaces per nesting level; level comes from the parent's WriteToLog
            /// plus one.
            /// </summary>
            internal void WriteToLog(int level)
            {
                RSKLIB_Funcs.WriteLogLineNet(false, new string(' ', level*3)+
                                                    "CorrelatedInput: SortedPositionInList="+SortedPositionInList
                                                    +", Col=\""+Col
                                                    +"\", ResolvedFormula=\""+ResolvedFormula
                                                    +"\", IsTimeSeries="+IsTimeSeries
                                                    +", CorrColumnTokenTypes="+CorrColumnTokenTypes
                                                    +", CorrInstanceTokenTypes="+CorrInstanceTokenTypes
                                                    +", CorrId=\""+CorrId
                                                    +"\", fqCellAddr=\""+FullyQualifiedCellAddress
                                                    +"\"");
            }

        }

        /// <summary>
        /// One instance of a correlation: an id string and then a counted array of correlated
        /// inputs, read from the shared offset.
        /// </summary>
        public sealed class CorrelationInstance
        {
            internal readonly Correlation owner;
            public readonly string Id;
            public readonly CorrelatedInput[] Inputs;
            internal CorrelationInstance(Correlation _owner, byte[] serializedResults, ref int offset)
            {
                owner = _owner;
                Id = Serializer.deserialize_string(serializedResults, ref offset);
                // The input count is read from the buffer immediately after the id and sizes the
                // array; each input then consumes its own fields.
                Inputs = new CorrelatedInput[Serializer.deserialize_int(serializedResults, ref offset)];
                for (int i = 0; i < Inputs.Length; ++i)
                {
                    Inputs[i] = new CorrelatedInput(this, serializedResults, ref offset);
                }
            }

            /// <summary>
            /// Logs this instance's id line, then each input one level deeper.
            /// </summary>
            internal void WriteToLog(int level)
            {
                RSKLIB_Funcs.WriteLogLineNet(false, new string(' ', level*3)+
                                                    "CorelationInstance: Id=\""+Id+"\"");
                foreach(CorrelatedInput input in Inputs)
                {
                    input.WriteToLog(level+1);
                }
            }
        }

        /// <summary>
        /// A single correlation entry: flags and address first, then a counted array of instances.
        /// </summary>
        public sealed class Correlation
        {
            internal readonly CorrelationsList owner;
            public readonly DistributionCorrelationType Type;
            public readonly string Address;
            public readonly bool RefIsError;
            public readonly CorrelationInstance[] Instances;
            internal Correlation(CorrelationsList _owner, byte[] serializedResults, ref int offset)
            {
                owner = _owner;
                // Field order in the buffer is bool RefIsError, string Address, int type, int
                // instance count, then the instances themselves.
                RefIsError = Serializer.deserialize_bool(serializedResults, ref offset);
                Address = Serializer.deserialize_string(serializedResults, ref offset);
                // The int is cast directly to the enum with no range check, so an unknown value
                // passes through as an unnamed enum value.
                Type = (DistributionCorrelationType)Serializer.deserialize_int(serializedResults, ref offset);
                Instances = new CorrelationInstance[Serializer.deserialize_int(serializedResults, ref offset)];
                for (int i = 0; i < Instances.Length; ++i)
                {
                    Instances[i] = new CorrelationInstance(this, serializedResults, ref offset);
                }
            }

            /// <summary>
            /// Falls back to Address when RefIsError is set, there are no instances, or the first
            /// instance has no inputs; otherwise it uses the CorrId of the first input of the first
            /// instance. For example, with two instances whose first holds inputs with CorrId "A",
            /// Id is "A".
            /// </summary>
            public string Id { get { return RefIsError || Instances.Length == 0 || Instances[0].Inputs.Length == 0 ? Address : Instances[0].Inputs[0].CorrId; } }

            /// <summary>
            /// Logs a header line with the computed Id and instance count, then recurses into each
            /// instance one level deeper.
            /// </summary>
            internal void WriteToLog(int level)
            {
                RSKLIB_Funcs.WriteLogLineNet(false, new string(' ', level*3)+
                                                    "Correlation:Address=\""+Address+"\", RefIsError="+RefIsError+", Type="+Type+", Id=\""+Id+"\", "+Instances.Length+" Instances");
                foreach(CorrelationInstance instance in Instances)
                {
                    instance.WriteToLog(level+1);
                }
            }

        }

        /// <summary>
        /// Root of the decoded correlation tree; its constructor reads a count and then that many
        /// Correlation records from the same offset.
        /// </summary>
        public sealed class CorrelationsList
        {
            internal readonly ScanResults owner;
            internal readonly Correlation[] Correlations;
            internal CorrelationsList(ScanResults _owner, byte[] serializedResults, ref int offset)
            {
                owner = _owner;
                Correlations = new Correlation[Serializer.deserialize_int(serializedResults, ref offset)];
                for(int i = 0; i < Correlations.Length; ++i)
                {
                    Correlations[i] = new Correlation(this, serializedResults, ref offset);
                }
            }

            /// <summary>
            /// Plain array access, so an index outside 0 to Length - 1 throws
            /// IndexOutOfRangeException.
            /// </summary>
            public Correlation this[int index] { get { return Correlations[index]; } }
            public int Length { get { return Correlations.Length; } }

            /// <summary>
            /// Top of the logging recursion; callers pass the starting indentation level.
            /// </summary>
            internal void WriteToLog(int level)
            {
                RSKLIB_Funcs.WriteLogLineNet(false, new string(' ', level*3)+Correlations.Length+" Correlations");
                foreach(Correlation corr in Correlations)
                {
                    corr.WriteToLog(level+1);
                }
            }

        }

    }
    
    /// <summary>
    /// Run-channel model data; the base collections are sized at construction, while the
    /// run-specific collections, parameters and per-simulation results live in a RunData snapshot.
    /// </summary>
    public sealed class RunResults : ExcelModelData, IRunData<InputWithRunResults, OutputWithRunResults, CellRefFuncTargetWithRunResults>
    {

        /// <summary>
        /// Null only until the first Refresh, which the constructor calls; every property below
        /// reads through it.
        /// </summary>
        RunData<InputWithRunResults, OutputWithRunResults, CellRefFuncTargetWithRunResults> RunData;

        /// <summary>
        /// Hides the base Refresh. It rebuilds the whole snapshot when none exists or when the
        /// context's simulation GUID differs from the stored one, and does nothing otherwise.
        /// Callers therefore call it after a new simulation to pick up new results; old wrappers
        /// keep pointing at the previous snapshot.
        /// </summary>
        public new void Refresh()
        {
            if(RunData == null
               ||
               RSKLIB_Funcs.GetSimulationGuidNetH(ExcelSimLibContext) != RunData.SimulationGUID)
            {
                RunParameters runParameters;
                SingleSimResults[] sims = null;
                // The new indexers reuse the base counts from construction, and names are still
                // read through plain Input and Output wrappers.
                IndexedNamedChannelDataIndexer<InputWithRunResults> inputs = new IndexedNamedChannelDataIndexer<InputWithRunResults>(this, base.Inputs.Length,
                                                                                                                                     index => new InputWithRunResults(this, index)
                                                                                                                                            , (workbookIndex, worksheetIndex, cellIndex, inputIndex) => new InputWithRunResults(this, workbookIndex, worksheetIndex, cellIndex, inputIndex)
                                                                                                                                            , index => new Input(this, index).Name
                                                                                                                                    );
                IndexedNamedChannelDataIndexer<OutputWithRunResults> outputs = new IndexedNamedChannelDataIndexer<OutputWithRunResults>(this, base.Outputs.Length,
                                                                                                                                        index => new OutputWithRunResults(this, index)
                                                                                                                                        , (workbookIndex, worksheetIndex, cellIndex, outputIndex) => new OutputWithRunResults(this, workbookIndex, worksheetIndex, cellIndex, outputIndex)
                                                                                                                                        , index => new Output(this, index).Name
                                                                                                                                    );
                ModelData.IndexedNamedChannelDataIndexer<CellRefFuncTargetWithRunResults> cellRefFuncTargets = new ModelData.IndexedNamedChannelDataIndexer<CellRefFuncTargetWithRunResults>(this, base.CellRefFuncTargets.Length,
                                                                                                                                                                      index => new CellRefFuncTargetWithRunResults(this, index)
                                                                                                                                                                      , index => new CellRefFuncTarget(this, index).Name
                                                                                                                                                    );
                long runStartTime, runEndTime;
                string[] distNames;
                int[] runConstrSetIds;
                int[] numItersBeforeFirstStatusUpdate;
                int numInputs, numOutputsWithSavedSamples, numCellRefFuncsWithSavedSamples, numCellRefFuncTargets;
                // numInputsWithSavedSamples is not declared locally, so this out argument writes
                // the class field that NumInputsWithSavedSamples returns.
                RSKLIB_Funcs.GetNumDataNetH(ExcelSimLibContext, ChannelType.Run, out numInputs, out numInputsWithSavedSamples, out numOutputsWithSavedSamples, out numCellRefFuncsWithSavedSamples, out numCellRefFuncTargets);
                int numStartupSimsToSkip, numSims, maxSecsToRun, samplesSavePeriod, maxSamplesSavedPerInput, minConTrialsPerCheck, maxConCheckInterval, numUpdates;
                bool applyPrecisionControl, shouldGenerateReport, enableCullEarlySimulationsWithMemoryUsageExceedsLimit;
                int correlationsEnabledState;
                RSKLIB_Funcs.GetSimulationParametersNetH(ExcelSimLibContext, out numStartupSimsToSkip, out numSims, out maxSecsToRun, out maxSamplesSavedPerInput, out samplesSavePeriod, out minConTrialsPerCheck, out maxConCheckInterval, out numUpdates, out applyPrecisionControl, out shouldGenerateReport, out distNames, out runConstrSetIds, out numItersBeforeFirstStatusUpdate, out correlationsEnabledState, out enableCullEarlySimulationsWithMemoryUsageExceedsLimit);
                // The argument order differs from the order of the native call's outputs:
                // maxSamplesSavedPerInput comes before samplesSavePeriod here. The saved-samples
                // input count is taken from the field set just above.
                runParameters = new RunParameters(numStartupSimsToSkip,
                                                  numSims,
                                                  maxSecsToRun,
                                                  maxSamplesSavedPerInput,
                                                  samplesSavePeriod,
                                                  minConTrialsPerCheck,
                                                  maxConCheckInterval,
                                                  numUpdates,
                                                  numInputsWithSavedSamples,
                                                  applyPrecisionControl,
                                                  shouldGenerateReport,
                                                  (CorrelationEnabledState)correlationsEnabledState,
                                                  enableCullEarlySimulationsWithMemoryUsageExceedsLimit);
                // Per-simulation results are built only when all three per-simulation arrays came
                // back non-null; otherwise sims stays null and the Sims properties return null.
                if (distNames != null && runConstrSetIds != null && numItersBeforeFirstStatusUpdate != null)
                {
                    sims = new SingleSimResults[distNames.Length];
                    // Passed down rather than evaluated now, so each SingleSimResults can ask for
                    // its leading iteration count when it needs it, given its simulation number.
                    Func<int, int> retrieveNumLeadingItersForSim = x => RSKLIB_Funcs.GetNumLeadingItersForSimNetH(ExcelSimLibContext, x);
                    for (int simNum = 0; simNum < runParameters.NumSims; ++simNum)
                    {
                        // Each simulation receives name-to-index lookups from the new run indexers
                        // and the statistic and six sigma indexers, so names can be resolved
                        // within this snapshot.
                        sims[simNum] = new SingleSimResults(this, simNum
                                                            , distNames[simNum]
                                                            , runConstrSetIds[simNum]
                                                            , retrieveNumLeadingItersForSim
                                                                             , numInputsWithSavedSamples
                                                                             , numOutputsWithSavedSamples
                                                                             , inputs.IndexFromName
                                                                             , outputs.IndexFromName
                                                                             , cellRefFuncTargets.IndexFromName
                                                                             , StatisticFuncs.IndexFromName
                                                                             , SixSigmaFuncs.IndexFromName
                                                            );
                    }
                }
                // An end time of -1 is treated by RunEndTime below as not yet known and is fetched
                // again on read.
                RSKLIB_Funcs.GetUtcSimulationTimesNetH(ExcelSimLibContext, out runStartTime, out runEndTime);
                RunData = new RunData<InputWithRunResults, OutputWithRunResults, CellRefFuncTargetWithRunResults>(ExcelSimLibContext
                                                                                                                  , ChannelType.Run
                                                                                                                  , inputs
                                                                                                                  , outputs
                                                                                                                  , cellRefFuncTargets
                                                                                                                  , sims
                                                                                                                  , runParameters
                                                                                                                  , runStartTime
                                                                                                                  , runEndTime
                                                                                                                  , new Filters(this)
                                                                                                                  , RSKLIB_Funcs.GetSimulationGuidNetH(ExcelSimLibContext)
                                                                                                                  , (GalvatorApp)RSKLIB_Funcs.GetSimResultsAppIdNetH(ExcelSimLibContext));
            }
        }

        Galvator.DT.Simulation.SingleSimResults[] IRunData<InputWithRunResults, OutputWithRunResults, CellRefFuncTargetWithRunResults>.Sims { get { return RunData.Sims; } }
        /// <summary>
        /// Typed view of the same array exposed through the interface above; it is null when
        /// Refresh built no per-simulation results.
        /// </summary>
        public SingleSimResults[] Sims { get { return (SingleSimResults[])RunData.Sims; } }

        /// <summary>
        /// Hides the base Inputs field with the run-result indexer from the current snapshot;
        /// Outputs and CellRefFuncTargets below do the same.
        /// </summary>
        public ModelData.IndexedNamedChannelDataIndexer<InputWithRunResults> Inputs { get { return RunData.Inputs; } }
        public ModelData.IndexedNamedChannelDataIndexer<OutputWithRunResults> Outputs { get { return RunData.Outputs; } }
        public ModelData.IndexedNamedChannelDataIndexer<CellRefFuncTargetWithRunResults> CellRefFuncTargets { get { return RunData.CellRefFuncTargets; } }
        public RunParameters RunParameters { get { return RunData.RunParameters; } }
        public long RunStartTime { get { return RunData.RunStartTime; } }
        /// <summary>
        /// When the stored end time is -1, the times are fetched again and the end time is written
        /// back into RunData. Later reads then reuse it, even if it is still -1.
        /// </summary>
        public long RunEndTime { get { if (RunData.RunEndTime == -1) { long unused, runEndTime; RSKLIB_Funcs.GetUtcSimulationTimesNetH(ExcelSimLibContext, out unused, out runEndTime); RunData.RunEndTime = runEndTime; } return RunData.RunEndTime; } }
        public Filters Filters { get { return RunData.Filters; } }
        public string SimulationGUID { get { return RunData.SimulationGUID; } }
        public GalvatorApp GeneratingApp { get { return RunData.GeneratingApp; } }

        /// <summary>
        /// Set as an out argument inside Refresh, not in the constructor body.
        /// </summary>
        int numInputsWithSavedSamples;
        public int NumInputsWithSavedSamples { get { return numInputsWithSavedSamples; } }

        /// <summary>
        /// These fields hide the base indexers of the same names with run-result wrappers; they are
        /// sized once from the base counts and are not rebuilt by Refresh.
        /// </summary>
        public readonly ModelData.IndexedNamedChannelDataIndexer<CellRefFuncWithRunResults> CellRefFuncs;
        public readonly ModelData.IndexedNamedChannelDataIndexer<StatisticFuncWithRunResults> StatisticFuncs;
        public readonly ModelData.IndexedNamedChannelDataIndexer<SixSigmaFuncWithRunResults> SixSigmaFuncs;

        /// <summary>
        /// The base constructor runs first and fills the base indexers; their Length values size
        /// the run-result indexers here.
        /// </summary>
        public RunResults(ExcelSimLibContext excelSimLibContext) : base(excelSimLibContext, ChannelType.Run)
        {
            CellRefFuncs = new IndexedNamedChannelDataIndexer<CellRefFuncWithRunResults>(this, base.CellRefFuncs.Length,
                                                                                         index => new CellRefFuncWithRunResults(this, index),
                                                                                         (workbookIndex, worksheetIndex, cellIndex, funcIndex) => new CellRefFuncWithRunResults(this, workbookIndex, worksheetIndex, cellIndex, funcIndex),
                                                                                         index => new CellRefFunc(this, index).Name
                                                        );
            StatisticFuncs = new IndexedNamedChannelDataIndexer<StatisticFuncWithRunResults>(this, base.StatisticFuncs.Length,
                                                                                             index => new StatisticFuncWithRunResults(this, index),
                                                                                             (workbookIndex, worksheetIndex, cellIndex, funcIndex) => new StatisticFuncWithRunResults(this, workbookIndex, worksheetIndex, cellIndex, funcIndex),
                                                                                             index => new StatisticFunc(this, index).Name
                                                        );

            SixSigmaFuncs = new IndexedNamedChannelDataIndexer<SixSigmaFuncWithRunResults>(this, base.SixSigmaFuncs.Length,
                                                                                           index => new SixSigmaFuncWithRunResults(this, index),
                                                                                           (workbookIndex, worksheetIndex, cellIndex, funcIndex) => new SixSigmaFuncWithRunResults(this, workbookIndex, worksheetIndex, cellIndex, funcIndex),
                                                                                           index => new SixSigmaFunc(this, index).Name
                                                        );

            // Must run last, since it reads StatisticFuncs and SixSigmaFuncs, which are assigned
            // just above, to build the per-simulation results.
            Refresh(); // force a check on whether or not the data is available and to fetch data
        }

        /// <summary>
        /// Builds one result wrapper per saved input, output or cell-reference function target of
        /// simulation simNum. Any other sample type gives an empty array. If Sims is null, indexing
        /// it throws NullReferenceException. A simNum out of range throws IndexOutOfRangeException.
        /// </summary>
        public SampleSimResults[] AllSampleSimResults(int simNum, SampleDataType sampleType)
        {
            List<SampleSimResults> results = new List<SampleSimResults>();
            switch(sampleType)
            {
                case SampleDataType.Input:
                {
                    // Input count is the simulation's number of inputs with saved samples, not the
                    // channel's total input count.
                    for(int i = 0; i < Sims[simNum].NumInputsWithSavedSamples; ++i)
                        results.Add(new InputSimResults(Sims[simNum],i));
                }
                break;
                case SampleDataType.Output:
                {
                    // Each wrapper gets the simulation and a position within that simulation's own
                    // output list.
                    for(int i = 0; i < Sims[simNum].NumOutputs; ++i)
                        results.Add(new OutputSimResults(Sims[simNum],i));
                }
                break;
                case SampleDataType.CellRefFuncTarget:
                {
                    // CellRefFuncTargetSimResults wrappers use the same position-based pattern as
                    // the input and output cases above.
                    for(int i = 0; i < Sims[simNum].NumCellRefFuncTargets; ++i)
                        results.Add(new CellRefFuncTargetSimResults(Sims[simNum],i));
                }
                break;
            }
            return results.ToArray();
        }

    }

}
