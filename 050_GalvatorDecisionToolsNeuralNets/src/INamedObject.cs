using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("D428C656-083F-404E-B388-DEA94CE3AC74")]
    [ComVisible(false)]
    public interface INamedObject
    {
        /// <summary>
        /// The name is read-only so the owning collection's hashtable key stays valid.
        /// </summary>
        string Name { get; } // read-only because the collection within which this object resides
        // must update its hashtable with the new key
        object Copy();
        bool IsEqual(INamedObject namedObject);
    }

}
