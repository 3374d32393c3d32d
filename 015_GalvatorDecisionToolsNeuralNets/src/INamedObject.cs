namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for objects which have names
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("CB1FA701-17BF-40C3-9DE6-9B77BFBE9C87")]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface INamedObject
	{
		/// <summary>
		/// Name of the variable.
		/// </summary>
		string Name
		{
			get;
		}

		/// <summary>
		/// Returns object, so the caller has to cast the copy.
		/// </summary>
		object Copy();

		/// <summary>
		/// Equality of two named objects as defined by the implementing class.
		/// </summary>
		bool IsEqual(INamedObject namedObject);
	}
}
