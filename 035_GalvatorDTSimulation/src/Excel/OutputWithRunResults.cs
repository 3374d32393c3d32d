/*
 * Extends an Excel model output with its per-simulation results, following the same pattern as the
 * input counterpart. The Output base first loads the output's description from the native library,
 * which sets Index. Each constructor then wraps the run's single-simulation results array in two
 * ResultsIndexer objects keyed by that Index. One is typed OutputSimResults for callers of Sims.
 * The other is typed SampleSimResults and backs the explicit IInputOrOutputWithRunResults.Sims, so
 * generic code can read outputs and inputs the same way.
 */
using System;
using System.Linq;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	//////////////////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	/// Represents an output with run results (i.e. contains results from a the current simulation run) for the current @RISK for Excel model.
	/// </summary>
	public sealed class OutputWithRunResults : Output, IOutputWithRunResults, IExcelInputOrOutputWithRunResults
	{
		//////////////////////////// Properties: ////////////////////////////

		/// <summary>
		/// The object representing the owner model.
		/// </summary>
		readonly RunResults OwnerRunResults;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// The collection of results for each simulation iteration.
		/// </summary>
		readonly ResultsIndexer<OutputSimResults> sims;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The collection of results for each simulation iteration.
		/// </summary>
		public ResultsIndexer<OutputSimResults> Sims { get { return this.sims; } }

		/////////////////////////////////////////////////////////////////////////////////////////////
		/////////////////////////////// IInputOrOutputWithRunResults members: /////////////////////////////////
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly ResultsIndexer<SampleSimResults> inputOrOutputSims;
		/////////////////////////////////////////////////////////////////////////////////////////////
		ResultsIndexer<SampleSimResults> IInputOrOutputWithRunResults.Sims { get { return this.inputOrOutputSims; } }

		/////////////////////////////////////////////////////////////////////////////////////////////
		/////////////////////////////// Constructor: //////////////////////////////

		public OutputWithRunResults(RunResults ownerRunResults, int workbookIndex, int sheetIndex, int cellIndex,
			int outputIndex) : base(ownerRunResults, workbookIndex, sheetIndex, cellIndex, outputIndex)
		{
			// The run is also handed to the base as the model data; it is kept here as the owner
			// of the results array.
			this.OwnerRunResults = ownerRunResults;
			Galvator.DT.Simulation.SingleSimResults[] simResults = OwnerRunResults.Sims;
			// Relies on Index already set by the Output base constructor; the factory builds an
			// OutputSimResults for a given simulation and this output.
			this.sims = new ResultsIndexer<OutputSimResults>(simResults, this.Index,
				(singleSimResults, index) => new OutputSimResults(singleSimResults, index));
			this.inputOrOutputSims = new ResultsIndexer<SampleSimResults>(simResults, this.Index,
				(singleSimResults, index) => new OutputSimResults(singleSimResults, index));
		} ////////// constructor-1 //////////

		/////////////////////////////////////////////////////////////////////////////////////////////
		public OutputWithRunResults(RunResults ownerRunResults, int outputIndex) : base(ownerRunResults, outputIndex)
		{
			// Same wiring as the location-based constructor; only the base lookup differs, using
			// the output's ordered position in the model.
			this.OwnerRunResults = ownerRunResults;
			Galvator.DT.Simulation.SingleSimResults[] simResults = OwnerRunResults.Sims;
			this.sims = new ResultsIndexer<OutputSimResults>(simResults, this.Index,
				(singleSimResults, index) => new OutputSimResults(singleSimResults, index));
			this.inputOrOutputSims = new ResultsIndexer<SampleSimResults>(simResults, this.Index,
				(singleSimResults, index) => new OutputSimResults(singleSimResults, index));
		} ////////// constructor-2 //////////
	}
} // namespace Galvator.DT.Simulation.Excel
