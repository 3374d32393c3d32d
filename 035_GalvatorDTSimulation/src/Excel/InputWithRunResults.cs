/*
 * Extends an Excel model input with its per-simulation results. In both constructors the Input
 * base first loads the input's description from the native library, which also sets Index. Each
 * constructor then wraps the run's array of single-simulation results twice with ResultsIndexer,
 * both keyed by that Index. The first is typed InputSimResults and serves Sims. The second is
 * typed SampleSimResults and serves the shared input-or-output interface. PdfFormulaLocal asks the
 * native library for the theoretical distribution text of one simulation.
 */
using System;
using System.Linq;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	//////////////////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	/// Represents an input with run results (i.e. contains results from a the current simulation run) for the current @RISK for Excel model.
	/// </summary>
	public sealed class InputWithRunResults : Input, IInputWithRunResults, IExcelInputOrOutputWithRunResults
	{
		/////////////////////////////////////////////////////////////////////////////////////////////
		//////////////////////////// Properties: ////////////////////////////

		/// <summary>
		/// The object representing the owner model.
		/// </summary>
		readonly RunResults OwnerRunResults;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// The collection of results for each simulation iteration.
		/// </summary>
		readonly ResultsIndexer<InputSimResults> sims;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The collection of results for each simulation iteration.
		/// </summary>
		public ResultsIndexer<InputSimResults> Sims { get { return this.sims; } }

		/////////////////////////////////////////////////////////////////////////////////////////////
		/////////////////////////////// IInputOrOutputWithRunResults members: /////////////////////////////////
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly ResultsIndexer<SampleSimResults> inputOrOutputSims;

		/////////////////////////////////////////////////////////////////////////////////////////////
		ResultsIndexer<SampleSimResults> IInputOrOutputWithRunResults.Sims { get { return this.inputOrOutputSims; } }

		/////////////////////////////////////////////////////////////////////////////////////////////
		/////////////////////////////// Constructor: //////////////////////////////

		public InputWithRunResults(RunResults ownerRunResults, int workbookIndex, int sheetIndex, int cellIndex,
			int inputIndex) : base(ownerRunResults, workbookIndex, sheetIndex, cellIndex, inputIndex)
		{
			// Kept because PdfFormulaLocal needs the run's library context; the same object was
			// also passed to the base as the model data.
			this.OwnerRunResults = ownerRunResults;
			Galvator.DT.Simulation.SingleSimResults[] simResults = OwnerRunResults.Sims;
			// Index is valid here only because the base constructor has already filled it from the
			// native lookup; the factory builds an InputSimResults for a given simulation and this
			// input.
			this.sims = new ResultsIndexer<InputSimResults>(simResults, this.Index,
				(singleSimResults, index) => new InputSimResults(singleSimResults, index));
			// Same array, index and element type as sims, but typed as SampleSimResults so code
			// working through IInputOrOutputWithRunResults treats inputs and outputs alike.
			this.inputOrOutputSims = new ResultsIndexer<SampleSimResults>(simResults, this.Index,
				(singleSimResults, index) => new InputSimResults(singleSimResults, index));
		} ////////// constructor-1 //////////

		/////////////////////////////////////////////////////////////////////////////////////////////
		public InputWithRunResults(RunResults ownerRunResults, int inputIndex) : base(ownerRunResults, inputIndex)
		{
			// Same wiring as the location-based constructor; here the base resolves workbook,
			// sheet and cell from the input's ordered position in the model.
			this.OwnerRunResults = ownerRunResults;
			Galvator.DT.Simulation.SingleSimResults[] simResults = OwnerRunResults.Sims;
			this.sims = new ResultsIndexer<InputSimResults>(simResults, this.Index,
				(singleSimResults, index) => new InputSimResults(singleSimResults, index));
			this.inputOrOutputSims = new ResultsIndexer<SampleSimResults>(simResults, this.Index,
				(singleSimResults, index) => new InputSimResults(singleSimResults, index));
		} ////////// constructor-2 //////////

		/// <summary>
		/// Returns the theoretical function text for simulation simNum, or null when the library
		/// reports an error.
		/// </summary>
		public string PdfFormulaLocal(int simNum)
		{
			string theo_err = "Error=";
			string theoFunc = RSKLIB_Funcs.GetInputTheoFunctionStringForRunNetH(OwnerRunResults.ExcelSimLibContext, simNum, Index);
			// Only the leading characters the length of theo_err are compared, so a reply starting
			// with "Error=" gives null and any other text is returned unchanged.
			if (theoFunc.Substring(0, theo_err.Length) != theo_err)
				return theoFunc;
			return null;
		}
	}
} // namespace Galvator.DT.Simulation.Excel
