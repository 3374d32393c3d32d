using System;
using System.Runtime.CompilerServices;		// Needed for the MethodImpl attribute
using System.Runtime.InteropServices;	// Needed for ClassInterface attribute
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets.ComInterop
{
/// <summary>
/// COM clients cannot call static members or constructors with arguments, so those are wrapped here
/// as instance methods.
/// </summary>
[ClassInterface(ClassInterfaceType.None)]
public sealed class ComGlobalItems : IComGlobalItems
{

/// <summary>
/// Runs once before the type is first used, so the engine has a session name before any COM call
/// reaches it.
/// </summary>
static ComGlobalItems()
{
NeuralNetEngine.SessionNameSet("SESSION_NAME_PLACEHOLDER");
}	// End of static constructor

// Sets the session name. Only set is available.
public static string SessionName
{set{NeuralGate.PassedPassword = value;}}

// Set the session name.
public void SessionNameSet(string name)
{SessionName = name;}

// Public constructor
public ComGlobalItems(){}

/// <summary>
/// Expose the client independed prediction method in the com-interop layor.
/// </summary>
public void GetLivePrediction
	(NeuralNet p_Net, bool p_GetProbability, string p_TheCategory, ref string[] p_NameRangeValues, 
	ref bool[] p_DataRangeConvertibleToDouble, ref double[] p_DataRangeAsDouble, ref string[] p_DataRangeAsString, 
	ref bool p_PredictionIsNumeric, ref double p_PredictionDouble, ref string p_PredictionString, ref double p_Probability)
{
	// Number of variables passed
	Int32 _Range = p_NameRangeValues.GetLength(0);				

	// Get the variables the net was trained with
	TrainingInput l_CaseData = p_Net.Information.GetCopyOfOriginalTrainingInput();					
	// The training input only sorts each passed name into category or numeric. A name that is
	// neither is skipped without error.
	CategoryVariables l_CategoryVariables = l_CaseData.IndependentVariables.CategoryVariables;
	NumericVariables l_NumericVariables = l_CaseData.IndependentVariables.NumericVariables;

	// Create the prediction input to be populated with the passed values
	PredictionInput l_PredictionInput = new PredictionInput();		
	CategoryVariables l_PredictionCategory = l_PredictionInput.IndependentVariables.CategoryVariables;
	NumericVariables l_PredictionNumeric= l_PredictionInput.IndependentVariables.NumericVariables;

	CategoryVariable l_DataCategory = null;
	NumericVariable l_DataNumber = null;
	double[] l_Number = null;
	string[] l_Category = null;
	// A string representation of the name of a column who's values you wish to predict.
	string l_FieldOfInterest = null;	
			
	// The arrays are parallel: index vars of every p_DataRange array describes
	// p_NameRangeValues[vars], so each array must be at least as long as p_NameRangeValues.
	for(int vars = 0; vars < _Range; vars++)
	{
		// Get all the category variables
		if(l_CategoryVariables.Contains(p_NameRangeValues[vars]))
		{
			// An empty category value is rejected rather than passed on as a category.
			if(p_DataRangeAsString[vars].Length == 0)
				throw new Exception("Blank string passed for category variable " + p_NameRangeValues[vars]);

			// If the variable is a defined category variable, cast it into the prediction input structure
            l_DataCategory = l_PredictionCategory.Add(p_NameRangeValues[vars]);				
			// One-element arrays, because the prediction input holds a single case.
			l_Category = new string[] {p_DataRangeAsString[vars].ToString()};
			l_DataCategory.Data = l_Category;							
		}

		// Get all the numeric variables
		if(l_NumericVariables.Contains(p_NameRangeValues[vars]))
		{
			//	If the passed value is a convertible double, as determined outside the COM interface, handle it, otherwise throw an exception
			if(p_DataRangeConvertibleToDouble[vars] == true)
			{				
				l_DataNumber = l_PredictionNumeric.Add(p_NameRangeValues[vars]);
				l_Number = new double[] {p_DataRangeAsDouble[vars]};
				l_DataNumber.Data = l_Number;

			}
			else
			{
				// The caller decides whether the value converts to a double. This side reads only
				// the flag and uses p_DataRangeAsDouble as given.
				throw new Exception("Invalid value passed for numeric variable " + p_NameRangeValues[vars]);
			}
		}

	}// End of outer for - set up complete

	// Perform prediction
	PredictionOutput prediction = p_Net.Predict(l_PredictionInput);

	// A null category result means the net predicts a numeric variable. Only the matching output
	// is assigned; the other ref argument keeps the value the client passed in.
	p_PredictionIsNumeric = (prediction.DependentCategoryVariable == null);

	if(p_PredictionIsNumeric)
	{
		// It's a numeric prediction
		p_PredictionDouble = prediction.DependentNumericVariable.Data[0];
	}	
	else
	{
        // It's a category prediction
		p_PredictionString = prediction.DependentCategoryVariable.Data[0];
	}

	// An empty p_TheCategory asks for the probability of the predicted category. Only the first
	// element of its Data is returned.
	if(p_GetProbability)
	{		
		//  If the COM client passes an empty string, use the predicted category (p_PredictionString), otherwise use the category it passed
		if(p_TheCategory.Length == 0)
		{
			// Check the dependent variable
			l_FieldOfInterest = p_PredictionString;
		}
		else
		{
			// Check what the client passed
			l_FieldOfInterest = p_TheCategory;
		}

		// Retrieve the probability - COM interface does not currently support multiple probabilties, so just assume one is passed in
		p_Probability = prediction.ProbabilitiesOfCategories[l_FieldOfInterest].Data[0];	
	}
}
	
/// <summary>
/// Deserialize from a file to a <c>NeuralNet</c> object.
/// </summary>
/// <param name="fileName">The path and file name of the file containing the serialized object</param>
/// <returns>The deserialized <c>NeuralNet</c> object</returns>
public NeuralNet LoadNeuralNet(string fileName)
{return NeuralNet.Load(fileName);}

/// <summary>
/// Deserialize from a file to a <c>NeuralNetInformation</c> object.
/// </summary>
/// <param name="fileName">The path and file name of the file containing the serialized object</param>
/// <returns>The deserialized <c>NeuralNetInformation</c> object</returns>
public NeuralNetInformation LoadNeuralNetInformation(string fileName)
{return NeuralNetInformation.Load(fileName);}

/// <summary>
/// Deserialize from a file in the original format to a <c>NeuralNet</c> object.
/// </summary>
/// <param name="fileName">The path and file name of the file containing the serialized object</param>
/// <returns>The deserialized <c>NeuralNet</c> object</returns>
public NeuralNet LoadNeuralNetOriginalFormat(string fileName)
{return NeuralNet.LoadOriginalFormat(fileName);}

/// <summary>
/// Deserialize from a file in the original format to a <c>NeuralNetInformation</c> object.
/// </summary>
/// <param name="fileName">The path and file name of the file containing the serialized object</param>
/// <returns>The deserialized <c>NeuralNetInformation</c> object</returns>
public NeuralNetInformation LoadNeuralNetInformationOriginalFormat(string fileName)
{return NeuralNetInformation.LoadOriginalFormat(fileName);}

/// <summary>
///		Check the validity of a serialization file for a <c>NeuralNet</c> object. This function is an alternative
///	to actually trying to create a <c>NeuralNet</c> using the function LoadNeuralNet.
/// </summary>
/// <param name="fileName">The path and file name of the file containing the serialized object</param>
/// <returns>A <c>CheckFileMessage</c> describing the result of the check.</returns>
public CheckFileMessage CheckFileForNeuralNet(string fileName)
{return NeuralNet.CheckFile(fileName);}

/// <summary>
/// Check the validity of a serialization file for a <c>NeuralNetInformation</c> object. This function is an alternative
///	to actually trying to deserialize a NeuralNetInformation object.
/// </summary>
/// <param name="fileName">The path and file name of the file containing the serialized object</param>
/// <returns>A <c>CheckFileMessage</c> describing the result of the check.</returns>
public CheckFileMessage CheckFileForNeuralNetInformation(string fileName)
{return NeuralNetInformation.CheckFile(fileName);}



/// <summary>
/// Exposed so that COM clients can write and recognise missing values without reaching the static
/// members.
/// </summary>
public string MissingDataValueCategory
{get{return CategoryVariable.MissingDataValue;}}

public double MissingDataValueNumeric
{get{return NumericVariable.MissingDataValue;}}

public bool IsMissingDataValueNumeric(double theValue)
{return NumericVariable.IsMissingDataValue(theValue);}

/// <summary>
/// COM activation uses only the parameterless constructor, so these factory methods stand in for
/// constructors that take arguments.
/// </summary>
public NeuralNet ConstructNeuralNet(NetType typeOfNet)
{return new NeuralNet(typeOfNet);}

public CategoryVariable ConstructCategoryVariable(string name)
{return new CategoryVariable(name);}

public NumericVariable ConstructNumericVariable(string name)
{return new NumericVariable(name);}

public VariableCategory ConstructVariableCategory(string name)
{return new VariableCategory(name);}

public TrainingInput ConstructTrainingInput(TypeOfVariable dependentVariableType)
{return new TrainingInput(dependentVariableType);}

public TestingInput ConstructTestingInput(TypeOfVariable dependentVariableType)
{return new TestingInput(dependentVariableType);}	

public void InitializeThread()
{NeuralGate.InitializeThread();}

public void FreeThread()
{NeuralGate.FreeThread();}
		
/// <summary>
/// Being static, this is not visible to COM clients. Any other testCode throws before a test runs.
/// </summary>
public static void RunInternalTests(int testCode)
{if(testCode != 3555)
throw new Exception("Cannot run internal tests");

InternalTests.FileInfoSerializtionTest();
InternalTests.ErrorChangeTrackerTest();
InternalTests.MStructureTests();}

}

}
