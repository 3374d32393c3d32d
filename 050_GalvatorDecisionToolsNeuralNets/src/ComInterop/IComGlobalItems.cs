using System;
using Galvator.DecisionTools.NeuralNets;
using System.Runtime.InteropServices;


namespace Galvator.DecisionTools.NeuralNets.ComInterop
{
    /// <summary>
    /// Factory and global helpers for COM clients, which can't call constructors with arguments.
    /// </summary>
    [Guid("698738CB-7587-4304-86BA-7711C6E75A8D")]
    public interface IComGlobalItems
    {
        // for temporary .net backward compatibility with NT DK 6 COM clients -- so don't use in new projects
        NeuralNet LoadNeuralNet(string fileName); // temporary for .net backward compatibility
        NeuralNetInformation LoadNeuralNetInformation(string fileName); // temporary for .net backward compatibility

        string MissingDataValueCategory { get; }
        /// <summary>
        /// Missing numeric data is marked by this sentinel; test for it with
        /// IsMissingDataValueNumeric.
        /// </summary>
        double MissingDataValueNumeric { get; }
        bool IsMissingDataValueNumeric(double theValue);
        NeuralNet ConstructNeuralNet(NetType typeOfNet);
        CategoryVariable ConstructCategoryVariable(string name);
        NumericVariable ConstructNumericVariable(string name);
        VariableCategory ConstructVariableCategory(string name);
        TrainingInput ConstructTrainingInput(TypeOfVariable dependentVariableType);
        TestingInput ConstructTestingInput(TypeOfVariable dependentVariableType);
        CheckFileMessage CheckFileForNeuralNet(string fileName);
        CheckFileMessage CheckFileForNeuralNetInformation(string fileName);

        // not temporary
        void SessionNameSet(string name);
        NeuralNet LoadNeuralNetOriginalFormat(string fileName);
        NeuralNetInformation LoadNeuralNetInformationOriginalFormat(string fileName);
        /// <summary>
        /// Call this before using the library on a thread, and FreeThread when done with it.
        /// </summary>
        void InitializeThread();
        void FreeThread();
        /// <summary>
        /// Predicts one case from parallel name and value arrays passed by ref. p_TheCategory and
        /// p_Probability only apply to category-trained MLFN nets.
        /// </summary>
        void GetLivePrediction(NeuralNet p_Net, bool p_GetProbability,
            string /*in*/ p_TheCategory,
            // valid if NT DK configured for Neural Nets in MLFN mode and net was originally trained for category output or probabilities
            ref string[] p_NameRangeValues,
            ref bool[] p_DataRangeConvertibleToDouble, ref double[] p_DataRangeAsDouble,
            ref string[] p_DataRangeAsString,
            ref bool p_PredictionIsNumeric, ref double p_PredictionDouble, ref string p_PredictionString,
            ref double p_Probability);
        // p_Probability valid if NT DK configured for Neural Nets in MLFN mode and net was originally trained for category output and probabilities
    }
}
