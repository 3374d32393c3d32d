using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
	// COM interface
	[Guid("A6513A9A-93A7-4C00-A519-E43969049F94")]
	public interface IIndependentVariables
	{
        /// <summary>
        /// Both get and set copy, so assign back any edited collection.
        /// </summary>
        NumericVariables NumericVariables { get; set; } // both set and get make copies
        CategoryVariables CategoryVariables { get; set; } // both set and get make copies
        TagVariable TagVariable { get; set; } // both set and get make copies
        IndependentVariables Copy();
	}

}
