/*
 * Internal mirror of the public NetType; each member takes its value from it, so casts between
 * them keep the net kind.
 */
namespace Galvator.DecisionTools.NeuralNets.Types
{
	internal enum TypeOfNet
	{
		NumericPredictorGrnn = NeuralNets.NetType.NumericPredictorGrnn,
		NumericPredictorMlfn = NeuralNets.NetType.NumericPredictorMlfn,
		CategoryPredictorPnn = NeuralNets.NetType.CategoryPredictorPnn,
		CategoryPredictorMlfn = NeuralNets.NetType.CategoryPredictorMlfn,
	};
}
