using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets.ComInterop
{
	/// <summary>
	/// A fixed GUID keeps COM clients bound to this interface across builds.
	/// </summary>
	[Guid("1C57293E-143A-4F17-B2AD-56C6CD4A2A31")]
	public interface IComGlobalItems
	{
		/// <summary>
		/// Use CheckFileForNeuralNet first to get a status code rather than an exception.
		/// </summary>
		NeuralNets.NeuralNet LoadNeuralNet(string fileName);

		NeuralNets.NeuralNetInformation LoadNeuralNetInformation(string fileName);

		string MissingDataValueCategory
		{
			get;
		}

		double MissingDataValueNumeric
		{
			get;
		}

		/// <summary>
		/// Tests a value against the numeric missing-data marker.
		/// </summary>
		bool IsMissingDataValueNumeric(double theValue);
		/// <summary>
		/// The NetType is fixed when the net is constructed.
		/// </summary>
		NeuralNet ConstructNeuralNet(NetType typeOfNet);

		CategoryVariable ConstructCategoryVariable(string name);

		NumericVariable ConstructNumericVariable(string name);

		VariableCategory ConstructVariableCategory(string name);

		TrainingInput ConstructTrainingInput(TypeOfVariable dependentVariableType);

		TestingInput ConstructTestingInput(TypeOfVariable dependentVariableType);

		NeuralNets.CheckFileMessage CheckFileForNeuralNet(string fileName);

		NeuralNets.CheckFileMessage CheckFileForNeuralNetInformation(string fileName);

		/// <summary>
		/// Forwards to the static SessionName setter on the implementing class.
		/// </summary>
		void SessionNameSet(string name);

		/// <summary>
		/// Reads files saved in the original format, which CheckFile reports as OriginalFormat.
		/// </summary>
		NeuralNets.NeuralNet LoadNeuralNetOriginalFormat(string fileName);

		NeuralNets.NeuralNetInformation LoadNeuralNetInformationOriginalFormat(string fileName);

		/// <summary>
		/// Initializes the thread for use with <i>Decision Tools Suite Neural Nets</i>.
		/// <p />
		/// This method must be called before any other items in the
		/// <see cref="NeuralNets"/> namespace.
		/// <p />
		/// This method must be called after <see cref="GlobalItems.LibraryInitialize"/> has been called.
		/// </summary>
		void InitializeThread();

		/// <summary>
		/// Releases memory that was previously taken for this thread.
		/// This method must be called after any other method or object in
		/// the <see cref="NeuralNets"/> namespace have been finished.
		/// </summary>
		void FreeThread();

		/// <summary>
		/// All four data arrays are read in parallel by index with the names array, so they must be
		/// at least as long as it.
		/// </summary>
		void GetLivePrediction(NeuralNet p_Net, bool p_GetProbability, string p_TheCategory,
			ref string []p_NameRangeValues, ref bool []p_DataRangeConvertibleToDouble,
			ref double []p_DataRangeAsDouble, ref string []p_DataRangeAsString,
			ref bool p_PredictionIsNumeric, ref double p_PredictionDouble, ref string p_PredictionString,
			ref double p_Probability);
		/// <summary>
		/// Called before InitializeThread on any thread.
		/// </summary>
		void LibraryInitialize();

		/// <summary>
		/// Pairs with LibraryInitialize.
		/// </summary>
		void LibraryDispose();
	}
}
