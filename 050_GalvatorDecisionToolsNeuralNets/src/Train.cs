using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	//===============================================================================================*
	/// <summary>
	/// The inputs to training.
	/// The neural network is trained for classification or prediction. In either case, the neural network is trained to approximate
	/// a prediction function f() for predicting values of a dependent variable y from values of independent variables x1, x2, ...,xM
	/// i.e. the neural network approximates the function that the data are obeying approximately y=f(x1, x2, ...,xM).
	/// <para>
	/// All variables must be initialized to valid values that depend on the dependent variable type (numeric or category). After this
	/// object is initialized, class TrainingOutput must be initialized according to the dependent variable type and passed to method Train()
	/// of class AdvancedNeuralNet or method Train() of class SimpleNeuralNet.
	/// </para>
	/// </summary>
	/// <remarks>
	/// Do not write ANY code in this class to modify values of any fields such as <c>toProcessFlags</c> in ProcedureInput.
	/// This will cause serialization to fail randomly :(.
	/// For example, do not check or change realIndexStart or realIndexStop here, as that would change values of
	/// flags <c>informativeNumerics</c>!. This will cause serialization to fail randomly :(.
	/// Checking the cases that do not contain missing data, BuildVariablesToProcessAndInformativeIndicatorsAndAMatrix (in LibraryBase)
	/// and any modifications of fields in ProcedureInput class must occur inside methods of class AdvancedNeuralNet.
	/// If you need to pass any additional information to the neural engine besides that contained in variables,
	/// you can do so by tunneling it via ExecuteString in Engine.
	/// </remarks>
	[Serializable]
	//-----------------------------------------------------------------------------------------------*
	[System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)]
	public sealed class TrainingInput : ProcedureInput, ITrainingInput
	{
		// Here 1000-etc are MStructure field identifiers (standard data). Each identifier must be unique within its own MStructure.
		private const int _standardizeNumericVariables_id = 1001;
		private const int _trainingDialogShow_id = 1002;
		private const int _linearRegressionIntercept_id = 1003;
		// Here 2000-etc are MStructure sub-structure group identifiers (objects). Each ID here must be unique within its own MStructure.
		private const int _stoppingConditions_id = 2001;	// TrainingStoppingConditions object

		// Fields must either have only value types like double or have the Serializable attribute
		private TrainingStoppingConditions _stoppingConditions;					//!Checked at train time
		private bool _standardizeNumericVariables;								//!Checked at train time
		private bool _trainingDialogShow;										//!Checked at train time
		internal double _linearRegressionIntercept;	// linear regression intercept for linear regression nets, output value, no checking

		//-------------------------------------------------------------------------------------------*
		public override ProcedureInput Copy()
		{
			// BaseCopy handles the ProcedureInput fields. Stopping conditions are copied
			// separately so the copy never shares that object with this input.
			TrainingInput tIn = (TrainingInput)BaseCopy();
			// _linearRegressionIntercept is an output and is left unset in the copy.
			tIn.StoppingConditions = StoppingConditions.Copy();
			// Do NOT copy output fields here.
			return tIn;
		}

		//-------------------------------------------------------------------------------------------*
		public bool IsEqual(TrainingInput input)
		{
			// Base fields are compared first, so a mismatch there returns before the
			// training-specific fields are read.
			if (this.IsEqualProcedureInput(input) == false)
				return false;

			// This assumes both inputs hold non-null stopping conditions. Every constructor path
			// assigns one, and the property setter rejects null.
			if (this._stoppingConditions.IsEqual(input._stoppingConditions) == false)
				return false;
			if (this._standardizeNumericVariables != input._standardizeNumericVariables)
				return false;
			if (this._trainingDialogShow != input._trainingDialogShow)
				return false;

			// double.Equals treats NaN as equal to NaN, so two inputs whose intercept was never
			// set (NaN) still compare equal. The != operator would report them as different.
			if (this._linearRegressionIntercept.Equals(input._linearRegressionIntercept) == false)
				return false;

			return true;

		}	// IsEqual()

		//-------------------------------------------------------------------------------------------*
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext sc)
		{
			// Base data and version info are written before this class's own entries. The
			// deserializing constructor reads them in the same order.
			GetObjectDataProcedureInput(info, sc);
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			// The names used here must match the strings that InitializeTrainingInput looks up
			// with NameExists.
			info.AddValue("_stoppingConditions", _stoppingConditions);
			info.AddValue("_standardizeNumericVariables", _standardizeNumericVariables);
			info.AddValue("_trainingDialogShow", _trainingDialogShow);
		}

		//-------------------------------------------------------------------------------------------*
		internal MStructure GetMStructure(int mStructureID)
		{
			// Field and child ids must stay unique within this structure, including ids added by
			// AddToMStructureFromBase.
			MStructure theStructure = new MStructure(mStructureID);
			AddToMStructureFromBase(theStructure);

			// InitializeTrainingInput reads these two fields back without checking they exist, so
			// they must always be written.
			theStructure.AddMField(_standardizeNumericVariables_id, Utilities.BytesFromBoolean(_standardizeNumericVariables));
			theStructure.AddMField(_trainingDialogShow_id, Utilities.BytesFromBoolean(_trainingDialogShow));

			// The intercept is optional when read back; a structure without it loads as NaN.
			theStructure.AddMField(_linearRegressionIntercept_id, Utilities.BytesFromDouble(_linearRegressionIntercept));

			//---
			theStructure.ChildStructures.AddExisting(_stoppingConditions.GetMStructure(_stoppingConditions_id));

			return theStructure;
		}
		//-------------------------------------------------------------------------------------------*
		/// <summary>
		/// Creates a TrainingInput object.
		/// <para/>
		/// </summary>
		/// <param name="dependentVariableType">
		/// The type of the dependent variable object is determined by the input parameter dependentVariableType
		/// which can be either the numeric or the category type.
		/// <para/>
		/// The DependentVariable property of a TrainingInput object must be initialized before training the net
		/// with either the TrainingInput.Check method or the NeuralNet.Train method.
		/// </param>
		public TrainingInput(TypeOfVariable dependentVariableType)
		{
			// Only numeric and category dependent variables are allowed. Any other value throws
			// before any field is initialized.
			switch (dependentVariableType)
			{
				case TypeOfVariable.NumericVariable:
					_dependentVariable = new NumericVariable(DefaultDependentVariableName);
					break;
				case TypeOfVariable.CategoryVariable:
					_dependentVariable = new CategoryVariable(DefaultDependentVariableName);
					break;
				default:
					throw new System.Exception("TrainingInput: invalid type of variable");
			}
			// Passing both arguments as null selects the fresh defaults branch.
			InitializeTrainingInput(null, null);
		}

		//-------------------------------------------------------------------------------------------*
		internal TrainingInput(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc)
			: base(info, sc)
		{
			// Version compatibility is checked before any field is read from the stream.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			InitializeTrainingInput(info, null);
		}

		//-------------------------------------------------------------------------------------------*
		internal TrainingInput(MStructure theStructure)
			: base(theStructure)
		{
			InitializeTrainingInput(null, theStructure);
		}

		//-------------------------------------------------------------------------------------------*
		private void InitializeTrainingInput(System.Runtime.Serialization.SerializationInfo info, MStructure theStructure)
		{
			// Neither source present means a new object, so defaults are used instead of stored
			// values.
			if ((info == null) && (theStructure == null))
			{
				_stoppingConditions = new TrainingStoppingConditions();
				_standardizeNumericVariables = true;
				// New objects show the training dialog by default.
				_trainingDialogShow = true;	// 2.4c4 20170704: changing the default value to true.
				// NaN marks that no linear regression intercept has been produced yet.
				_linearRegressionIntercept = double.NaN;
				//  note _dependentVariable is initialized in constructor instead
			}
			else
			{
				if (info != null)
				{
					// Each entry is looked up before it is read, so streams that lack an entry
					// still load with a default value.
					if (Utilities.NameExists(info, "_stoppingConditions"))
					{
						_stoppingConditions = (TrainingStoppingConditions)info.GetValue("_stoppingConditions", typeof(TrainingStoppingConditions));
					}
					else
					{
						_stoppingConditions = new TrainingStoppingConditions();
					}

					if (Utilities.NameExists(info, "_standardizeNumericVariables"))
						_standardizeNumericVariables = info.GetBoolean("_standardizeNumericVariables");
					else
						_standardizeNumericVariables = true;


					// A stream without this entry loads with the dialog hidden. That differs from
					// the default of true used for new objects.
					if (Utilities.NameExists(info, "_trainingDialogShow"))
						_trainingDialogShow = info.GetBoolean("_trainingDialogShow");
					else
						_trainingDialogShow = false;
				}
				else
				{
					// These two fields are read without an existence check; a structure that lacks
					// them fails here.
					_standardizeNumericVariables = Utilities.BytesToBoolean(theStructure.GetFieldBytes(TrainingInput._standardizeNumericVariables_id));
					_trainingDialogShow = Utilities.BytesToBoolean(theStructure.GetFieldBytes(TrainingInput._trainingDialogShow_id));

					if(theStructure.FieldExists(_linearRegressionIntercept_id))
						_linearRegressionIntercept = Utilities.BytesToDouble(theStructure.GetFieldBytes(TrainingInput._linearRegressionIntercept_id));
					else
						_linearRegressionIntercept = double.NaN;

					// The stopping conditions child must be present under _stoppingConditions_id.
					_stoppingConditions = new TrainingStoppingConditions(theStructure.ChildStructures[TrainingInput._stoppingConditions_id]);
				}
			}
		}
		//===========================================================================================*
		//-------------------------------------------------------------------------------------------*
		/// <summary>
		/// Returns the dependent variable of a training set (either NumericVariable or CategoryVariable).
		/// </summary>
		/// <remarks>
		/// <para/>
		/// The DependentVariable object property must be initialized before training the net.
		/// </remarks>
		new public object DependentVariable
		{
			get
			{
				return _dependentVariable;
			}
			set
			{
				if (value == null)
					throw new System.Exception("Null passed for DependentVariable of TrainingInput object");

				// The exact runtime type name is compared, so a subclass of either variable type
				// is rejected.
				string className = value.GetType().Name;
				if ((String.Compare(className, "NumericVariable") != 0) && (String.Compare(className, "CategoryVariable") != 0))
					throw new System.ArgumentException("Invalid object type passed to DependentVariable");

				_dependentVariable = (Variable)value;
			}
		}

		//-------------------------------------------------------------------------------------------*
		new public NumericVariable DependentNumericVariable
		{
			get
			{
				NumericVariable variable = null;
				try
				{
					// A failed cast is caught and null is returned. Callers such as Check use null
					// to tell which type the dependent variable is.
					variable = (NumericVariable)_dependentVariable;	// don't check for null or throw informative exception in get
				}
				catch
				{
					variable = null;	// do not throw informative exception in get
				}
				return variable;
			}
		}

		//-------------------------------------------------------------------------------------------*
		new public CategoryVariable DependentCategoryVariable
		{
			get
			{
				CategoryVariable variable = null;
				try
				{
					// Same pattern as DependentNumericVariable: null means the dependent variable
					// is not a CategoryVariable.
					variable = (CategoryVariable)_dependentVariable;	// don't check for null or throw informative exception in get
				}
				catch
				{
					variable = null;	// do not throw informative exception in get
				}
				return variable;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public TrainingStoppingConditions StoppingConditions
		{
			get
			{
				return _stoppingConditions;
			}
			set
			{
				// Null is rejected because Check, Copy, IsEqual and GetMStructure all dereference
				// this object.
				if (value == null)
					throw new System.Exception("Null passed for StoppingConditions of TrainingInput object");

				_stoppingConditions = value;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public bool StandardizeNumericVariables
		{
			get
			{
				return _standardizeNumericVariables;
			}
			set
			{
				_standardizeNumericVariables = value;
			}

		}
		//-------------------------------------------------------------------------------------------*
		public bool TrainingDialogShow
		{
			get
			{
				return _trainingDialogShow;
			}
			set
			{
				_trainingDialogShow = value;
			}

		}

		//-------------------------------------------------------------------------------------------*
		/// <summary>
		/// Check if input can be used to train and return a report of any invalid fields.
		/// </summary>
		/// <remarks>
		/// <para/>
		/// This function should be used to check if the training input can be used to train a
		/// neural network, using the NeuralNet.Train() method.
		/// <para/>
		/// There is no need to use this method to check compatibility of a predicting neural
		/// network with a prediction set, because the method NeuralNet.Predict() both:<para/>
		/// (a) checks compatibility of the predicting neural network and the prediction set, and<para/>
		/// (b) binds the prediction data to the predicting network, as long as it detects that the prediction set is compatible.
		/// <para/>
		/// Any violation of inclusion intervals of task parameters or of the training parameters given
		/// in the input variable will be reported here (without running the training) before the
		/// NeuralNet.Train() method is called.
		/// <para/>
		/// If you check a TrainingInput object with non-null property _predictingNeuralNet,
		/// it will also check the compatibility of the TrainingInput object with the net.
		/// This is independent of whether or not the Category object has been bound to a
		/// NeuralNet object (which happens after a successfull Predict() operation).
		/// Thus, Check() method does not check if Predict() was run first - it just checks
		/// for compatibility of the train or test set object with the net.
		/// If some input data are incompatible with the net, you need to reset toProcess flags
		/// for all the objects in you train/test set with informative categories or informative range of
		/// numeric variables not included either in the net or in any other train/test object used with the net.
		/// You can do that through the Reset() method of class Variable or DataSet.
		/// </remarks>
		/// 
		/// <param name="netForCompatibilityTest">
		/// The neural network for which the compatibility with this object is tested.
		/// </param>
		/// <returns>
		/// Returns a CheckingOutput object containing checking flag and the report of compatibility.
		/// </returns>
		//-------------------------------------------------------------------------------------------*
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		public override CheckingOutput Check(NeuralNet netForCompatibilityTest)
		{
			// Every early return below calls CheckBaseCleanup first. New failure branches must do
			// the same.
			CheckingOutput chOut = new CheckingOutput();

			// Stopping conditions are checked before CheckBase, so a failure here returns without
			// calling CheckBase.
			if (StoppingConditions.Check(ref chOut._errorReport) == false)
			{
				chOut._checks = false;
				CheckBaseCleanup();
				return chOut;
			}

			// CheckBase fills chOut, and its result decides whether the training-specific checks
			// run. _toProcessCount and _toProcessFlags are read only after this call.
			CheckBase(netForCompatibilityTest, ref chOut);

			if (!chOut.Checks)
			{
				CheckBaseCleanup();
				return chOut;
			}

			CategoryVariable catVarDependent = null;
			// catVarDependent stays null for a numeric dependent variable. It is only used inside
			// the category branches below.
			if (_dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)
				catVarDependent = (CategoryVariable)_dependentVariable;

			// Fewer than 2 cases to process cannot be trained. Zero or one case fails here.
			if (_toProcessCount < 2)
			{
				chOut._errorReport = "At least 2 cases are required to train the neural net.";
				chOut._checks = false;
				CheckBaseCleanup();
				return chOut;
			}

			// first check for the maximum allowed number of independent variable categories:
			foreach (CategoryVariable catVar in this.IndependentVariables.CategoryVariables)
			{
				// Each independent category variable must have between 2 and 165 valid categories,
				// inclusive.
				if (catVar._validCategories.Count < 2)
				{
					chOut._errorReport = "There are fewer than 2 categories in category variable \"" + catVar._name + "\"";
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
				else if (catVar._validCategories.Count > 165)
				{
					chOut._errorReport = "There are more than " + 165.ToString() + " categories in category variable \"" +
						catVar._name + "\"";
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
			}

			if (_dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)
			{
				// The dependent category variable has the same 2 to 165 range.
				if (catVarDependent._validCategories.Count < 2)
				{
					chOut._errorReport = "There are fewer than 2 categories in the dependent category variable ";
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
				else if (catVarDependent._validCategories.Count > 165)
				{
					chOut._errorReport = "There are more than " + 165.ToString() + " categories in the dependent category variable ";
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
			}
			//--

			// check dimensionality restrictions:
			long totalIndCatNum = 0;
			// The sum is kept in a long so that the product below is computed in long arithmetic.
			foreach (CategoryVariable catVarIndep in this.IndependentVariables.CategoryVariables)
				totalIndCatNum = totalIndCatNum + catVarIndep.ValidCategories.Count;

			long totalRowNumber = 0;
			// A null numeric view means the dependent variable is a category. In that case the
			// input width is multiplied by the number of dependent categories.
			if (DependentNumericVariable == null)
			{
				// Example: 3 dependent categories, 4 numeric inputs, and category inputs with 10
				// and 5 categories give 3 * (4 + 15) = 57. The limit is 15000 inclusive.
				totalRowNumber = DependentCategoryVariable.ValidCategories.Count *
					(this.IndependentVariables.NumericVariables.Count + totalIndCatNum);
				if (totalRowNumber > 15000L)
				{
					chOut._errorReport = "The number of dependent variable categories multiplied by the sum of the number " +
						"of independent numeric variables and the number of all the categories in independent category variables " +
						"cannot exceed " + 15000.ToString() + ".";
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
			}
			else
			{
				// Example: 4 numeric inputs plus 10 + 5 categories gives 19 against the same 15000
				// limit.
				totalRowNumber = this.IndependentVariables.NumericVariables.Count + totalIndCatNum;
				if (totalRowNumber > 15000L)
				{
					chOut._errorReport = "The sum of the number of independent numeric variables and the number of all " +
						"the categories in independent category variables cannot exceed " +
						15000.ToString() + ".";
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
			}

			// Next, check that all non-missing category data for independent category variables, (bound to the net or not) are classified into
			// non-missing data categories of the net, or raise the flag that the data are not suitable for any training/prediction with this net.
			// Once the flag is raised, check in data in these variables will prevent operations with the net.

			foreach (CategoryVariable catVar in this.IndependentVariables.CategoryVariables)
			{
				// Only cases flagged in _toProcessFlags are checked against each variable's own
				// valid categories.
				if (catVar.CheckDataAgainstCategories(catVar.ValidCategories, ref chOut._errorReport, this._toProcessFlags) == false)
				{
					chOut._checks = false;
					CheckBaseCleanup();
					return chOut;
				}
			}

			// For category dependent variable also check that all non-missing category data for it are classified into non-missing data category of the net,
			// or raise the flag that the data are not suitable for this net.

			if (_dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)
			{
				// Also calculate and assign how many non-multi-category cases from the training set are in each category.
				foreach (VariableCategory valCat in catVarDependent.ValidCategories)
				{
					// Counts are reset first so that repeated Check calls do not accumulate counts
					// from earlier runs.
					valCat._numTrainingCasesWithNoMissingData = 0;
				}

				// Only cases flagged for processing are counted. A flagged case whose category is
				// not valid fails the check, and the report gives its 1-based position.
				for (int i = 0; i < _toProcessFlags.Length; i++)
				{
					if (_toProcessFlags[i] == true)
					{
						if (catVarDependent.ValidCategories.Contains(catVarDependent.Data[i]) == true)
						{
							catVarDependent.ValidCategories[catVarDependent.Data[i]]._numTrainingCasesWithNoMissingData =
								catVarDependent.ValidCategories[catVarDependent.Data[i]]._numTrainingCasesWithNoMissingData + 1;
						}
						else
						{
							chOut._errorReport = "Invalid dependent variable category \"" + catVarDependent.Data[i] + "\" at position " +
								(i + 1).ToString();
							chOut._checks = false;
							CheckBaseCleanup();
							return chOut;
						}
					}
				}

				foreach (VariableCategory valCat in catVarDependent.ValidCategories)
				{
					// Every dependent category needs at least 2 counted cases. A valid category
					// with zero cases also fails.
					if (valCat._numTrainingCasesWithNoMissingData < 2)
					{
						chOut._errorReport = "There are fewer than 2 cases in dependent variable category \"" + valCat._name + "\"";
						chOut._checks = false;
						CheckBaseCleanup();
						return chOut;
					}
				}
			}

			// This point is reached only after all checks pass; cleanup is still called.
			chOut._checks = true;
			CheckBaseCleanup();
			return chOut;

		}	// Check(netForCompatibilityTest)

		/// <summary>
		/// This property is read-only. The intercept is written internally through the field and
		/// defaults to NaN.
		/// </summary>
		public double LinearRegressionIntercept
		{
			get
			{
				return _linearRegressionIntercept;
			}
		}

		//-------------------------------------------------------------------------------------------*
		//==========================================================================================*
		// "Internal" functions
		//==========================================================================================*
		internal override ProcedureType ProcedureTypeGet()
		{
			return ProcedureType.Training;
		}

		//-------------------------------------------------------------------------------------------*
		// Passes the training data to the neural engine, one category of the dependent categorical
		// variable at a time.
		internal void PassTrainingDataToNeuralEngineUsedAsCategoryPredictor(Galvator.DecisionTools.NeuralEngine.NeuralNetEngine nEngine)
		{
			// The cast throws for a numeric dependent variable, so call this only for a category
			// dependent variable.
			CategoryVariable depCatVar = (CategoryVariable)_dependentVariable;

			// The per-category case counts set by Check are passed below, so Check must have
			// passed before this runs.
			for (int variableCategoryIndex = 0; variableCategoryIndex < depCatVar.ValidCategories.Count; variableCategoryIndex++)
			{
				VariableCategory variableCat = depCatVar.ValidCategories[variableCategoryIndex];

				// For each dependent category, the input list is cleared, the class and prior are
				// set, all inputs are added, and then the set is cumulated. Cumulating before all
				// inputs are added would bind an incomplete list.
				nEngine.ExecuteCommand("CLEAR INPUT LIST");
				// The class is identified by its index, so the order of ValidCategories must match
				// the engine's class order.
				nEngine.ExecuteCommand("CLASS = " + Utilities.DependentVariableCategoryIndexToString(variableCategoryIndex));
				nEngine.ExecuteCommand("PRIOR = N");	// undefined (neutral) prior - data usable as is

				for (int indepNumVarIndex = 0; indepNumVarIndex < this.IndependentVariables.NumericVariables.Count; indepNumVarIndex++)
				{
					NumericVariable ar = (NumericVariable)this.IndependentVariables.NumericVariables[indepNumVarIndex];
					// Numeric inputs are standardized when the global setting is on or when the
					// variable overrides a false setting.
					nEngine.ConvertNumericVariableToInputForDependentVariableCategory(indepNumVarIndex,
						ar.Data,
						ar.RealIndexStart,
						ar.RealIndexStop,
						this._toProcessFlags,
						depCatVar.Data,		// includes missing data
						variableCat.Name, variableCategoryIndex, variableCat._numTrainingCasesWithNoMissingData,
						StandardizeNumericVariables || ar.OverrideFalseStandardizationSetting,
						ar.StandardizationMean,
						ar.StandardizationStdDeviation,
						GlobalItems.StringComparisonCulture);
				}

				for (int indepCatVarIndex = 0; indepCatVarIndex < this.IndependentVariables.CategoryVariables.Count; indepCatVarIndex++)
				{
					CategoryVariable ar = (CategoryVariable)this.IndependentVariables.CategoryVariables[indepCatVarIndex];
					string[] categoryNames = ar.ValidCategories.GetNames();
					// Category inputs are passed with scale 1 and offset 0, which means no
					// standardization.
					nEngine.ConvertCategoryVariableToInputsForDependentVariableCategory(indepCatVarIndex,
						ar.Data, categoryNames,
						ar.RealIndexStart,
						ar.RealIndexStop,
						this._toProcessFlags,
						depCatVar.Data,		// includes missing data
						variableCat.Name, variableCategoryIndex, variableCat._numTrainingCasesWithNoMissingData,
						1, 0,	// did not standardize
						GlobalItems.StringComparisonCulture);
				}

				// Bind training data to the engine, which should check the data for
				// sanity and bind the data into used input list for training.

				nEngine.ExecuteCommand("CUMULATE TRAINING SET");
			}

		}	// PassTrainingDataToNeuralEngineUsedAsCategoryPredictor()

	}	// TrainingInput

	//===============================================================================================*
	/// <summary>
	/// The output of training.
	/// <para/>
	/// More output data is available by querying results of the training.
	/// See TrainingProgressEventArgs class for the list of queries.
	/// </summary>
	//-----------------------------------------------------------------------------------------------*
	[System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)]
	public sealed class TrainingOutput : ProcedureOutput, ITrainingOutput
	{
		//-------------------------------------------------------------------------------------------*
		internal bool _trainingStoppedByUser;
		internal bool _trainingStoppedTooEarly;
		internal TimeSpan _trainingTime;
		internal double _trialCount;

		// these are available in a non-training dialog environment too
		internal bool _linearRegressionFailed;
		internal string _linearRegressionFailureMessage;
		internal double _linearRegressionRSquare;
		internal bool _linearRegressionAccelerated;

		//-------------------------------------------------------------------------------------------*
		internal TrainingOutput()
		{
			// Other flags and counts keep their defaults of false or 0 until the training code
			// sets them.
			_trainingTime = new TimeSpan(0, 0, 0);
			_linearRegressionFailed = false;
			_linearRegressionFailureMessage = "";
		}

		//-------------------------------------------------------------------------------------------*
		// output properties
		//-------------------------------------------------------------------------------------------*
		public bool TrainingStoppedByUser
		{
			get
			{
				return _trainingStoppedByUser;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public bool TrainingStoppedTooEarly
		{
			get
			{
				return _trainingStoppedTooEarly;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public double TrialCount
		{
			get
			{
				return _trialCount;
			}
		}

		//-------------------------------------------------------------------------------------------*
		internal void TrainingStoppedByUserSet(bool trainingTerminatedByUser)
		{
			_trainingStoppedByUser = trainingTerminatedByUser;
		}

		//-------------------------------------------------------------------------------------------*
		internal void TrainingStoppedTooEarlySet(bool trainingTerminatedTooEarly)
		{
			_trainingStoppedTooEarly = trainingTerminatedTooEarly;
		}

		//-------------------------------------------------------------------------------------------*
		internal void TrialCountSet(double trialCount)
		{
			_trialCount = trialCount;
		}

		//-------------------------------------------------------------------------------------------*
		/// <summary>
		/// Training time
		/// </summary>
		//-------------------------------------------------------------------------------------------*
		public TimeSpan TrainingTime
		{
			get
			{
				return _trainingTime;
			}
		}

		//-------------------------------------------------------------------------------------------*
		/// <summary>
		/// Training time (for use with COM interface only)
		/// </summary>
		public void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds)
		{
			// Days are folded into the hour count because COM clients receive plain ints rather
			// than a TimeSpan. Example: 1 day 2:03:04 gives hours 26, minutes 3, seconds 4.
			hours = 24 * _trainingTime.Days + _trainingTime.Hours;

			// Subtracting the whole hours leaves only the minutes and seconds, so those are read
			// from the remainder.
			TimeSpan dif = _trainingTime.Subtract(new System.TimeSpan(hours, 0, 0));
			minutes = dif.Minutes;
			dif = dif.Subtract(new TimeSpan(0, minutes, 0));

			seconds = dif.Seconds;
		}

		//-------------------------------------------------------------------------------------------*
		public bool LinearRegressionFailed
		{
			get
			{
				return _linearRegressionFailed;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public string LinearRegressionFailureMessage
		{
			get
			{
				return _linearRegressionFailureMessage;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public double LinearRegressionRSquare
		{
			get
			{
				return _linearRegressionRSquare;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public bool LinearRegressionAccelerated
		{
			get
			{
				return _linearRegressionAccelerated;
			}
		}

		//-------------------------------------------------------------------------------------------*

	}	// TrainingOutput

	//===============================================================================================*
	/// <summary>
	/// The data for the raised event.
	/// <para/>
	/// This includes data on the current training state (see properties below).
	/// </summary>
	//-----------------------------------------------------------------------------------------------*
	[System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)]
	public sealed class TrainingProgressEventArgs : System.EventArgs, ITrainingProgressEventArgs
	{
		//-------------------------------------------------------------------------------------------*
		internal bool _stopTraining;
		internal bool _canStopAndGetUsableNet;
		internal double _rootMeanSquareError;
		internal double _bestRootMeanSquareError;
		internal double _trialCount;
		internal TimeSpan _trainingTime;

		//-------------------------------------------------------------------------------------------*
		internal TrainingProgressEventArgs()
		{
			// No stop is requested until a handler sets StopTraining.
			_stopTraining = false;

			_canStopAndGetUsableNet = false;

			// NaN means no error value has been reported yet.
			_rootMeanSquareError = Double.NaN;
			_bestRootMeanSquareError = Double.NaN;
			_trialCount = 0;
			_trainingTime = new TimeSpan(0, 0, 0);
		}

		//-------------------------------------------------------------------------------------------*
		public bool StopTraining
		{
			// StopTraining is write-only; it is read internally through _stopTraining.
			set
			{
				_stopTraining = value;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public bool CanStopAndGetUsableNet
		{
			get
			{
				return _canStopAndGetUsableNet;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public double RootMeanSquareError
		{
			get
			{
				return _rootMeanSquareError;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public double BestRootMeanSquareError
		{
			get
			{
				return _bestRootMeanSquareError;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public double TrialCount
		{
			get
			{
				return _trialCount;
			}
		}

		//-------------------------------------------------------------------------------------------*
		public TimeSpan TrainingTime
		{
			get
			{
				return _trainingTime;
			}
		}

		//-------------------------------------------------------------------------------------------*
		/// <summary>
		/// Training time (for use with COM interface only)
		/// </summary>
		public void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds)
		{
			// Days are folded into hours. Example: 1 day 2:03:04 gives hours 26, minutes 3,
			// seconds 4.
			hours = 24 * _trainingTime.Days + _trainingTime.Hours;
			minutes = _trainingTime.Minutes;
			seconds = _trainingTime.Seconds;
		}
	}
	//===============================================================================================*
}
