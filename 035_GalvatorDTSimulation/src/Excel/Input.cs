using System.Linq;
using Galvator.DT.ParseExcelFormula;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	//////////////////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	///     Contains information for each input of the current @RISK for Excel model.
	/// </summary>
	/// <remarks>
	///     <para>
	///         This class represents a @RISK input in the current @RISK for Excel model and can provide access to information
	///         about
	///         that input's settings and characteristics.
	///         Instances of this class should not be created; rather, an Input instance is found in a model's Inputs collection
	///         (<c>Model.Workbooks[WorkbookIndex].Worksheets[SheetIndex].Cells[CellIndex].Formulas[InputOrOutputIndexInCell]]</c>)
	///         or through a Cell object's <c>InputsAndOutputs</c> or <c>Inputs</c> collections.
	///     </para>
	/// </remarks>
	public class Input : Galvator.DT.Simulation.Input, IExcelInputOrOutput
	{
		/////////////////////////////////////////////////////////////////////////////////////////////
		//////////////////// Properties: //////////////////////
		/// <summary>
		///     The object representing the owning @RISK for Excel model state.
		/// </summary>
		readonly ExcelModelData OwnerModelData;

		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int workbookIndex;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int worksheetIndex;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int cellIndex;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly int inputIndexInCell;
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
		public ExcelSimLibContext ExcelSimLibContext { get { return OwnerModelData.ExcelSimLibContext; } }
		/////////////////////////////////////////////////////////////////////////////////////////////
		public readonly bool HasRiskCollect;
		/////////////////////////////////////////////////////////////////////////////////////////////
		readonly double riskLock;

		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The workbook's distribution category.
		/// </summary>
		public readonly string Category;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The named distribution referenced if any.
		/// </summary>
		public readonly string CorrId;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The instance copula from which an instance-based correlation is drawn, resulting in it being correlated with this input.
		/// </summary>
		public readonly string CorrInstance;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The data from the column row to which instance-based correlation is applied to the point estimates from the spreadsheet, before sampling.
		/// </summary>
		public readonly string CorrColumn;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     The other distribution that forms the mutual correlation.
		/// </summary>
		public readonly string OtherCorrelation;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     When _RiskTSInput (and _RiskTSShiftInput) is used in Excel the value returned is the first value in time serie.The timeseries continue for the following timeframes
		/// </summary>
		public readonly int FirstInputInTimeSeries;
		/////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     Defines the number of period in timeseries for Given distribution
		/// </summary>
		public readonly int NumTimePeriods;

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
			// This is the position of this input among the simulation functions in the same cell.
			// It is not the model-wide Index.
			get {
				return this.inputIndexInCell;
			}
		}
		//////////////////////////////////////////////////////////////////////////////////////////////
		public FormulaLocation LocationInFormula {
			get {
				return this.locationInFormula;
			}
		}
		//////////////////////////////////////////////////////////////////////////////////////////////
		public bool UseDefaultName { get { return this.useDefaultName; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public TriBool DiscreteFlag { get { return this.discreteFlag; } }

		//////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// The parsed formula of the distribution in the cell - 
		/// NativeL1FormulaResultsWrapper (containing native collection L1Formula_s) + local formula text
		/// </summary>
		public ParsedExcelFormula ParsedFormulaLocal { get { return new ParsedExcelFormula(ExcelSimLibContext, true, this.Cell.FormulaLocal.Substring(this.locationInFormula.Start, this.locationInFormula.Length)); } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public Cell Cell { get { return this.OwnerModelData.Workbooks[this.WorkbookIndex].Worksheets[this.WorksheetIndex].Cells[this.CellIndex]; } }
		//////////////////////////////////////////////////////////////////////////////////////////////
		public string FormulaLocal { get { return this.Cell.FormulaLocal.Substring(this.LocationInFormula.Start, this.LocationInFormula.Length); } }

		/// <summary>
		///     The units of this input.
		/// </summary>
		public string Units { get { return this.units; } }

		/// <summary>
		///     Tests whether the input has a risk lock defined (the returned value is precisely the same as the risk_lock optional
		///     parameter in a @RISK or @RISKp distribution function).
		/// </summary>
		public bool HasRiskLock { get { return !SpecialDoubleValues.IsUndefined(this.riskLock); } }

		/// <summary>
		///     Returns the value of the risk_Lock property if defined, otherwise throws an exception.
		///     The value returned can be any type that a random variate can be: double, Date, bool.  Missing is returned as null.
		/// </summary>
		/// <exception cref="Galvator.DT.Simulation.Excel.NoRiskLock">
		///     Thrown if HasRiskLock is false, since in this case the
		///     request is invalid.
		/// </exception>
		public object RiskLockParamValue
		{
			get
			{
				// An undefined riskLock means no lock was given, so reading the parameter is
				// rejected before any special value is tested.
				if (!this.HasRiskLock)
					throw new NoRiskLock("This input has no RiskLock, so attempting to get the parameter is invalid.");
				object result;
				// The native side packs Excel nil and boolean values into special double
				// encodings. These are unpacked here so callers get null, false or true instead of
				// a raw double.
				if (SpecialDoubleValues.IsExcelNil(this.riskLock))
					result = null;
				else if (SpecialDoubleValues.IsBooleanFalse(this.riskLock))
					result = false;
				else if (SpecialDoubleValues.IsBooleanTrue(this.riskLock))
					result = true;
				else
					result = this.riskLock;
				return result;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////////
		////////////////////// Constructor: ///////////////////////
		internal Input(ExcelModelData ownerModelData, int workbookIndex, int sheetIndex, int cellIndex,
			int inputIndexInCell) : base(ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
		{
			// The owner is stored first because the Cell, ExcelSimLibContext and formula
			// properties all reach the model through it.
			this.OwnerModelData = ownerModelData;
			this.workbookIndex = workbookIndex;
			this.worksheetIndex = sheetIndex;
			this.cellIndex = cellIndex;
			this.inputIndexInCell = inputIndexInCell;
			int startIndex;
			int length;
			short useDefaultName;
			short hasRiskCollect;
			short discreteFlag;
			short dateFlag;
			// The native call fills the model-wide index, the name, the lock and the correlation
			// fields straight into this object's fields. The argument order has to match the
			// native signature exactly.
			RSKLIB_Funcs.GetInputInfoNetH(ownerModelData.ExcelSimLibContext, ownerModelData.Channel, workbookIndex,
				sheetIndex, cellIndex, inputIndexInCell, out this.Index_, out startIndex, out length, out this.Name_,
				out useDefaultName, out hasRiskCollect, out this.riskLock, out discreteFlag, out dateFlag,
				out this.Category, out this.units, out this.CorrId, out this.CorrInstance, out this.CorrColumn,
				out this.OtherCorrelation, out this.FirstInputInTimeSeries, out this.NumTimePeriods);
			// Start and length mark this input's own function inside the cell's local formula
			// text. FormulaLocal and ParsedFormulaLocal take their substrings from this span.
			this.locationInFormula = new FormulaLocation(startIndex, length);
			// The native flags arrive as shorts, and any nonzero value is read as true.
			this.useDefaultName = (useDefaultName != 0);
			this.HasRiskCollect = (hasRiskCollect != 0);
			// Discrete and date flags are cast straight to TriBool, so their native numbering has
			// to match the TriBool values.
			this.discreteFlag = (TriBool)discreteFlag;
			this.DateFlag_ = (TriBool)dateFlag;
		} ////////// constructor-1 //////////

		/////////////////////////////////////////////////////////////////////////////////////////////
		internal Input(ExcelModelData ownerModelData, int inputIndexInModel) :
			base(ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
		{
			this.OwnerModelData = ownerModelData;
			// Index_ is set before the native call, but GetOrderedInputInfoNetH writes it again
			// through its out parameter.
			this.Index_ = inputIndexInModel;
			int startIndex;
			int length;
			short useDefaultName;
			short hasRiskCollect;
			short discreteFlag;
			short dateFlag;
			// In this overload the location (workbook, sheet, cell and index in cell) comes from
			// the native side, which looks it up by the input's ordered position in the model.
			RSKLIB_Funcs.GetOrderedInputInfoNetH(ownerModelData.ExcelSimLibContext, ownerModelData.Channel,
				inputIndexInModel, out this.workbookIndex, out this.worksheetIndex, out this.cellIndex,
				out this.inputIndexInCell, out this.Index_, out startIndex, out length, out this.Name_,
				out useDefaultName, out hasRiskCollect, out this.riskLock, out discreteFlag, out dateFlag,
				out this.Category, out this.units, out this.CorrId, out this.CorrInstance, out this.CorrColumn,
				out this.OtherCorrelation, out this.FirstInputInTimeSeries, out this.NumTimePeriods);
			this.locationInFormula = new FormulaLocation(startIndex, length);
			this.useDefaultName = (useDefaultName != 0);
			this.HasRiskCollect = (hasRiskCollect != 0);
			this.discreteFlag = (TriBool)discreteFlag;
			this.DateFlag_ = (TriBool)dateFlag;
		} ////////// constructor-2 ///////////
	} // class Input
} // namespace Galvator.DT.Simulation.Excel
