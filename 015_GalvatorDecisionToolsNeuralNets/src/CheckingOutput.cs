/*
 * Reports the result of an input check: whether it passed, an error text, and four case counts.
 */
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets 
{
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class CheckingOutput : ICheckingOutput
	{
		#region Private/internal fields
		internal bool _checks;
		internal string _errorReport;
		
		internal int _casesWithMissingData;
		internal int _casesAll;
		internal int _casesWithProcedureTag;
		internal int _casesWithProcedureTagAndMissingData;
		#endregion Private/internal fields

		#region Public interface		
		
		internal CheckingOutput()
		{
			// -1 marks a count as not computed. BestNetSearchInput.CheckInternal sets the counts
			// only when the check passes, and _checks stays false otherwise.
			_casesWithMissingData = -1;
			_casesAll = -1;
			_casesWithProcedureTag = -1;
			_casesWithProcedureTagAndMissingData = -1;
		}
		
		public bool Checks 
		{
			get {return _checks;} 
		}

		public string ErrorReport 
		{
			get {return _errorReport;}
		}

		public int CasesWithMissingData
		{
			get {return _casesWithMissingData;}
		}
		
		public int CasesAll 
		{
			get {return _casesAll;}
		}
		
		public int CasesWithProcedureTag 
		{
			get {return _casesWithProcedureTag;}
		}
		
		public int CasesWithProcedureTagAndMissingData 
		{
			get {return _casesWithProcedureTagAndMissingData;}
		}
		#endregion Public interface
	}
}
