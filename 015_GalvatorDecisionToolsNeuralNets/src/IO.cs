/*
 * Holds the input and output objects for a prediction run on a neural net. PredictionInput adds
 * little to ProcedureInput: copying, equality and serialization all delegate to base helpers, and
 * the serialization pair writes and checks library version information. Its Check runs the shared
 * base checks first, then a prediction-specific compatibility test against a given net, and always
 * ends with CheckBaseCleanup. PredictionOutput picks a numeric or category container for the
 * dependent variable when it is built, and starts its probability fields at null for internal code
 * to fill later.
 */
using System;
using System.Resources;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Serializable with a custom GetObjectData and an internal deserialization constructor, so
	/// both directions pass through the version checks below.
	/// </summary>
	[Serializable(), ClassInterface(ClassInterfaceType.None)]

	public sealed class PredictionInput: ProcedureInput, IPredictionInput
	{

		#region Class methods

		public override ProcedureInput Copy()
		{
			return BaseCopy();
		}


		public bool IsEqual(PredictionInput input)
		{
			if (!IsEqualProcedureInput(input))
			{
				return false;
			}

			return true;
		}


		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			GetObjectDataProcedureInput(info, sc);
			// Base fields are written first; the version record then stores the minimum library
			// version allowed to read this object back.
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
		}

		public PredictionInput()
		{
		}

		internal PredictionInput(SerializationInfo info, StreamingContext sc): base(info, sc)
		{
			// The base constructor has already restored the fields; this then compares the stored
			// version against the minimum serializing version, keyed by the runtime type name.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
		}


		/// <summary>
		/// Synchronized holds a lock on this instance for the whole call, so concurrent checks on
		/// one input cannot interleave between CheckBase and CheckBaseCleanup.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		public override CheckingOutput Check(NeuralNet netForCompatibilityTest)
		{
			CheckingOutput returnVal = new CheckingOutput();

			CheckBase(netForCompatibilityTest, ref returnVal);

			// The compatibility test runs only when the base checks passed; otherwise the base
			// failure and its report are returned as they are, and cleanup still runs.
			if (returnVal.Checks)
			{
				if (!CheckCompatibilityWithNeuralNetForTestingOrPrediction(netForCompatibilityTest, ref returnVal._errorReport))
				{
					returnVal._checks = false;
				}
				else
				{
					returnVal._checks = true;
				}
			}

			CheckBaseCleanup();
			return returnVal;
		}


		internal override ProcedureType ProcedureTypeGet()
		{
			return ProcedureType.Prediction;
		}

		#endregion
	}



	[ClassInterface(ClassInterfaceType.None)]

	public sealed class PredictionOutput: ProcedureOutput, IPredictionOutput
	{
		/// <summary>
		/// Both probability fields stay null until internal code fills them, so callers of their
		/// getters must handle null.
		/// </summary>
		internal NumericVariables _probabilitiesOfCategories;
		internal NumericVariable _probabilitiesOfPredictedCategories;

		#region Class methods

		/// <summary>
		/// Only CategoryVariable gets a category container; every other type, including any new
		/// enum value, gets a numeric one.
		/// </summary>
		internal PredictionOutput(TypeOfVariable dependentVariableType): base()
		{
			if(dependentVariableType == TypeOfVariable.CategoryVariable)
			{
				_dependentVariable = new CategoryVariable("dependent_variable");
			}
			else
			{
				_dependentVariable = new NumericVariable("dependent_variable");
			}

			_probabilitiesOfCategories = null;
			_probabilitiesOfPredictedCategories = null;
		}

		public object DependentVariable
		{
			get { return (object)_dependentVariable; }
		}

		public NumericVariable DependentNumericVariable
		{
			get
			{
				NumericVariable returnVal;

				// A failed cast is caught and turned into null, so asking for the wrong kind of
				// dependent variable returns null instead of throwing.
				try
				{
					returnVal = (NumericVariable)_dependentVariable;
				}
				catch
				{
					returnVal = null;
				}

				return returnVal;
			}
		}

		public CategoryVariable DependentCategoryVariable
		{
			get
			{
				CategoryVariable returnVal;

				try
				{
					returnVal = (CategoryVariable)_dependentVariable;
				}
				catch
				{
					returnVal = null;
				}

				return returnVal;
			}
		}

		public NumericVariables ProbabilitiesOfCategories
		{
			get { return _probabilitiesOfCategories; }
		}

		public NumericVariable ProbabilitiesOfPredictedCategories
		{
			get { return _probabilitiesOfPredictedCategories; }
		}

	}
	#endregion
}
