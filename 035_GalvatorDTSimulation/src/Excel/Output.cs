using Galvator.DT.ParseExcelFormula;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	//////////////////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	///     Represents an output of the current model.
	/// </summary>
	public class Output : Galvator.DT.Simulation.Output, IExcelInputOrOutput
	{
		/////////////////////////////////////////////////////////////////////////////////////////////
		//////////////////// Properties: //////////////////////
		/// <summary>
		///     The object representing the owning @RISK for Excel model state.
		/// </summary>
		readonly ExcelModelData OwnerModelData;
		//////////////////////////////////////////////////////
		readonly int workbookIndex;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int worksheetIndex;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int cellIndex;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int outputIndexInCell;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly FormulaLocation locationInFormula;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly bool useDefaultName;
		//////////////////////////////////////////////////////////////////////////////////////////////
		readonly TriBool discreteFlag;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly string units;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The object representing the @RISK for Excel DLL state.
		/// </summary>
		public ExcelSimLibContext ExcelSimLibContext { get { return this.OwnerModelData.ExcelSimLibContext; } }

		/////////////////////////////////////////////////////
		/////////////////// Properties: ///////////////////
		/// <summary>
		///     True if this output is part of an output range.
		/// </summary>
		public readonly bool IsInRange;
		/////////////////////////////////////////////////
		/// <summary>
		///     True if this output is part of a multi-workbook output range.
		/// </summary>
		public readonly bool IsInMultiWorkbookRange;
		/////////////////////////////////////////////////
		/// <summary>
		///     The name of the output range this output is part of, or null.
		/// </summary>
		public readonly string RangeName;
		/////////////////////////////////////////////////
		/// <summary>
		///     The 0-based index of the cell containing the output within the output range this cell is part of; for non-range
		///     outputs, ignore.
		/// </summary>
		public readonly int IndexInRange;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The specified properties of six sigma analysis.
		/// </summary>
		public readonly SixSigmaParams SixSigmaParams;
		/////////////////////////////////////////////////////////////////////////////////////////////
		public readonly bool HasCustomConvergence;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/////////////////////////////// IExcelInputOrOutput members: /////////////////////////////////
		/////////////////////////////////////////////////////////////////////////////////////////////
		//////////////////////////////////////////////////////////////////////////////////////////////
		public int WorkbookIndex { get { return this.workbookIndex; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public int WorksheetIndex { get { return this.worksheetIndex; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public int CellIndex { get { return this.cellIndex; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public int InputOrOutputIndexInCell {
			get {
				return this.outputIndexInCell;
			}
		}
		//////////////////////////////////////////////////////////////////////////////////////////////
		public FormulaLocation LocationInFormula { get { return this.locationInFormula; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public bool UseDefaultName { get { return this.useDefaultName; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public TriBool DiscreteFlag { get { return this.discreteFlag; } }

		//////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// The parsed formula - NativeL1FormulaResultsWrapper (containing native collection L1Formula_s) + local formula text
		/// </summary>
		public ParsedExcelFormula ParsedFormulaLocal { get { return new ParsedExcelFormula(ExcelSimLibContext, true, this.Cell.FormulaLocal.Substring(this.locationInFormula.Start, this.locationInFormula.Length)); } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public Cell Cell { get { return this.OwnerModelData.Workbooks[this.WorkbookIndex].Worksheets[this.WorksheetIndex].Cells[this.CellIndex]; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public string FormulaLocal { get { return this.Cell.FormulaLocal.Substring(this.LocationInFormula.Start, this.LocationInFormula.Length); } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The units of this output.
		/// </summary>
		public string Units { get { return this.units; } }

		/// <summary>
		/// Construct an instance of output using workbook/sheet/cell and output in cell.
		/// </summary>
		internal Output(ExcelModelData ownerModelData, int workbookIndex, int worksheetIndex, int cellIndex,
			int outputIndexInCell) : base(ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
		{
			// As with Input, the owner must be set before any property that reaches a Cell through
			// it is used.
			this.OwnerModelData = ownerModelData;
			this.workbookIndex = workbookIndex;
			this.worksheetIndex = worksheetIndex;
			this.cellIndex = cellIndex;
			this.outputIndexInCell = outputIndexInCell;
			int startIndex;
			int length;
			short useDefaultName;
			short discreteFlag;
			short dateFlag;
			short isInRange;
			short isInMultiWorkbookRange;
			short hasCustomConvergence;
			// The native call writes the index, name, range membership, units and six sigma
			// parameters straight into fields. The order of the out arguments must match the
			// native signature.
			RSKLIB_Funcs.GetOutputInfoNetH(ownerModelData.ExcelSimLibContext, ownerModelData.Channel, workbookIndex,
				worksheetIndex, cellIndex, outputIndexInCell, out this.Index_, out startIndex, out length, out isInRange,
				out isInMultiWorkbookRange, out this.Name_, out this.RangeName, out this.IndexInRange, out useDefaultName,
				out this.units, out this.SixSigmaParams, out discreteFlag, out hasCustomConvergence, out dateFlag);
			// This span marks the output's function inside the cell's local formula text, and
			// FormulaLocal takes its substring from it.
			this.locationInFormula = new FormulaLocation(startIndex, length);
			// The native flags are shorts, and any nonzero value is read as true.
			this.IsInRange = (isInRange != 0);
			this.IsInMultiWorkbookRange = (isInMultiWorkbookRange != 0);
			this.useDefaultName = (useDefaultName != 0);
			this.HasCustomConvergence = (hasCustomConvergence != 0);
			// These are direct casts to TriBool, so the native numbering has to match TriBool.
			this.discreteFlag = (TriBool)discreteFlag;
			this.DateFlag_ = (TriBool)dateFlag;
		} ////////// constructor-1 //////////

		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Construct an instance of output using the output's index in the model.
		/// </summary>
		internal Output(ExcelModelData ownerModelData, int outputIndexInModel) : base(ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
		{
			this.OwnerModelData = ownerModelData;
			// Index_ is set here, but the native call writes it again through its out parameter.
			this.Index_ = outputIndexInModel;
			int startIndex;
			int length;
			short useDefaultName;
			short discreteFlag;
			short dateFlag;
			short isInRange;
			short isInMultiWorkbookRange;
			short hasCustomConvergence;
			// The output's location is looked up from its ordered position in the model.
			RSKLIB_Funcs.GetOrderedOutputInfoNetH(ownerModelData.ExcelSimLibContext, ownerModelData.Channel, outputIndexInModel,
				out this.workbookIndex, out this.worksheetIndex, out this.cellIndex, out this.outputIndexInCell,
				out startIndex, out length, out isInRange, out isInMultiWorkbookRange, out this.Name_, out this.RangeName,
				out this.IndexInRange, out useDefaultName, out this.units, out this.SixSigmaParams, out discreteFlag,
				out hasCustomConvergence, out dateFlag);
			this.locationInFormula = new FormulaLocation(startIndex, length);
			this.IsInRange = (isInRange != 0);
			this.IsInMultiWorkbookRange = (isInMultiWorkbookRange != 0);
			this.useDefaultName = (useDefaultName != 0);
			this.HasCustomConvergence = (hasCustomConvergence != 0);
			this.discreteFlag = (TriBool)discreteFlag;
			this.DateFlag_ = (TriBool)dateFlag;
		} ////////// constructor-2 //////////
	} // class Output
} // namespace Galvator.DT.Simulation.Excel
