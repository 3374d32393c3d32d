namespace Galvator.DecisionTools.NeuralNets
{
	/// <remarks>Could not generate GUID for this interface because COM does not accept events with arguments passed by reference.</remarks>
	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void LRegressionProgressEventHandler(object sender, LRegressionProgressEventArgs e);
}
