/*
 * Extends the general single-simulation results with the Excel model data and four name-aware
 * indexers: for cell reference function targets, cell reference functions, statistic functions and
 * six sigma functions. The base receives the library context, simulation number, name, seed,
 * iteration-count callback and the input and output lookup tables. The constructor passes the
 * remaining lookup tables to the indexers.
 */
using System;
using System.Linq;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	//////////////////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	/// Represents the results from a single iteration of a simulation being performed by @RISK for Excel.
	/// </summary>
	public sealed class SingleSimResults : Galvator.DT.Simulation.SingleSimResults
	{
		/// <summary>
		///     The object representing the owning @RISK for Excel model state.
		/// </summary>
		internal readonly ExcelModelData OwnerModelData;
		/// <summary>
		/// Counts are read from the model data's arrays on every call rather than stored, so they
		/// follow whichever arrays the model data holds at that moment.
		/// </summary>
		internal int NumCellRefFuncTargets { get { return this.OwnerModelData.CellRefFuncTargets.Length; } }
		internal int NumCellRefFuncs { get { return this.OwnerModelData.CellRefFuncs.Length; } }
		internal int NumStatisticFuncs { get { return this.OwnerModelData.StatisticFuncs.Length; } }
		internal int NumSixSigmaFuncs { get { return this.OwnerModelData.SixSigmaFuncs.Length; } }
		public readonly CellRefFuncTargetSimResults.Indexer CellRefFuncTargetResultsList;
		public readonly CellRefFuncSimResults.Indexer CellRefFuncResultsList;
		public readonly StatisticFuncSimResults.Indexer StatisticFuncResultsList;
		public readonly SixSigmaFuncSimResults.Indexer SixSigmaFuncResultsList;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/////////////////////////// Constructor: ///////////////////////////
		internal SingleSimResults(ExcelModelData ownerModelData, int simNum, string name, int seed,
			Func<int, int> numItersWithDataFunc, int numInputsWithSavedSamples, int numOutputs,
			LazyStringToIndexLookupTable inputIndexFromName, LazyStringToIndexLookupTable outputIndexFromName,
			LazyStringToIndexLookupTable cellRefFuncTargetIndexFromName,
			LazyStringToIndexLookupTable statisticFuncTargetIndexFromName,
			LazyStringToIndexLookupTable sixSigmaFuncTargetIndexFromName) : base(ownerModelData.SimLibContext, simNum, name,
			seed, numItersWithDataFunc, numInputsWithSavedSamples, numOutputs, inputIndexFromName, outputIndexFromName)
		{
			// Set before the indexers receive this object, so the count properties above already
			// work if they are read while the indexers are being built.
			this.OwnerModelData = ownerModelData;
			this.CellRefFuncTargetResultsList = new CellRefFuncTargetSimResults.Indexer(this, cellRefFuncTargetIndexFromName);
			this.CellRefFuncResultsList = new CellRefFuncSimResults.Indexer(this, cellRefFuncTargetIndexFromName);
			this.StatisticFuncResultsList = new StatisticFuncSimResults.Indexer(this, statisticFuncTargetIndexFromName);
			this.SixSigmaFuncResultsList = new SixSigmaFuncSimResults.Indexer(this, sixSigmaFuncTargetIndexFromName);
		}
	} // class SingleSimResults
} // namespace Galvator.DT.Simulation.Excel
