using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("A483CE9C-AEC6-4B6B-87C9-E36787F469DD")]
    public interface ICategoryVariable
    {
        // can only be changed internally not by the user
        string Name
        {
            get;
        }
        /// <summary>
        /// Start and stop indexes bound the part of the data the procedures use.
        /// </summary>
        int DataIndexStart
        {
            get;
            set;
        }
        int DataIndexStop
        {
            get;
            set;
        }
        // notice Data[] does not have "ref'ing" get and set
        // this is for call using DISPPARAMS structure only
        void COM_DataGet(ref string[] data);
        void COM_DataSet(ref string[] data);
        
        /// <summary>
        /// A copy is made both ways, so edit the returned set and then assign it back.
        /// </summary>
        VariableCategories ValidCategories { get; set; } // both set and get make copies   
    }

}
