using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("FB887532-4166-4467-B578-0EE41D7488D1")]
    public interface IVariableCategory
    {
        // can only be changed internally not by the user
        string Name
        {
            get;
        }
        /// <summary>
        /// Read-only. It is NaN until a linear regression sets it.
        /// </summary>
        double LinearRegressionCoefficient { get; } 
    }

}
