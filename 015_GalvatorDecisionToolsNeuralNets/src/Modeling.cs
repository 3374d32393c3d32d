using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;



namespace Galvator.DecisionTools.NeuralNets
{
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    // *****
    // *****
    // *****  class TrainingInput
    // *****
    // *****
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************

    /// <summary>
    /// Inputs for training with TrainingAlgorithm
    /// </summary>
    /// <remarks>
    /// <para>The neural net training inputs consist of information on variables and data for training a neural net, the neural net architecture, and a host of training algorithm options.</para>
    /// <para>In addition to the training algorithm, two other important components are variable data for training a neural net (the dependent variable data set and the independent variable data sets), and neural net architecture.</para>
    /// <para>Neural net architecture defines the structure of the neural net or mathematical function that the algorithm will try to find a good approximation of. The function will consist of a collection of math kernels with coefficients and the structures to combine the input data to get the output. The function must be defined by the user using the <see cref="NeuralNet"/> and <see cref="NeuralNet"/> objects.</para>
    /// <para>
    /// The <see cref="TrainingInput"/> object is a container that aggregates and manages access to all of these components. In addition to direct access to data and options, TrainingInput provides tools to streamline the mechanics of managing them. For example, one can add independent variables to this member of the input list of variables and the use it to start the training, rather than passing the list as another input to the training procedure. This depend on the <see cref="TrainingInput.IndependentVariables"/> property of the <see cref="TrainingInput"/> class returning a <see cref="IndependentVariables"/> object and then using methods from <see cref="IndependentVariables"/> to change the list of independent variables.</para>
    /// </remarks>
    [Serializable()]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class TrainingInput : ProcedureInput , ITrainingInput
    {        
        const int _standardizeNumericVariables_id = 1001;
        const int _trainingDialogShow_id = 1002; // Does not exist if default
        const int _linearRegressionIntercept_id = 1003;

        const int _stoppingConditions_id = 2001;
        
    // begin declaration section
    private TrainingStoppingConditions        _stoppingConditions;
    private bool                              _standardizeNumericVariables;     
    private bool                              _trainingDialogShow;     
    internal double                           _linearRegressionIntercept;
    // end declaration section        
    

        /// <summary>
        /// Copies a TrainingInput object. 
        /// </summary>
        public override ProcedureInput Copy()
        {
            // BaseCopy produces the shallow part of the copy; the stopping conditions are then
            // replaced with their own copy so that changing one input's conditions never changes
            // the other's.
            TrainingInput copiedObject = (TrainingInput) BaseCopy();
            
            // Major structure begin
            copiedObject.StoppingConditions                  = StoppingConditions.Copy();
            // Major structure end

            return copiedObject;
        }       
        /// <summary>
        /// Checks the equality of a two TrainingInput objects.
        /// </summary>
        public bool IsEqual(TrainingInput input)
        {
            // The base fields are compared first, so a mismatch in shared data returns false
            // before any of the training-specific fields are looked at.
            if (!IsEqualProcedureInput(input))
                return false;

    // Major structure begin
    if (!_stoppingConditions.IsEqual(input._stoppingConditions))
        return false;
    // Major structure end
    if (_standardizeNumericVariables != input._standardizeNumericVariables)
        return false;
    if (_trainingDialogShow != input._trainingDialogShow)
        return false;
    // Equals is used instead of != because two NaN intercepts, the default, have to compare as
    // equal; with != a new input would never equal its own copy.
    if (!_linearRegressionIntercept.Equals(input._linearRegressionIntercept))
        return false;
            return true;
        }
        /// <summary>
        /// Populates a System.Runtime.Serialization.SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
            System.Runtime.Serialization.StreamingContext sc)
        {
            GetObjectDataProcedureInput(info, sc);
            // Version information is written into the stream alongside the fields so that the
            // deserializing constructor can reject a stream it cannot read.
            Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
    
            // Major structure begin
            info.AddValue("_stoppingConditions", _stoppingConditions);
            // Major structure end
            
            info.AddValue("_standardizeNumericVariables", _standardizeNumericVariables);            
            // The intercept is not written here, so after deserialization it keeps the field
            // default of 0.0 and not the NaN that a new object gets.
            info.AddValue("_trainingDialogShow", _trainingDialogShow);
    // no need to serialize _linearRegressionIntercept
        }        
        /// <summary>
        /// Returns an MStructure object used to communicate with M
        /// </summary>
        internal MStructure GetMStructure(int mStructureID)
        {
            MStructure theStructure = new MStructure(mStructureID);
            // The base fields go in first and the child structure is attached last, so every field
            // ID in this structure has to stay clear of the IDs the base writes.
            AddToMStructureFromBase(theStructure);            
            theStructure.AddMField(_standardizeNumericVariables_id, Utilities.BytesFromBoolean(_standardizeNumericVariables));
            theStructure.AddMField(_trainingDialogShow_id, Utilities.BytesFromBoolean(_trainingDialogShow));
     // The intercept travels through MStructure but not through serialization; the reading side
     // treats a missing field as NaN.
     theStructure.AddMField(_linearRegressionIntercept_id, Utilities.BytesFromDouble(_linearRegressionIntercept));

    // Major structure begin
    theStructure.ChildStructures.AddExisting(_stoppingConditions.GetMStructure(_stoppingConditions_id));
    // Major structure end
            return theStructure;
        }
        
        // ------ constructors
        /// <summary>
        /// Constructs a TrainingInput object.
        /// </summary>
        public TrainingInput(TypeOfVariable dependentVariableType) 
        {
             // Only numeric and category dependent variables are accepted; any other enum value
             // throws before any state is initialized.
             switch (dependentVariableType)
             {
                 case TypeOfVariable.NumericVariable: 
                     _dependentVariable = new NumericVariable(DefaultDependentVariableName); 
                     break;
                case TypeOfVariable.CategoryVariable: 
                     _dependentVariable = new CategoryVariable(DefaultDependentVariableName); 
                     break;
                 default: throw new Exception("TrainingInput: invalid type of variable");
             }             
            // Passing two nulls selects the defaults branch of InitializeTrainingInput.
            InitializeTrainingInput(null, null);
        }

        /// <summary>
        /// Default constructor used in deserialization: required by ISerializable.
        /// </summary>
        internal
        TrainingInput(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc) 
        : base (info, sc)
        {
            // The compatibility check runs before any field is read, so a stream from an
            // incompatible version fails here rather than with partial state.
            Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
            
            InitializeTrainingInput(info, null);
        }

        /// <summary>
        /// Constructor used for creation of an object from MStructure
        /// </summary>
        internal TrainingInput(MStructure theStructure)
            : base(theStructure)
        {            
            InitializeTrainingInput(null, theStructure);
        }        

        /// <summary>
        /// Initializes TrainingInput
        /// </summary>
        private void InitializeTrainingInput(SerializationInfo info, MStructure theStructure)
        {  
            // ------ assign defaults           
            if (info == null && theStructure == null)
            {  
                // ----- called on new object construction            
                _stoppingConditions               = new TrainingStoppingConditions();
                _standardizeNumericVariables      = true;
                // The dialog is shown by default unless the global PCR initialization flag is set.
                _trainingDialogShow = (!GlobalItems._initializedForPCR);
                _linearRegressionIntercept = double.NaN;
                return;
            }

            // ------ assign variables from serialized or marshaled info
            if (info != null) // called in deserialization
            {
                // Every field is read only if it exists and otherwise gets a default, so older
                // streams that lack a field still deserialize.
                if (Utilities.NameExists(info, "_stoppingConditions"))
                    _stoppingConditions = (TrainingStoppingConditions) info.GetValue("_stoppingConditions", typeof(TrainingStoppingConditions));
                else
                    _stoppingConditions = new TrainingStoppingConditions();

                if (Utilities.NameExists(info, "_standardizeNumericVariables"))
                    _standardizeNumericVariables = info.GetBoolean("_standardizeNumericVariables");
                else
                    _standardizeNumericVariables = true;

                if (Utilities.NameExists(info, "_trainingDialogShow"))
                    _trainingDialogShow = info.GetBoolean("_trainingDialogShow");
                else
                    _trainingDialogShow = false;
            }
            else // called in MStructure creation
            {
                // Unlike deserialization, these two fields are required here, while the intercept
                // is optional and falls back to NaN.
                _standardizeNumericVariables = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_standardizeNumericVariables_id));
                _trainingDialogShow          = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_trainingDialogShow_id));
                if (theStructure.FieldExists(_linearRegressionIntercept_id))
                    _linearRegressionIntercept = Utilities.BytesToDouble(theStructure.GetFieldBytes(_linearRegressionIntercept_id));
                else
                    _linearRegressionIntercept = double.NaN;
                // The child structure is looked up by the same ID that GetMStructure used when it
                // attached it.
                _stoppingConditions = new TrainingStoppingConditions(theStructure.ChildStructures[_stoppingConditions_id]);
            }
        }  
        
        // properties -----------------------------------------------------------
        /// <summary>
        /// The dependent variable to be modeled.
        /// </summary>
        /// <remarks>
        /// <para>The user must pass a member of the <see cref="NumericVariable"/> or <see cref="CategoryVariable"/> class.</para>        
        /// </remarks>
        public object  DependentVariable
        {
            get
            {                
                return _dependentVariable;                
            }
            set
            {
                if (value == null) throw new Exception("Null passed for DependentVariable of TrainingInput object");
                // Types are matched by their simple name, so only types named exactly
                // NumericVariable or CategoryVariable get past this check.
                if (String.Compare(value.GetType().Name, "NumericVariable") != 0 &&
                    String.Compare(value.GetType().Name, "CategoryVariable") != 0)                                                            
                    throw new ArgumentException("Invalid object type passed to DependentVariable");                
                _dependentVariable = (Variable) value;                
            }
        }


       /// <summary>
        /// The dependent variable to be modeled.
        /// </summary>
        /// <remarks>
        /// <para>This property is useful only if you are using a numeric dependent variable. If not, this member will return null.</para>        
        /// </remarks>
        public NumericVariable DependentNumericVariable
        {
            get
            {
                NumericVariable depNumVar = null;
                try
                {
                    // The explicit cast throws when the variable is a CategoryVariable, and the
                    // catch turns that into null; a null variable also gives null.
                    depNumVar = (NumericVariable)_dependentVariable;
                }
                catch
                {
                    depNumVar = null;
                }

                return depNumVar;
            }
        }

        /// <summary>
        /// The dependent variable to be modeled.
        /// </summary>
        /// <remarks>
        /// <para>This property is useful only if you are using a category dependent variable. If not, this member will return null.</para>        
        /// </remarks>
        public CategoryVariable DependentCategoryVariable
        {
            get
            {
                CategoryVariable depCatVar = null;
                try
                {
                    // Same pattern as DependentNumericVariable: a numeric dependent variable gives
                    // null here.
                    depCatVar = (CategoryVariable)_dependentVariable;
                }
                catch
                {
                    depCatVar = null;
                }

                return depCatVar;
            }
        }

        /// <summary>
        /// Specifies the stopping conditions of the training algorithm.
        /// </summary>
        /// <remarks>
        /// <para>The object for specifying the stopping conditions is described in detail in the <see cref="TrainingStoppingConditions"/> object.</para>
        /// </remarks>
        public TrainingStoppingConditions StoppingConditions
        {
            get
            {                
                return _stoppingConditions;                
            }
            set
            {
                // Null is refused because Copy, IsEqual, Check and GetMStructure all dereference
                // the stopping conditions without testing for null.
                if (value == null) throw new Exception("Null passed for StoppingConditions of TrainingInput object");
                _stoppingConditions = value;                
            }
        }
        
        /// <summary>
        /// Standardize numeric variables, possibly overriding the indivudal settings of numeric independent variables.
        /// </summary>
        /// <remarks>
        /// <para>In multi-dimensional problems where the data matrix is singular or near singular, there are two possibilities.</para>
        /// <para>In linear regression a singular matrix indiciates the regressors are not independent, that is one or more is a linear combination of the others, which is always the case in NLM models. By commanding a standardization of the numeric variables the matrix is not altered because standardization is a linear transformation.</para>
        /// <para>In other multi-dimensional algorithms a singular matrix usually occurs when the columns are highly correlated. The algorithm comes up with an optimal independent basis from the existing columns; then any new columns from TestingInputs which are not in the original basis will be optimally expressed in terms of the original ones.</para>
        /// </remarks>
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

        /// <remarks>
        /// <para>
        /// During execution of a Training command a dialog-box may be displayed which allows the user to view the progress of the training algorithm and interrupt it when desired.</para>
        /// <para>
        /// Supplling <i>true</i> in the TrainingDialogShow property will cause this dialog-box to appear during execution of a TrainingAlgorithm.</para>
        /// <para>
        /// Supplying <i>false</i> will prevent the dialog-box from appearing.</para>
        /// </remarks>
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

        /// <summary>
        /// Check a training input object for errors. Training cannot occur unless the checks pass. This is a required command which will be automatically perfomred on the neural net by the <see cref="TrainingAlgorithm"/> object.
        /// </summary>
        /// <remarks>
        /// <para>The output of the checking operation is the member of the <see cref="Galvator.DecisionTools.NeuralNets.CheckingOutput"/> class.</para>
        /// <para>
        /// For more details on checking the inputs, see <see cref="ProcedureInput.Check"/>.</para>
        /// </remarks>
        /// <param name="netForCompatibilityTest">A neural net to be used for compatibility checking, usually the same neural net to be trained later.</param>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public override CheckingOutput Check(NeuralNet netForCompatibilityTest)
        {
            // Each failed check writes an error report, clears _checks and jumps to CLEANUP, so
            // only the first failure is reported.
            CheckingOutput checkingOutput = new CheckingOutput();
            // The stopping conditions are checked before CheckBase, so a bad condition fails
            // without touching the data and still goes through CheckBaseCleanup.
            if (!StoppingConditions.Check(ref checkingOutput._errorReport))
            {
                checkingOutput._checks = false;
                goto CLEANUP;                
            }            

            // CheckBase has to run before the checks below, which rely on _toProcessCount and
            // _toProcessFlags.
            CheckBase(netForCompatibilityTest, ref checkingOutput);

            if (checkingOutput.Checks == false) goto CLEANUP;

            CategoryVariable depCatVar = null;
            if (_dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)            
                depCatVar = (CategoryVariable)_dependentVariable;            
            
            //checks to make sure training set is of minimum size
            if (_toProcessCount < 2)
            {
                checkingOutput._errorReport = "At least 2 cases are required to train the neural net.";
                checkingOutput._checks = false;
                goto CLEANUP;
            }

            //checks to make sure the number of categories in the independent category variables is between 2 and 165
            foreach (CategoryVariable iCatVar in IndependentVariables.CategoryVariables)
            {
                // Every independent category variable must have between 2 and 165 valid
                // categories, inclusive.
                if (iCatVar._validCategories.Count < 2)
                {
                    checkingOutput._errorReport = "There are fewer than 2 categories in category variable \"" + iCatVar._name + "\"";
                    checkingOutput._checks = false;
                    goto CLEANUP;
                }

                if (iCatVar._validCategories.Count > 165)
                {
                    checkingOutput._errorReport = "There are more than "+ (165).ToString() + " categories in category variable \"" + iCatVar._name + "\"";
                    checkingOutput._checks = false;
                    goto CLEANUP;
                }
            }

            //checks to make sure the number of categories in the dependent category variables is between 2 and 165
            if(_dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)
            {
                // depCatVar is non-null here because it was set under the same type test above.
                if (depCatVar._validCategories.Count < 2)
                {
                    checkingOutput._errorReport = "There are fewer than 2 categories in the dependent category variable " ;
                    checkingOutput._checks = false;
                    goto CLEANUP;
                }

                if (depCatVar._validCategories.Count > 165) 
                {
                    checkingOutput._errorReport = "There are more than " + (165).ToString() + " categories in the dependent category variable " ;
                    checkingOutput._checks = false;
                    goto CLEANUP;
                }
            }
                        
            //checks to make sure there aren't too many variables in the model
            long totalCategories = 0;
            foreach (CategoryVariable cView in IndependentVariables.CategoryVariables)
                totalCategories = totalCategories + cView.ValidCategories.Count;

            if (DependentNumericVariable == null) //if the dependent variable is a category, as opposed to a numeric one
            {
                // With a category dependent variable, the total is multiplied by its category
                // count. Example: 22 inputs and 700 dependent categories give 15400, which is over
                // 15000 and fails.
                if ((DependentCategoryVariable.ValidCategories.Count * ((long)IndependentVariables.NumericVariables.Count + totalCategories)) > 15000)
                {
                    checkingOutput._errorReport = "The number of dependent variable categories multiplied by the sum of the number of independent numeric variables and the number of all the categories in independent category variables cannot exceed " + (15000).ToString() + ".";
                    checkingOutput._checks = false;
                    goto CLEANUP;                
                }              
            }
            else
            {
                // With a numeric dependent variable, the limit applies to the input total alone.
                if (((long)IndependentVariables.NumericVariables.Count + totalCategories) > 15000)
                {
                    checkingOutput._errorReport = "The sum of the number of independent numeric variables and the number of all the categories in independent category variables cannot exceed " + (15000).ToString() + ".";
                    checkingOutput._checks = false;
                    goto CLEANUP;
                }
            }
           

            //checks to make sure the categories are attributed to data points properly
            foreach (CategoryVariable cView in IndependentVariables.CategoryVariables)
            {
                // Only cases flagged in _toProcessFlags are checked against each variable's valid
                // categories.
                if (!cView.CheckDataAgainstCategories(cView.ValidCategories, ref checkingOutput._errorReport, _toProcessFlags))
                {
                    checkingOutput._checks = false;
                    goto CLEANUP;                
                }
            }

            if (_dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)
            {
                // The counts are reset first so that running Check again does not add onto the
                // results of an earlier run.
                foreach (VariableCategory vCat in depCatVar.ValidCategories)
                    vCat._numTrainingCasesWithNoMissingData = 0;

                // This loop indexes _toProcessFlags and depCatVar.Data with the same position, so
                // it assumes the dependent data is indexed from zero, one entry per flag.
                for (int caseCounter = 0; caseCounter < _toProcessFlags.Length; caseCounter++)
                {                    
                    if (_toProcessFlags[caseCounter] == true)
                    {
                        if (depCatVar.ValidCategories.Contains(depCatVar.Data[caseCounter]))
                        {
                            depCatVar.ValidCategories[depCatVar.Data[caseCounter]]._numTrainingCasesWithNoMissingData = 
                                depCatVar.ValidCategories[depCatVar.Data[caseCounter]]._numTrainingCasesWithNoMissingData + 1;                               
                        }                        
                        else
                        {
                            // The position in the message is one-based for the user, while
                            // caseCounter is zero-based.
                            checkingOutput._errorReport = "Invalid dependent variable category \"" + depCatVar.Data[caseCounter] + "\"" + " at position " + (caseCounter + 1).ToString();       
                            checkingOutput._checks = false;
                            goto CLEANUP;                
                        }
                    }
                }

                //checks to make sure the categories exist in the data points
                foreach (VariableCategory vCat in depCatVar.ValidCategories)
                {
                    // Each dependent category needs at least two cases in the training set. These
                    // counts are later passed to the engine in
                    // PassTrainingDataToNeuralEngineUsedAsCategoryPredictor.
                    if (vCat._numTrainingCasesWithNoMissingData < 2)
                    {
                        checkingOutput._errorReport = "There are fewer than 2 cases in dependent variable category \"" + vCat._name + "\"";
                        checkingOutput._checks = false;
                        goto CLEANUP;
                    }
                }
            }

            //if all checks pass, then return
            checkingOutput._checks = true;  
        // Every path, whether a check passed or failed, ends here, so CheckBaseCleanup always runs
        // after CheckBase has started.
        CLEANUP:
            CheckBaseCleanup();
            return checkingOutput;
        }       

        /// <summary>
        /// Linear regression intercept.
        /// </summary>
        /// <remarks>
        /// This value is non-nan only when category prediction has used linear regression to start the training process of the parameter optimizer.
        /// </remarks>
        public double
        LinearRegressionIntercept
        {
            get
            {
                return _linearRegressionIntercept;
            }
        }


        /// <summary>
        /// Returns the type of procedure as a non-public enum
        /// </summary>
        internal override ProcedureType ProcedureTypeGet()
        {
            return ProcedureType.Training;            
        }

        // --------------------------------------------------------------
        /// <summary>
        /// Converts training data to neural input for using neural net as a category predictor: the individual categories become neural nets of their own
        /// </summary>
        /// <remarks>
        /// error checking has been done before, see TrainingInput.Check, for example flags and other consistency issues
        /// </remarks>
        internal void PassTrainingDataToNeuralEngineUsedAsCategoryPredictor(object nEngine)
        {            
            // The engine is an untyped object, and each command is called by method name through
            // reflection; a missing method name shows up as a null reference on Invoke.
            object[] arguments = null;

            CategoryVariable xCatVar = (CategoryVariable)(_dependentVariable);			
			// For each dependent category, the engine's input list is cleared, the class is set,
			// all inputs are converted for that category and the result is added to the training
			// set; this order is repeated every time.
			for(int i = 0; i < xCatVar.ValidCategories.Count; i++)
			{
				VariableCategory vCat = xCatVar.ValidCategories[i];

				arguments = new object[1];
				arguments[0] = "CLEAR INPUT LIST" ;
				nEngine.GetType().GetMethod("ExecuteCommand").Invoke(nEngine, arguments);

				// The class is identified by the category's position, so the engine depends on the
				// order of ValidCategories.
				arguments[0] = "CLASS = " + Utilities.DependentVariableCategoryIndexToString(i);
				nEngine.GetType().GetMethod("ExecuteCommand").Invoke(nEngine, arguments);

                // no need to make up prior probabilities as we have a classifier at this point, so give N each time
                arguments[0] = "PRIOR = N";
                nEngine.GetType().GetMethod("ExecuteCommand").Invoke(nEngine, arguments);

                for (int j = 0; j < IndependentVariables.NumericVariables.Count; j++)
				{
					NumericVariable iNumVar = IndependentVariables.NumericVariables[j];
                    arguments = new object[13];
					// Positions 0 to 12 are positional arguments of the engine method, and their
					// order has to match its signature exactly.
					arguments[0] = j;
                    arguments[1] = iNumVar.Data;					
					arguments[2] = iNumVar.RealIndexStart;
					arguments[3] = iNumVar.RealIndexStop;
					arguments[4] = _toProcessFlags;
					arguments[5] = xCatVar.Data;
					arguments[6] = vCat.Name;						
					arguments[7] = i; // category index
					// This count comes from Check, so Check has to run before this method, or the
					// counts will be stale or zero.
					arguments[8] = vCat._numTrainingCasesWithNoMissingData;                    
                    // The global standardize setting overrides a variable's false setting, and a
                    // variable can also force standardization on its own.
                    arguments[9] = (StandardizeNumericVariables || iNumVar.OverrideFalseStandardizationSetting);  
                    arguments[10] = iNumVar.StandardizationMean;
                    arguments[11] = iNumVar.StandardizationStdDeviation;                                
                    arguments[12] = GlobalItems.StringComparisonCulture;
                    nEngine.GetType().GetMethod("ConvertNumericVariableToInputForDependentVariableCategory").Invoke(nEngine, arguments);
				}
                
                for (int j = 0; j < IndependentVariables.CategoryVariables.Count; j++)
                {
                    CategoryVariable iCatVar = IndependentVariables.CategoryVariables[j];
                    string[] iCatVarNames = iCatVar.ValidCategories.GetNames();
                    arguments = new object[13];
					arguments[0] = j;
                    arguments[1] = iCatVar.Data;
                    arguments[2] = iCatVarNames;
					arguments[3] = iCatVar.RealIndexStart;
					arguments[4] = iCatVar.RealIndexStop;					                    
					arguments[5] = _toProcessFlags;
					arguments[6] = xCatVar.Data;
					arguments[7] = vCat.Name;						
					arguments[8] = i; // category index
					arguments[9] = vCat._numTrainingCasesWithNoMissingData;
                    // Category inputs are passed with a fixed 1.0 and 0.0 in the positions where
                    // numeric inputs get their mean and standard deviation.
                    arguments[10] = 1.0;
                    arguments[11] = 0.0;
                    arguments[12] = GlobalItems.StringComparisonCulture;
                    nEngine.GetType().GetMethod("ConvertCategoryVariableToInputsForDependentVariableCategory").Invoke(nEngine, arguments);
				}				

    			arguments = new object[1];
				// This command adds the current category's converted inputs to the training set
				// that builds up across the loop.
				arguments[0] = "CUMULATE TRAINING SET" ;
				nEngine.GetType().GetMethod("ExecuteCommand").Invoke(nEngine, arguments);
			}
        }

 
    }

    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    // *****
    // *****
    // *****  class TrainingOutput
    // *****
    // *****
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************

    /// <summary>
    /// Contains outputs from a neural net training procedure. The outputs of a neural net training procedure are accessed using the <see cref="TrainingAlgorithm.Output"/> property of the training algorithm after training has completed.
    /// </summary>
    /// <remarks>
    /// <para>The training algorithm builds-in a variety of outputs that will help you monitor, analyze, and use the training algorithm. For example, you can monitor the elapsed training time and the mean squared error during training so that you can decide whether you can accept the current results or want to do adjust the training parameters. </para>
    /// <para>There are also built-in procedures that will evalaute the network predictions against data.</para>
    /// <para>
    /// The TrainingOutput object is a service object that aggregates access to the results.                                                    
    /// </para>
    /// </remarks>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class TrainingOutput : ProcedureOutput, ITrainingOutput
    {
    // ******************************* begin declaration section ************************************            
    internal bool             _trainingStoppedByUser;
    /// <summary>
    /// The fields from here on are filled in internally by the training run; the public members
    /// only read them.
    /// </summary>
    internal bool             _trainingStoppedTooEarly;
    internal TimeSpan         _trainingTime;
    internal double           _trialCount;

    internal bool             _linearRegressionFailed;
    internal string           _linearRegressionFailureMessage;

    internal double           _linearRegressionRSquare;
    internal bool             _linearRegressionAccelerated;
    // ******************************* end declaration section ************************************                
        internal TrainingOutput()
        {
            // TimeSpan.Hours is only the hours part, between 0 and 23, so whole days are dropped.
            // Example: 1 day 2:03:04 gives 2, 3, 4. The events class below adds the days back in.
            _trainingTime = new TimeSpan(0, 0, 0); // explicit assignment for M-Script 1.1 
            _linearRegressionFailed = false; // explicit assignment for C# use
            _linearRegressionFailureMessage = ""; // explicit assignment for C# use
        }

        /// <summary>
        /// <para>Was training stopped by the user? (C# and other managed code clients.)</para>
        /// </summary>
        public bool TrainingStoppedByUser
        {
            get
            {
                return _trainingStoppedByUser;
            }
        }


        /// <summary>
        /// <para>Was training stopped too early because the number of trials was insufficient to converge? (C# and other managed code clients.)</para>
        /// </summary>
        public bool TrainingStoppedTooEarly
        {
            get
            {
                return _trainingStoppedTooEarly;
            }
        }

        /// <summary>
        /// The number of trial times the parameter optimizer was called until reaching convergence or sufficient number of trials or the training was ended by the user
        /// </summary>
        
        public double TrialCount
        {
            get
            {
                return _trialCount;
            }
        }

        internal void TrainingStoppedByUserSet(bool trainingTerminatedByUser)
        {
            _trainingStoppedByUser = trainingTerminatedByUser;
        }

        internal void TrainingStoppedTooEarlySet(bool trainingTerminatedTooEarly)
        {
            _trainingStoppedTooEarly = trainingTerminatedTooEarly;
        }

        internal void TrialCountSet(double trialCount)
        {
            _trialCount = trialCount;
        }

        /// <summary>
        /// <para>Returns the training time as a C# System.TimeSpan object. (C# and other managed code clients.)</para>
        /// </summary>
        public TimeSpan TrainingTime
        {
            get
            {
                return _trainingTime;    
            }
        }

        /// <summary>
        /// <para>Location for returning training time. This method is for the use of COM clients such as Excel (COM_).</para>
        /// </summary>
        public void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds)
        {
            hours = _trainingTime.Hours;
            // Subtracting whole hours and then whole minutes leaves the same Minutes and Seconds
            // as reading them directly.
            TimeSpan remainingTimeSpan = _trainingTime.Subtract( (new TimeSpan(hours,0,0)) );
            minutes = remainingTimeSpan.Minutes;
            remainingTimeSpan = remainingTimeSpan.Subtract( (new TimeSpan(0,minutes,0)) );            
            seconds = remainingTimeSpan.Seconds;
        }
        
		/// <summary>
        /// <para>Linear regression failed in category prediction. (C# and other managed code clients.)</para>
        /// </summary>
        public bool
        LinearRegressionFailed
        {
            get
            {
                return _linearRegressionFailed;
            }
        }

        /// <summary>
        /// <para>Linear regression failure message in category prediction. (C# and other managed code clients.)</para>
        /// </summary>
        public string
        LinearRegressionFailureMessage
        {
            get
            {
                return _linearRegressionFailureMessage;
            }
        }

        /// <summary>
        /// <para>Linear regression R-square in category prediction. (C# and other managed code clients.)</para>
        /// </summary>
        public double
        LinearRegressionRSquare
        {
            get
            {
                return _linearRegressionRSquare;
            }
        }

        /// <summary>
        /// <para>Category prediction was accelerated by linear regression. (C# and other managed code clients.)</para>
        /// </summary>
        public bool
        LinearRegressionAccelerated
        {
            get
            {
                return _linearRegressionAccelerated;
            }
        }
        
    }

    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    // *****
    // *****
    // *****  class TrainingProgressEventArgs 
    // *****
    // *****
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    [ClassInterface(ClassInterfaceType.None)]      
    public sealed class TrainingProgressEventArgs : System.EventArgs, ITrainingProgressEventArgs
    {
    // begin declaration section        
    internal bool           _stopTraining;
    internal bool           _canStopAndGetUsableNet;
    internal double         _rootMeanSquareError;    
    internal double         _bestRootMeanSquareError;
    internal double         _trialCount;
    internal TimeSpan       _trainingTime;
    // end declaration section        

    internal
    TrainingProgressEventArgs() 
    {
         // The RMSE values start as NaN, meaning no value is known yet, until training fills them
         // in.
         _stopTraining = false;
        _canStopAndGetUsableNet = false;
        _rootMeanSquareError = double.NaN;    
        _bestRootMeanSquareError = double.NaN;
        _trialCount = 0;
        _trainingTime = new TimeSpan(0, 0, 0); // explicit assignment for M-Script 1.1 
    }

    /// <summary>True or false stops training.</summary>
    public bool StopTraining
    {        
        // This property can only be set; the training code reads _stopTraining after the event
        // handler returns.
        set
        {
            _stopTraining = value;
        }
    }

    /// <summary>True or false whether training can stop and still use the neural net at its current level of training. Always false for training neural nets as category predictors because these are usable only within that class.</summary>
    /// <remarks>
    /// <para>This is set by an internal mechanism of the Neural Net SDK to determine whether training can be aborted by the user without losing use and training progress.</para>
    /// </remarks>
    public bool CanStopAndGetUsableNet
    {
        get
        {
            return _canStopAndGetUsableNet;
        }
    }

    /// <summary>Current value of the root mean squared error.</summary>
    public double RootMeanSquareError
    {
        get
        {
            return _rootMeanSquareError;
        }
    }
    
    /// <summary>The smallest root mean squared error found.</summary>
    public double BestRootMeanSquareError
    {
        get
        {
            return _bestRootMeanSquareError;
        }
    }

    /// <summary>Current value of the trial count.</summary>
    public double TrialCount
    {
        get
        {
            return _trialCount;
        }
    }

    /// <summary>Current value of the total training time.</summary>
    public TimeSpan TrainingTime
    {
        get
        {
            return _trainingTime;    
        }
    }


    /// <summary>
    /// <para>Get the total training time taken. This method is for the use of COM clients such as Excel (COM_).</para>
    /// </summary>
    public void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds)
    {
        // Days are folded into hours. Example: 1 day 2:03:04 gives hours 26, minutes 3, seconds 4.
        hours   = 24 * _trainingTime.Days + _trainingTime.Hours;
        minutes = _trainingTime.Minutes;
        seconds = _trainingTime.Seconds;
    }

    }
    
}
