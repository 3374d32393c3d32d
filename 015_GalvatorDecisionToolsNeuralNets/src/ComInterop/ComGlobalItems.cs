/*
 * Exposes the neural-net library to COM through one object with no fields, whose instance methods
 * forward to static loaders, checkers, constructors and setup calls on library types.
 * GetLivePrediction does the real work: it turns parallel arrays of names and cell values into a
 * one-case prediction input, matched against the net's training variables, and returns the results
 * through ref parameters.
 */
using System;

namespace Galvator.DecisionTools.NeuralNets.ComInterop
{
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public sealed class ComGlobalItems : IComGlobalItems
	{
		public static string SessionName
		{
			set
			{
				NeuralGate.PassedPassword = value;
			}
		}

		/// <summary>
		/// SessionName is static and write-only, so it is absent from IComGlobalItems; COM clients
		/// set it through this instance method instead.
		/// </summary>
		public void SessionNameSet(string name)
		{
			ComGlobalItems.SessionName = name;
		}

		static ComGlobalItems()
		{
		}

		public ComGlobalItems()
		{
		}

		public void GetLivePrediction(NeuralNet p_Net, bool p_GetProbability, string p_TheCategory,
			ref string []p_NameRangeValues, ref bool []p_DataRangeConvertibleToDouble,
			ref double []p_DataRangeAsDouble, ref string []p_DataRangeAsString,
			ref bool p_PredictionIsNumeric, ref double p_PredictionDouble, ref string p_PredictionString,
			ref double p_Probability)
		{
			// The name array sets the number of cells; the flag, double and string arrays are read
			// at the same index, so each must be at least this long.
			int Length = p_NameRangeValues.GetLength(0);

			// Names are matched against a copy of the input the net was trained with, so a name
			// the net never saw is skipped without error.
			TrainingInput TrainInput = p_Net.Information.GetCopyOfOriginalTrainingInput();
			CategoryVariables TrainCategoryVars = TrainInput.IndependentVariables.CategoryVariables;
			NumericVariables TrainNumericVars = TrainInput.IndependentVariables.NumericVariables;
			
			PredictionInput PredInput = new PredictionInput();
			CategoryVariables PredCategoryVars = PredInput.IndependentVariables.CategoryVariables;
			NumericVariables PredNumericVars = PredInput.IndependentVariables.NumericVariables;

			double []NumericData = null;
			string []CategoryData = null;
			string probabilityCategory = null;

			for (int i = 0; i < Length; i++)
			{
				// A name may match a category variable, a numeric one, or neither; each match gets
				// a one-element data array, so the prediction input holds exactly one case.
				if (TrainCategoryVars.Contains(p_NameRangeValues[i]))
				{
					// Empty text throws, so a blank cell never reaches the net as a category
					// value.
					if (p_DataRangeAsString[i].Length == 0)
					{
						throw new Exception("Blank string passed for category variable " + p_NameRangeValues[i]);
					}
					CategoryVariable TempCatVariable = PredCategoryVars.Add(p_NameRangeValues[i]);
					CategoryData = new string[1];
					CategoryData[0] = p_DataRangeAsString[i];
					TempCatVariable.Data = CategoryData;
				}

				if (TrainNumericVars.Contains(p_NameRangeValues[i]))
				{
					// The caller's flag decides validity, not the double: a cell flagged false
					// throws whatever its double slot holds.
					if (p_DataRangeConvertibleToDouble[i])
					{
						NumericVariable TempNumVariable = PredNumericVars.Add(p_NameRangeValues[i]);
						NumericData = new double[1];
						NumericData[0] = p_DataRangeAsDouble[i];
						TempNumVariable.Data = NumericData;
					}
					else
					{
						throw new Exception("Invalid value passed for numeric variable " + p_NameRangeValues[i]);
					}
				}
			}

			PredictionOutput PredOut = p_Net.Predict(PredInput, (string)null);

			// A null category dependent means the net predicts a number, and only one of the two
			// ref results is written.
			p_PredictionIsNumeric = PredOut.DependentCategoryVariable == null;
			if (p_PredictionIsNumeric)
			{
				p_PredictionDouble = PredOut.DependentNumericVariable.Data[0];
			}
			else
			{
				p_PredictionString = PredOut.DependentCategoryVariable.Data[0];
			}

			if (p_GetProbability)
			{
				// An empty category asks for the probability of the category just predicted, e.g.
				// prediction "Red" with category "" reads
				// ProbabilitiesOfCategories["Red"].Data[0].
				if (p_TheCategory.Length == 0)
				{
					probabilityCategory = p_PredictionString;
				}
				else
				{
					probabilityCategory = p_TheCategory;
				}
				p_Probability = PredOut.ProbabilitiesOfCategories[probabilityCategory].Data[0];
			}
		}

		public NeuralNet LoadNeuralNet(string fileName)
		{
			return NeuralNet.Load(fileName);
		}

		public NeuralNetInformation LoadNeuralNetInformation(string fileName)
		{
			return NeuralNetInformation.Load(fileName);
		}

		public NeuralNet LoadNeuralNetOriginalFormat(string fileName)
		{
			return NeuralNet.LoadOriginalFormat(fileName);
		}

		public NeuralNetInformation LoadNeuralNetInformationOriginalFormat(string fileName)
		{
			return NeuralNetInformation.LoadOriginalFormat(fileName);
		}

		public CheckFileMessage CheckFileForNeuralNet(string fileName)
		{
			return NeuralNet.CheckFile(fileName);
		}

		public CheckFileMessage CheckFileForNeuralNetInformation(string fileName)
		{
			return NeuralNetInformation.CheckFile(fileName);
		}

		public string MissingDataValueCategory
		{
			get
			{
				return CategoryVariable.MissingDataValue;
			}
		}

		public double MissingDataValueNumeric
		{
			get
			{
				return NumericVariable.MissingDataValue;
			}
		}

		public bool IsMissingDataValueNumeric(double theValue)
		{
			return NumericVariable.IsMissingDataValue (theValue);
		}

		public NeuralNet ConstructNeuralNet(NetType typeOfNet)
		{
			return new NeuralNet(typeOfNet);
		}

		public CategoryVariable ConstructCategoryVariable(string name)
		{
			return new CategoryVariable(name);
		}

		public NumericVariable ConstructNumericVariable(string name)
		{
			return new NumericVariable(name);
		}

		public VariableCategory ConstructVariableCategory(string name)
		{
			return new VariableCategory(name);
		}

		public TrainingInput ConstructTrainingInput(TypeOfVariable dependentVariableType)
		{
			return new TrainingInput (dependentVariableType);
		}

		public TestingInput ConstructTestingInput(TypeOfVariable dependentVariableType)
		{
			return new TestingInput (dependentVariableType);
		}

		public void InitializeThread()
		{
			NeuralGate.InitializeThread();
		}

		public void FreeThread()
		{
			NeuralGate.FreeThread();
		}

		/// <summary>
		/// Static, so it is not part of IComGlobalItems; any test code but the one accepted value
		/// throws before the three tests run in order.
		/// </summary>
		public static void RunInternalTests(int testCode)
		{
			if (testCode != 3555)
			{
				throw new Exception("Cannot run internal tests");
			}
			Types.InternalTests.FileInfoSerializtionTest();
			Types.InternalTests.ErrorChangeTrackerTest();
			Types.InternalTests.MStructureTests();
		}

		public void LibraryInitialize()
		{
			GlobalItems.LibraryInitialize(false);
		}

		public void LibraryDispose()
		{
			GlobalItems.LibraryDispose();
		}
	}
}
