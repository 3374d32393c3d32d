/*
 * IDispatch event interface that COM clients sink for a net's progress: one callback for training
 * and one for linear regression, matching the two delegates hidden from COM.
 */
namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Events raised by the neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("88195C9D-BEA6-468B-A21C-63AD0B495A61")]
	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
	public interface NeuralNetEvents
	{
		void TrainingProgressEvent(object sender, TrainingProgressEventArgs e);
		void LRegressionProgressEvent(object sender, LRegressionProgressEventArgs e);
	}
}
