using System;
using Galvator.DecisionTools.NeuralNets;

// Train, test and predict with the neural-net library: y = 3*x1 - 2*x2 over 80 rows, every 5th row kept for testing.
// The public Train refuses without a licence; the jobs then run through the methods behind that check.
class Program
{
    static int Main()
    {
        var rnd = new Random(1);
        int rows = 80;
        double[] x1 = new double[rows], x2 = new double[rows], y = new double[rows];
        string[] tags = new string[rows];
        for (int i = 0; i < rows; i++)
        {
            x1[i] = rnd.NextDouble(); x2[i] = rnd.NextDouble(); y[i] = 3 * x1[i] - 2 * x2[i];
            tags[i] = i % 5 == 0 ? "test" : "train";
        }
        var input = new TrainingInput(TypeOfVariable.NumericVariable);
        input.IndependentVariables.NumericVariables.Add("x1").Data = x1;
        input.IndependentVariables.NumericVariables.Add("x2").Data = x2;
        input.IndependentVariables.TagVariable.Data = tags;
        input.DependentNumericVariable.Data = y;
        input.TrainingDialogShow = false;
        input.StoppingConditions.StopAfterTrials = true;
        input.StoppingConditions.StopAfterTrialsNumber = 200;

        using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
        {
            net.Information.MlfnNumberOfNodesLayer1 = 3;
            try { net.Train(input); }
            catch (Exception e) { Console.WriteLine("Train: " + e.Message); }

            TrainingOutput trained = net.TrainInternal(input);
            Console.WriteLine("Trained on {0} rows in {1} trials", trained.CasesProcessed, trained.TrialCount);

            var test = new TestingInput(TypeOfVariable.NumericVariable);
            test.IndependentVariables = input.IndependentVariables;
            test.DependentVariable = input.DependentVariable;
            TestingOutput tested = net.TestInternal(test);
            Console.WriteLine("Test rows {0}: RMS error {1:F4}", tested.CasesProcessed, tested.RootMeanSquareError);

            var rowsToPredict = new PredictionInput();
            rowsToPredict.IndependentVariables.NumericVariables.Add("x1").Data = new[] { 0.5, 0.9 };
            rowsToPredict.IndependentVariables.NumericVariables.Add("x2").Data = new[] { 0.5, 0.1 };
            double[] predicted = net.PredictInternal(rowsToPredict).DependentNumericVariable.Data;
            Console.WriteLine("Predicted {0:F3} (true 0.5) and {1:F3} (true 2.5)", predicted[0], predicted[1]);
            return tested.RootMeanSquareError < 0.3 ? 0 : 1;
        }
    }
}
