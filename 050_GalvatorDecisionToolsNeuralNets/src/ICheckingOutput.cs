/*
 * Tells whether input data passed checking, with an error report and counts of all cases, cases
 * with missing data, and cases carrying the procedure tag.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("463C72DA-046B-46F6-90E8-473D9A879643")]
    public interface ICheckingOutput
    {
		bool Checks { get; }
		string ErrorReport { get; }	
        int CasesWithMissingData { get; }
        int CasesAll { get; }
        int CasesWithProcedureTag { get; }
        int CasesWithProcedureTagAndMissingData { get; }
    }

}
