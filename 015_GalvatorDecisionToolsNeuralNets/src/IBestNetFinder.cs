namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for finding the best neural net within a range of node counts.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("D720D8AA-53C8-4350-9E90-4358A402C59C")]
	public interface IBestNetFinder
	{
		/// <summary>
		/// Search for best net.
		/// </summary>
		/// <param name="theInput">Data for finding the best net.</param>
		BestNetSearchOutput Search(BestNetSearchInput theInput);
	}
}
