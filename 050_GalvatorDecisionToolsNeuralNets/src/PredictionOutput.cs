using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Base class for neural net procedure output.  Will always be one instance of the
	/// most derived classes (Training,Testing,or Prediction).
	/// </summary>
	/// <remarks>Users do not create objects only of this class.  It is only used to create
	/// descendant classes that users will create.</remarks>
	[ComVisible(false)]
	public abstract class ProcedureOutput
	{
		#region Fields

		internal int _casesProcessed;
		internal int _casesWithMissingData;
		internal int _casesAll;
		internal int _casesWithProcedureTag;
		internal int _casesWithProcedureTagAndMissingData;

		internal Variable _dependentVariable;
		#endregion

		#region class functions

		internal ProcedureOutput()
		{
		}

		/// <summary>Number of rows of data that were processed by the net.</summary>
		/// <remarks>Only rows with no missing data and that correspond to appropriate procedure processed.</remarks>
		public int CasesProcessed
		{
			get
			{
				return _casesProcessed;
			}
		}

		/// <summary>Gets number of rows with missing data.
		/// Rows with missing data may or may not be processed (are not processed
		/// if they do not correspond to the appropriate procedure), but rows with
		/// missing data are not processed whether or not they correspond to
		/// the appropriate procedure.</summary>
		public int CasesWithMissingData
		{
			get
			{
				return _casesWithMissingData;
			}
		}

		/// <summary>Gets number of rows in the data set (rows counted might not be processed
		/// by the net).</summary>
		public int CasesAll
		{
			get
			{
				return _casesAll;
			}
		}

		/// <summary>Get number of rows with tag variables corresponding to the appropriate
		/// procedure.</summary>
		/// <remarks>Rows counted may or may not have missing data.  Will be same as CasesAll if
		/// there is no tag varible in data.</remarks>
		public int CasesWithProcedureTag
		{
			get
			{
				return _casesWithProcedureTag;
			}
		}

		/// <summary>Get number of rows with both missing data and with tag variable matching appropriate
		/// procedure.  Will be the same as CasesWithMissingData if there is no tag variable in the data.</summary>
		public int CasesWithProcedureTagAndMissingData
		{
			get
			{
				return _casesWithProcedureTagAndMissingData;
			}
		}
		#endregion
	}

	/// <summary>Predictions performed by Neural Nets.</summary>
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class PredictionOutput : ProcedureOutput, IPredictionOutput
	{
		#region class functions

		#region Not for public use.

		internal NumericVariables _probabilitiesOfCategories;
		internal NumericVariable _probabilitiesOfPredictedCategories;

		internal PredictionOutput(TypeOfVariable dependentVariableType)
		{
			// The dependent variable's type follows the net's output type and always uses the
			// default dependent variable name.
			if( dependentVariableType == TypeOfVariable.CategoryVariable )
				_dependentVariable = new CategoryVariable(ProcedureInput.DefaultDependentVariableName);
			else
				_dependentVariable = new NumericVariable(ProcedureInput.DefaultDependentVariableName);

			_probabilitiesOfCategories = null;
			_probabilitiesOfPredictedCategories = null;
		}
		#endregion

		/// <summary>Get predicted dependent variable.</summary>
		/// <remarks>Is a numeric variable if the dependent variable was specified as a numeric
		/// variable, and a category variable if it was specified as a category variable.</remarks>
		public object DependentVariable
		{
			get
			{
				return _dependentVariable;
			}
		}

		/// <summary>Use this property to get predicted dependent variable as a numeric variable
		/// if neural net predicted a numeric variable.</summary>
		/// <remarks>Returns null if neural net performed a prediction of a category variable.</remarks>
		public NumericVariable DependentNumericVariable
		{
			get
			{
				NumericVariable retVar = null;
				try
				{
					// A failed cast is caught and turned into null, so this getter never throws
					// for a category prediction.
					retVar = (NumericVariable) _dependentVariable;
				}
				catch
				{
					retVar = null;
				}
					
				return retVar;
			}
		}

		/// <summary>Use this property to get predicted dependent variable as a category variable
		/// if neural net predicted a category variable (i.e. the dependent variable
		/// used in training was a category variable).</summary>
		/// <remarks>Returns null if neural net predicted a numeric variable.</remarks>
		public CategoryVariable DependentCategoryVariable
		{
			get
			{
				CategoryVariable retVar = null;
				try
				{
					// Returns null instead of throwing when the prediction was numeric.
					retVar = (CategoryVariable) _dependentVariable;
				}
				catch
				{
					retVar = null;
				}
					
				return retVar;
			}
		}

		/// <summary>Get probabilities that each observation is in each possible category for a category<br/>
		/// variable prediction (null if if the prediction was of a numeric variable).  All possible categories<br/>
		/// are represented for each observation.</summary>
		public NumericVariables ProbabilitiesOfCategories
		{
			get
			{
				return _probabilitiesOfCategories;
			}
		}

		/// <summary>For category variable predictions, get probability that each observation is in
		/// only its predicted category (null if the prediction was of a numeric variable).</summary>
		/// <remarks>Note that not all possible categories are represented in this variable.</remarks>
		public NumericVariable ProbabilitiesOfPredictedCategories
		{
			get
			{
				return _probabilitiesOfPredictedCategories;
			}
		}
			#endregion
	}
}
