using System.Runtime.CompilerServices;		// Needed for the MethodImpl attribute
using System.Runtime.InteropServices;	// Needed for ClassInterface attribute

namespace Galvator.DecisionTools.NeuralNets
{
/// <summary>
/// Read-only result of checking input data for clients. The fields are internal, so only this
/// assembly sets them.
/// </summary>
[ClassInterface(ClassInterfaceType.None)]
public sealed class CheckingOutput : ICheckingOutput
{

// INTERNAL DATA MEMBERS

internal bool _checks;
internal string _errorReport;
internal int _casesWithMissingData;
internal int _casesAll;
internal int _casesWithProcedureTag;
internal int _casesWithProcedureTagAndMissingData;

// The counts start at -1 until they are filled in.
internal CheckingOutput()
{_casesWithMissingData = -1;
_casesAll = -1;
_casesWithProcedureTag = -1;
_casesWithProcedureTagAndMissingData = -1;}

public bool Checks
{get{return _checks;}}

public string ErrorReport
{get{return _errorReport;}}

public int CasesWithMissingData
{get{return _casesWithMissingData;}}

public int CasesAll
{get{return _casesAll;}}

public int CasesWithProcedureTag
{get{return _casesWithProcedureTag;}}

public int CasesWithProcedureTagAndMissingData
{get{return _casesWithProcedureTagAndMissingData;}}

}
}
