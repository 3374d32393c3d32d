/*
 * Descriptive data for a net: its type, an editable name and description, the identifier of the
 * last training session, node counts for two MLFN layers, a copy of the original training input,
 * comparison and save.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("C82AA960-4DDA-47D7-BCF3-1074FC0171A4")]
    public interface INeuralNetInformation
    {
		NetType NetType { get; }
		string Name { get; set; }
		string Description { get; set; }
		string GuidOfLastTrainingSession { get;}
        int MlfnNumberOfNodesLayer1 { get; set; }
        int MlfnNumberOfNodesLayer2 { get; set; }
		TrainingInput GetCopyOfOriginalTrainingInput();
		bool IsEqual(NeuralNetInformation info);
		void Save(string fileName);
    }

}
