/*
 * Public kinds of net, each a numeric or category predictor; unlike the internal TypeOfNet, it
 * includes linear regression.
 */
namespace Galvator.DecisionTools.NeuralNets
{
    public enum NetType : int
    {
        NumericPredictorGrnn = 0,
        NumericPredictorMlfn = 1,
        CategoryPredictorPnn = 2,
        CategoryPredictorMlfn = 3,
        NumericPredictorLinearRegression = 4
    }

} // namespace Galvator.DecisionTools.NeuralNets
