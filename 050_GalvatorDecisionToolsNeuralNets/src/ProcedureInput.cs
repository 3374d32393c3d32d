using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.CompilerServices;
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Base class for specifying input for neural net procedures (training, testing, or prediction).
	/// Users will create their input information in one of its derived classes (which is returned by
	/// managed code class Parse), and pass this information to the neural net methods.
	/// </summary>
	/// <remarks>Users will not explicitly create any ProcedureInput objects.</remarks>
	[Serializable, ComVisible(false)]
	public abstract class ProcedureInput : ISerializable
	{
		#region descendant procedure input specific

		/// <summary>Serialize object.</summary>
		public abstract void GetObjectData(SerializationInfo info,StreamingContext sc);

		/// <summary>Check that neural net input is valid with respect to some neural net; check
		/// that input is compatible with data read in during training</summary>
		/// <remarks>Return CheckingOutput object that contains all relevant information</remarks>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public abstract CheckingOutput Check( NeuralNet netForCompatibilityTest );

		/// <summary>Can use to determine which type of procedure corresponding to input object.</summary>
		/// <remarks>Internal so users cannot use (so don't have to remember).</remarks>
		internal abstract ProcedureType ProcedureTypeGet();

		/// <summary>Returns a deep copy of the procedure input object.</summary>
		public abstract ProcedureInput Copy();

		#endregion

		#region procedure input code that's common to descendant procedure input classes

		// ---

		/// <summary>Boolean equals method.</summary>
		internal bool IsEqualProcedureInput( ProcedureInput input )
		{
			// Equality compares only the independent variables. The dependent variable and the
			// check counts are ignored.
			if( !IndependentVariables.IsEqual( input.IndependentVariables ) )
				return false;
			return true;
		}

		// Serialize object.
		internal void GetObjectDataProcedureInput(SerializationInfo info,StreamingContext sc)
		{
			info.AddValue( "_independentVariables", _independentVariables );
			info.AddValue( "_dependentVariable", _dependentVariable );
		}
		
		// MStructure constructor code.
		internal void AddToMStructureFromBase( MStructure theStructure )
		{
			// Requires a non-null dependent variable. Its type is stored as a field so the
			// MStructure constructor knows which concrete class to rebuild.
			int variableType = (int)_dependentVariable.GetVariableType();
			theStructure.AddMField( DEPENDENT_VARIABLE_TYPE_ID, Utilities.BytesFromInt32(variableType) );

			theStructure._childStructures.AddExisting( _independentVariables.GetMStructure(_independentVariables_id) );
			theStructure._childStructures.AddExisting( _dependentVariable.GetMStructure(_dependentVariable_id) );
		}

		// ---

		/// <summary>Initializer (internal; only derived classes can be instantiated).</summary>
		internal ProcedureInput()
		{
			InitializeProcedureInput( null, null );
		}
		
		/// <summary>Initializer (internal; only derived classes can be instantiated).</summary>
		internal ProcedureInput( SerializationInfo info, StreamingContext sc )
		{
			InitializeProcedureInput( info, null );
		}
		
		/// <summary>Initializer (internal; only derived classes can be instantiated).</summary>
		internal ProcedureInput( MStructure theStructure )
		{
			InitializeProcedureInput( null, theStructure );
		}

		/// <summary>
		/// There are three sources: nothing (a fresh, empty input), serialized data, or an
		/// MStructure. Missing serialized names fall back to an empty or null value.
		/// </summary>
		private void InitializeProcedureInput( SerializationInfo info, MStructure theStructure )
		{
			if( ( info == null ) && ( theStructure == null ) )
			{
				_independentVariables = new IndependentVariables();
			}
			else if( info != null )
			{
				if( Utilities.NameExists(info,"_independentVariables") )
					_independentVariables = (IndependentVariables) info.GetValue( "_independentVariables", typeof(IndependentVariables) );
				else
					_independentVariables = new IndependentVariables();

				if( Utilities.NameExists(info,"_dependentVariable") )
					_dependentVariable = (Variable) info.GetValue( "_dependentVariable", typeof(Variable) );
				else
					_dependentVariable = null;
			}
			else
			{
				_independentVariables = new IndependentVariables( theStructure.ChildStructures[_independentVariables_id] );

				TypeOfVariable dependentVariableType = (TypeOfVariable) Utilities.BytesToInt32(theStructure.GetFieldBytes(DEPENDENT_VARIABLE_TYPE_ID));
				if( dependentVariableType == TypeOfVariable.NumericVariable )
					_dependentVariable = new NumericVariable( theStructure.ChildStructures[_dependentVariable_id] );
				else
					_dependentVariable = new CategoryVariable( theStructure.ChildStructures[_dependentVariable_id] );
			}

			// -1 marks the counts as not yet computed; CheckBase fills them in.
			_toProcessCount = -1;
			_casesWithMissingData = -1;
			_casesAll = -1;
			_casesWithProcedureTag = -1;
			_casesWithProcedureTagAndMissingData = -1;
		}

		// ---

		/// <summary>Get (set) user's input for independent variables.</summary>
		/// <remarks>Will always have valid value, in addition to being non-null. Setting it to null
		/// throws an exception.</remarks>
		public IndependentVariables IndependentVariables
		{
			get
			{
				return _independentVariables;
			}
			set
			{
				if( value == null )
		   			throw new Exception( "Null passed for IndependentVariables of ProcedureInput object" );
				_independentVariables = value;
			}
		}

		/// <summary>Checks that independent variables (numeric and category) all have same number of
		/// observations, and that dependent variable has same number as observations.</summary>
		internal bool CheckIfIndependentVariablesMatchDependentVariable( ref string errorReport )
		{
			int indVarLength = -1;
			// With no numeric variables the first category variable sets the length, so at least
			// one independent variable of either kind must exist.
			if( _independentVariables.NumericVariables.Count > 0 )
				indVarLength = _independentVariables.NumericVariables[0].RealLength;
			else
				indVarLength = _independentVariables.CategoryVariables[0].RealLength;

			if( indVarLength != _dependentVariable.RealLength )
			{
				errorReport = "The independent variable length does not match the dependent variable length";
				return false;
			}

			return true;
		}

		/// <summary>Common checking code for TrainingInput, TestingInput, and PredictionInput
		/// object; doesn't depend what's in the dependent variable.</summary>
		internal void CheckBase( NeuralNet netForCompatibilityCheck, ref CheckingOutput co )
		{
			if( _dependentVariable != null )
			{
				// A category-predicting net needs a category dependent variable and a numeric net
				// a numeric one. Prediction input may have no dependent variable, which skips this
				// test.
				if( Utilities.IsCategoryPredictor(netForCompatibilityCheck.Information.NetType) !=
					( _dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable ) )
				{
					co._errorReport = "Type of net does not match type of dependent variable";
					co._checks = false;
					return;
				}
			}

			// Check data for NaNs and infinities, check for duplicate variable names,
			// categories, check to be sure tags match tags in data.
			if( !_independentVariables.Check( ref co._errorReport ) )
			{
				co._checks = false;
				return;
			}

			// Check dependent variable.
			if( _dependentVariable != null )
			{
				if( !_dependentVariable.Check( ref co._errorReport ) )
				{
					co._checks = false;
					return;
				}

				// Check that independent variables have same number of observations as
				// the dependent variable.
				if( !CheckIfIndependentVariablesMatchDependentVariable( ref co._errorReport ) )
				{
					co._checks = false;
					return;
				}
			}

			// Generate missing data flags and (later in this method) to process flags, which
			// will be needed in checking.  (Missing data flags do not require any aspect of
			// the check to pass.)
			GenerateMissingDataFlags();
			// Order matters. The counts and the to-process flags both read _missingDataFlags, and
			// the count reads _toProcessFlags.
			UpdateCaseCounts(); // Require missing data flags been previously generated.

			// (Unlike missing data flags) to process flags depend on the tag variable.
			GenerateToProcessFlags(); // Require missing data flags been previously generated.
			UpdateToProcessCount(); // Require to process flags been previously generated.

			// Check to process flags.
			// Copy variables from ProcedureInput to CheckingOutput.
			co._casesAll = _casesAll;
			co._casesWithMissingData = _casesWithMissingData;
			co._casesWithProcedureTag = _casesWithProcedureTag;
			co._casesWithProcedureTagAndMissingData = _casesWithProcedureTagAndMissingData;

			// Validation fails when no row carries this procedure's tag. This covers empty data
			// and tags that never match.
			if( _casesWithProcedureTag < 1 )
			{
				co._errorReport = "There are no cases with tags corresponding to the current procedure.";
				co._checks = false;
				return;
			}

			// Check to be sure that the independent variables corresponding to cases to process
			// are numeric.
			foreach( NumericVariable carIV in _independentVariables.NumericVariables )
			{
				if( !carIV.CheckNumericData( ref co._errorReport, _toProcessFlags ) )
				{
					co._checks = false;
					return;
				}
			}

			// Check there is no name conflict between numeric and category independent variables.
			foreach( NumericVariable carIV in _independentVariables.NumericVariables )
			{
				// A name may belong to a numeric or a category variable, but not both.
				if( _independentVariables.CategoryVariables.Contains(carIV.Name) )
				{
					co._errorReport = "\"" + carIV.Name + "\" used both as a name of category variable and numeric variable";
					co._checks = false;
					return;
				}
			}

			// Check dependent variable is numeric, if it is a numeric variable (except
			// missing data flags).
			NumericVariable depVariable=null;
			if( ( _dependentVariable != null ) && ( _dependentVariable.GetVariableType() == TypeOfVariable.NumericVariable ) )
			{
				depVariable = (NumericVariable) _dependentVariable;
				if( !depVariable.CheckNumericData(ref co._errorReport, _toProcessFlags) )
				{
					co._checks = false;
					return;
				}
			}

			// All checks passed.
			co._checks = true;
			return;
		}

		internal void CheckBaseCleanup()
		{
			// The flag arrays are kept only when requested; otherwise they are dropped to free
			// memory once checking ends.
			if( !_keepArraysAfterCheck )
			{
				_missingDataFlags = null;
				_toProcessFlags = null;
			}
		}

		// ---

		/// <summary>Generate flags indicating rows in incoming data where there is missing
		/// data (missing data either in independent variable data or the dependent variable).</summary>
		internal bool[] GenerateMissingDataFlags()
		{
			// Find the length of the variables (all numeric and category independent variables,
			// and dependent variable (if not null) are the same length).
			int indVarLength = RealVariableLength;
			// A row is flagged if any variable, independent or dependent, is missing a value
			// there. RealVariableLength is -1 with no independent variables, which makes this
			// allocation throw.
			bool[] flags = new bool[indVarLength];
			
			// Numeric variables.
			foreach( NumericVariable currVar in this.IndependentVariables.NumericVariables )
			{
				for( int i=0; i<indVarLength; i++ )
				{
					// Data arrays may begin at an offset, so row i reads element RealIndexStart +
					// i.
					if( currVar.MissingDataValueAt( currVar.RealIndexStart + i ) )
						flags[i] = true;
				}
			}
			
			// Category variables.
			foreach( CategoryVariable currVar in this.IndependentVariables.CategoryVariables )
			{
				for( int i=0; i<indVarLength; i++ )
				{
					if( currVar.MissingDataValueAt( currVar.RealIndexStart + i ) )
						flags[i] = true;
				}
			}

			// Dependent variable.
			if( _dependentVariable != null )
			{
				for( int i=0; i<indVarLength; i++ )
				{
					if( _dependentVariable.MissingDataValueAt( _dependentVariable.RealIndexStart + i ) )
						flags[i] = true;
				}
			}

			// Set missing data flags.
			_missingDataFlags = flags;
			return flags;
		}

		/// <summary>Generated to process flags that correspond to the tag variable created by user.</summary>
		/// <remarks>(Missing data flags do not depend on the tag variable.)</remarks>
		internal bool[] GenerateToProcessFlags()
		{
			// If no tag variable was found, process every case without missing data.
			TagVariable tv = this.IndependentVariables.TagVariable;
			if( tv._data == null )
			{
				// This copies the missing-data array, so _missingDataFlags keeps its values
				// after the loop.
				_toProcessFlags = (bool[])_missingDataFlags.Clone();

				// Exactly the complement of the missing value flags.
				for( int i=0; i<_toProcessFlags.Length; i++ )
				{
					_toProcessFlags[i] = !_toProcessFlags[i];
				}
			}
			else
			{
				ProcedureType procedureBeingCalled = ProcedureTypeGet();
				string tagData = "";
				switch( procedureBeingCalled )
				{
					case ProcedureType.Training:   tagData = tv.TagTraining;   break;
					case ProcedureType.Testing:    tagData = tv.TagTesting;    break;
					case ProcedureType.Prediction: tagData = tv.TagPrediction; break;
				}

				int leng = RealVariableLength;
				bool[] toProcess = new bool[leng];
				for( int i=0; i<leng; i++ )
				{
					// A row is processed only if it has no missing data and its tag equals this
					// procedure's tag, ignoring case.
					toProcess[i] = ( !_missingDataFlags[i] &&
									( String.Compare(tv.Data[tv.RealIndexStart+i],tagData,true,GlobalItems.StringComparisonCulture) == 0 ) );
				}

				_toProcessFlags = toProcess;
			}

			return _toProcessFlags;
		}
		
		/// <summary>Counts number of cases to process; store this in the ToProcessCount field.</summary>
		internal int UpdateToProcessCount()
		{
			int count = 0;
			for( int i=0; i<_toProcessFlags.Length; i++ )
			{
				if( _toProcessFlags[i] )
					count++;
			}
			
			_toProcessCount = count;
			return count;
		}
 
		/// <summary>Use the missing data flags and the tag variable (if there is a tag variable)
		/// to counts the number of rows where there is missing data and where the tag variable
		/// corresponds to the current procedure.  These four figures are stored in four fields.</summary>
		/// <remarks>(Missing data flags do not depend on the tag variable.)</remarks>
		internal void UpdateCaseCounts()
		{
			int casesWMissingData = 0;
			int casesWProcTagCorresponding = 0;
			int casesWProcTagAndMissingData = 0;

			TagVariable tv = this.IndependentVariables.TagVariable;
			if( tv._data == null )
			{
				// No tag variable. Cases with procedure tag are same as all cases.
				casesWProcTagCorresponding = RealVariableLength;

				for( int i=0; i<RealVariableLength; i++ )
				{
					if( _missingDataFlags[i] )
					{
						casesWMissingData++;
						
						// Without a tag every row counts as tagged. With 10 rows and 3 missing,
						// the counts are 10 tagged and 3 tagged-with-missing.
						casesWProcTagAndMissingData++; // Without a tag variable every case
													   // counts as having the procedure tag.
					}
				}
			}
			else
			{
				ProcedureType procedureBeingCalled = ProcedureTypeGet();
				string tagData = "";
				switch( procedureBeingCalled )
				{
					case ProcedureType.Training:   tagData = tv.TagTraining;   break;
					case ProcedureType.Testing:    tagData = tv.TagTesting;    break;
					case ProcedureType.Prediction: tagData = tv.TagPrediction; break;
				}

				for( int i=0; i<RealVariableLength; i++ )
				{
					if( _missingDataFlags[i] )
					{
						casesWMissingData++;
					}
					
					// Tag counts include rows with missing data, unlike the to-process flags.
					bool tagCorresponds = ( String.Compare(tv.Data[tv.RealIndexStart+i],tagData,true,GlobalItems.StringComparisonCulture) == 0 );
					if( tagCorresponds )
					{
						casesWProcTagCorresponding++;

						if( _missingDataFlags[i] )
						{
							casesWProcTagAndMissingData++;
						}
					}
				}
			}

			_casesWithMissingData = casesWMissingData;
			_casesWithProcedureTag = casesWProcTagCorresponding;
			_casesWithProcedureTagAndMissingData = casesWProcTagAndMissingData;
			_casesAll = RealVariableLength;
		}

		// ---

		/// <summary>Get total number of observations (rows) in data.</summary>
		internal int RealVariableLength
		{
			get
			{
				// This returns -1 when there are no independent variables, so callers must not use
				// it as a length in that case.
				if( this.IndependentVariables.NumericVariables.Count > 0 )
					return this.IndependentVariables.NumericVariables[0].RealLength;
				else if( this.IndependentVariables.CategoryVariables.Count > 0 )
					return this.IndependentVariables.CategoryVariables[0].RealLength;
				else
					return -1;
			}
		}

		// ---

		/// <summary>Return deep copy of ProcedureInput object.</summary>
		internal ProcedureInput BaseCopy()
		{
			// MemberwiseClone also copies the flag-array references, so the copy shares them until
			// they are replaced.
			ProcedureInput retInput = (ProcedureInput)MemberwiseClone();

			// Make a copy of each of its member variables.
			retInput._independentVariables = _independentVariables.Copy();
			if( _dependentVariable != null )
				retInput._dependentVariable = (Variable) _dependentVariable.Copy();
			return retInput;
		}

		/// <summary>Free all data in DataInput object.</summary>
		/// <remarks>Does not free missing data flags or to process flags.</remarks>
		internal void FreeData()
		{
			_independentVariables.FreeData();
			if( _dependentVariable != null )
				_dependentVariable._data = null;
		}

		/// <summary>Pass the independent variables to the neural engine that were used in doing
		/// the numeric predictions.</summary>
		internal void PassIndependentVariablesToNeuralEngineUsedAsNumericPredictor( NeuralNetEngine nEngine,
																   TrainingInput origTrainInput )
		{
			// First pass numeric independent variables.
			for( int i=0; i<origTrainInput.IndependentVariables.NumericVariables.Count; i++ )
			{
				NumericVariable origNumVar=null;
				NumericVariable currNumVar=null;

				//  This loop sets origNumVar and currNumVar.
				origNumVar = origTrainInput.IndependentVariables.NumericVariables[i];
				// Variables are taken in training order and looked up by name, so the engine sees
				// the same input order even if the current input lists them differently.
				currNumVar = this.IndependentVariables.NumericVariables[origNumVar.Name];

				// Standardization uses the mean and deviation saved at training time, never
				// statistics from the current data.
				string currInput = nEngine.ConvertNumericVariableToSignal( i,
																		   currNumVar.Data,
																		   currNumVar.RealIndexStart,
																		   currNumVar.RealIndexStop,
																		   _toProcessFlags,
																		   _toProcessCount,
																		   origTrainInput.StandardizeNumericVariables || origNumVar.OverrideFalseStandardizationSetting,
																		   origNumVar.StandardizationMean,
																		   origNumVar.StandardizationStdDeviation );

				nEngine.ExecuteCommand( "INPUT = " + currInput );
			}

			// Then pass category independent variables.
			for( int i=0; i<origTrainInput.IndependentVariables.CategoryVariables.Count; i++ )
			{
				CategoryVariable currCatVar=null;
				string[] origCatNames=null;
				CategoryVariable origCatVar=null;

				//This loop sets origCatNames, origCatVar, and currCatVar
				origCatVar = origTrainInput.IndependentVariables.CategoryVariables[i];
				origCatNames = origCatVar.ValidCategories.GetNames();
				currCatVar = this.IndependentVariables.CategoryVariables[origCatVar.Name];

				nEngine.ConvertCategoryVariableToInputs( i,
														 currCatVar.Data,
														 origCatNames,
														 currCatVar.RealIndexStart,
														 currCatVar.RealIndexStop,
														 _toProcessFlags,
														 _toProcessCount,
														 1.0,
														 0.0,
														 GlobalItems.StringComparisonCulture );
			}
		}

		/// <summary>Pass the dependent variable to the neural engine that was used in doing
		/// the numeric predictions.</summary>
		internal void PassDependentVariableToNeuralEngineUsedAsNumericPredictor( NeuralNetEngine nEngine,
																   TrainingInput origTrainInput )
		{
			NumericVariable origNumVar = (NumericVariable) origTrainInput.DependentVariable;
			NumericVariable currNumVar = (NumericVariable)this._dependentVariable;

			string currInput = nEngine.ConvertNumericVariableToSignal( -1, /* ignored variable index */
																		currNumVar.Data,
																		currNumVar.RealIndexStart,
																		currNumVar.RealIndexStop,
																		_toProcessFlags,
																		_toProcessCount,
																		origTrainInput.StandardizeNumericVariables  || origNumVar.OverrideFalseStandardizationSetting,
																		origNumVar.StandardizationMean,
																		origNumVar.StandardizationStdDeviation );
			nEngine.ExecuteCommand( "OUTPUT = " + currInput );
		}

		/// <summary>Read a signal from the neural engine into the numeric dependent variable,
		/// undoing standardization where it was applied.</summary>
		internal void SignalToDependentNumericVariable( NeuralNetEngine nEngine, string sigName, TrainingInput origTrainingInput,
							    			NumericVariable outDependent )
		{
			NumericVariable origDependentVariable = (NumericVariable) origTrainingInput.DependentVariable;

			int sigSize = nEngine.SignalSize( sigName );
			double[] outputSig = new double[sigSize];
			nEngine.SignalOut( sigName, ref outputSig, 0 );
	
			// j indexes only the processed rows of the engine signal. With flags {T,F,T}, rows 0
			// and 2 take signal elements 0 and 1, and row 1 gets the missing value.
			double[] retData = new double[RealVariableLength];
			int j=0;
			for( int i=0; i<RealVariableLength; i++ )
			{
				if( _toProcessFlags[i] )
				{
					if( origTrainingInput.StandardizeNumericVariables || origDependentVariable.OverrideFalseStandardizationSetting )
						retData[i] = outputSig[j]*origDependentVariable.StandardizationStdDeviation + origDependentVariable.StandardizationMean;
					else
						retData[i] = outputSig[j];
				
					j++;
				}
				else
				{
					retData[i] = NumericVariable.MissingDataValue;
				}
			}

			outDependent.Data = retData;
			outDependent.DataIndexStart = 0;
			outDependent.DataIndexStop = RealVariableLength-1;
		}

		// ---

		/// <summary>Clean up class members that store data only during check method.</summary>
		internal void CleanUpInfoStoredDuringCheck()
		{
			_missingDataFlags = null;
			_toProcessFlags = null;
			_toProcessCount = -1;
			_casesWithMissingData = -1;
			_casesAll = -1;
			_casesWithProcedureTag = -1;
			_casesWithProcedureTagAndMissingData = -1;			
		}

		/// <summary>Determines whether there is any incompatibility between this object and the
		/// neural net it will be applied to (either testing or prediction).</summary>
		/// <remarks>Net has already been trained. </remarks>
		internal bool CheckCompatibilityWithNeuralNetForTestingOrPrediction( NeuralNet neuralNet, ref string errorReport )
		{
			// An untrained net has no original training input to compare with, so this throws
			// rather than returning false.
			if( neuralNet._info._timesTrained == 0 )
			{
				throw new Exception( "Cannot check compatibility with a neural net that has not been trained" );
			}

			// First check independent variables.
			if( !neuralNet._info._originalTrainingInput.IndependentVariables.NumericVariables.NamesMatch(
				this.IndependentVariables.NumericVariables) )
			{
				errorReport = "Names of numeric variables do not match those in training input";
				return false;
			}
			
			if( !neuralNet._info._originalTrainingInput.IndependentVariables.CategoryVariables.NamesMatch(
				this.IndependentVariables.CategoryVariables) )
			{
				errorReport = "Names of category variables input do not match those in training input";
				return false;
			}

			// For each category variable check whether the data matches the categories in the training input.
			foreach( CategoryVariable currCatVar in this.IndependentVariables.CategoryVariables )
			{
				// Category data is checked against the categories seen in training, only on rows
				// the to-process flags select. Those flags must already exist, as they do after
				// CheckBase.
				if( !currCatVar.CheckDataAgainstCategories( 
					neuralNet._info._originalTrainingInput.IndependentVariables.CategoryVariables[currCatVar.Name].ValidCategories,
					ref errorReport, _toProcessFlags ) )
				{
					return false;
				}
			}

			return true;
		}
		#endregion

		#region Fields

		private const int	DEPENDENT_VARIABLE_TYPE_ID			= 1;
		private const int	_independentVariables_id			= 501;
		private const int	_dependentVariable_id				= 502;

		internal const string DefaultDependentVariableName = "dependent_variable";

		internal IndependentVariables		_independentVariables;
		internal Variable					_dependentVariable;

		internal bool[]	_missingDataFlags;
		internal int	_casesWithMissingData;
		internal int	_casesAll;
		internal int	_casesWithProcedureTag;
		internal int	_casesWithProcedureTagAndMissingData;

		internal bool[]	_toProcessFlags;
		internal int	_toProcessCount;

		internal bool	_keepArraysAfterCheck;
		#endregion
	}
}
