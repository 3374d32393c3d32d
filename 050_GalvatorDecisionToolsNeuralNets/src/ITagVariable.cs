using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("C39BEA39-A432-4A63-A20F-8E39E0BEF6B3")]
    public interface ITagVariable
    {
        /// <summary>
        /// Change it only through Rename.
        /// </summary>
        string Name { get; }
        int DataIndexStart { get; set; }
        int DataIndexStop { get; set; }
        // notice Data[] does not have "ref'ing" get and set
        // this is for call using DISPPARAMS structure only
        void COM_DataGet(ref string[] data);
        void COM_DataSet(ref string[] data);
        void Rename(string newName);
        string TagTraining { get; set;}
        string TagTesting { get; set;}
        string TagPrediction { get; set;}
        /// <summary>
        /// Tags caseCount cases with a percentTestingCases share marked as testing. For example 100
        /// cases at 20 gives about 20 testing tags.
        /// </summary>
        void MakeRandomTrainingAndTestingTags(int caseCount, double percentTestingCases);
    }

}
