/*
 * Exercises the neural-net library's training, testing, prediction, best-net search, impact
 * analysis and file round trips on one seeded synthetic data set built by MakeInput. Tests build
 * fresh input, train through TrainInternal (mostly via TrainedMlfn), then test, predict or save
 * the net inside a using block that disposes it. TestSet and NewRows reuse the variable names x1,
 * x2 and c, so new rows carry the names the net was trained on. The final tests check the rules
 * behind these jobs: refused public entries, node-count and training-state errors, and the trial
 * limit.
 */
using System;
using System.Linq;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using Galvator.DecisionTools.NeuralNets;
using Xunit;

namespace NeuralNets.Tests
{
    /// <summary>
    /// The library's jobs on a small data set. The public entries refuse (no licence; the gate's
    /// password is a placeholder), so the jobs run through the internal methods behind that check.
    /// </summary>
    public class NeuralNetsTests
    {
        /// <summary>
        /// With every 4th row tagged "test", 60 rows give 15 test rows (i = 0, 4, …, 56) and 45
        /// training rows.
        /// </summary>
        const int Rows = 60;

        // y = 2*x1 - x2 + 3*(c == "B"); class "hi" when x1 + x2 > 1; every 4th row is tagged "test".
        static TrainingInput MakeInput(bool category)
        {
            // A fixed seed makes every call return the same data, so the error bounds asserted
            // below are reproducible.
            var rnd = new Random(7);
            double[] x1 = new double[Rows], x2 = new double[Rows], y = new double[Rows];
            string[] c = new string[Rows], cls = new string[Rows], tags = new string[Rows];
            for (int i = 0; i < Rows; i++)
            {
                x1[i] = rnd.NextDouble(); x2[i] = rnd.NextDouble(); c[i] = i % 3 == 0 ? "B" : "A";
                // Rows with i divisible by 3 get "B" and so a +3 shift, e.g. x1 = 0.5, x2 = 0.2, c
                // = "B" gives 1 - 0.2 + 3 = 3.8.
                y[i] = 2 * x1[i] - x2[i] + (c[i] == "B" ? 3 : 0);
                cls[i] = x1[i] + x2[i] > 1 ? "hi" : "lo";
                tags[i] = i % 4 == 0 ? "test" : "train";
            }
            var input = new TrainingInput(category ? TypeOfVariable.CategoryVariable : TypeOfVariable.NumericVariable);
            input.IndependentVariables.NumericVariables.Add("x1").Data = x1;
            input.IndependentVariables.NumericVariables.Add("x2").Data = x2;
            // A category run predicts the hi/lo class from x1 and x2 alone; a numeric run also
            // adds c as an input and predicts y.
            if (category) Categories(input.DependentCategoryVariable, cls, "hi", "lo");
            else
            {
                Categories(input.IndependentVariables.CategoryVariables.Add("c"), c, "A", "B");
                input.DependentNumericVariable.Data = y;
            }
            // The tags split the rows, and TestInternal later scores only the "test" rows.
            input.IndependentVariables.TagVariable.Data = tags;
            input.TrainingDialogShow = false;
            // Stopping after 300 trials bounds training time.
            input.StoppingConditions.StopAfterTrials = true;
            input.StoppingConditions.StopAfterTrialsNumber = 300;
            return input;
        }

        /// <summary>
        /// Sets the data and registers each allowed category name on the variable.
        /// </summary>
        static void Categories(CategoryVariable v, string[] data, params string[] names)
        {
            v.Data = data;
            foreach (string n in names) v.ValidCategories.Add(n);
        }

        static TestingInput TestSet(TrainingInput input)
        {
            // Picks category testing when the training input carries a dependent category
            // variable, and numeric testing otherwise.
            var test = new TestingInput(input.DependentCategoryVariable == null ? TypeOfVariable.NumericVariable : TypeOfVariable.CategoryVariable);
            test.IndependentVariables = input.IndependentVariables;
            test.DependentVariable = input.DependentVariable;
            return test;
        }

        /// <summary>
        /// Only the MLFN types are given a hidden-layer size here; without it TrainInternal refuses
        /// an MLFN (see TrainingRulesRefuseBadUse), while PNN and GRNN take none.
        /// </summary>
        static NeuralNet TrainedMlfn(TrainingInput input, NetType type = NetType.NumericPredictorMlfn)
        {
            var net = new NeuralNet(type);
            if (type == NetType.NumericPredictorMlfn || type == NetType.CategoryPredictorMlfn)
                net.Information.MlfnNumberOfNodesLayer1 = 3;
            // Fails the calling test at once if training reports it stopped too early.
            Assert.False(net.TrainInternal(input).TrainingStoppedTooEarly);
            return net;
        }

        /// <summary>
        /// Builds prediction rows with the same variable names and categories that MakeInput trains
        /// on.
        /// </summary>
        static PredictionInput NewRows(double[] x1, double[] x2, string[] c)
        {
            var p = new PredictionInput();
            p.IndependentVariables.NumericVariables.Add("x1").Data = x1;
            p.IndependentVariables.NumericVariables.Add("x2").Data = x2;
            Categories(p.IndependentVariables.CategoryVariables.Add("c"), c, "A", "B");
            return p;
        }

        [Theory]
        [InlineData(NetType.NumericPredictorMlfn, 0.3)]
        [InlineData(NetType.NumericPredictorGrnn, 0.7)] // a kernel net on 45 rows; y spreads about 1.8
        public void TrainsAndTestsNumericPredictor(NetType type, double maxRms)
        {
            var input = MakeInput(false);
            using (var net = TrainedMlfn(input, type))
            {
                var tested = net.TestInternal(TestSet(input));
                Assert.True(tested.RootMeanSquareError < maxRms, "RMS " + tested.RootMeanSquareError);
            }
        }

        [Theory]
        [InlineData(NetType.CategoryPredictorPnn)]
        [InlineData(NetType.CategoryPredictorMlfn)]
        public void TrainsAndTestsCategoryClassifier(NetType type)
        {
            var input = MakeInput(true);
            using (var net = TrainedMlfn(input, type))
            {
                var tested = net.TestInternal(TestSet(input));
                var m = tested.ClassificationMatrix;
                // The matrix counts only the tested rows, so hi plus lo members must equal 60 / 4
                // = 15.
                Assert.Equal(Rows / 4, m.GetCountOfCategoryMembers("hi") + m.GetCountOfCategoryMembers("lo")); // the "test" rows
                Assert.True(tested.IncorrectCategoryPredictionsAsPercent < 15, tested.IncorrectCategoryPredictionsAsPercent + "%");
            }
        }

        [Fact]
        public void PredictsNewRows()
        {
            using (var net = TrainedMlfn(MakeInput(false)))
            {
                // Expected values follow the formula: 2*0.2 - 0.5 = -0.1 for row A, and 2*0.8 -
                // 0.1 + 3 = 4.5 for row B; each must fall within ±0.4.
                var output = net.PredictInternal(NewRows(new[] { 0.2, 0.8 }, new[] { 0.5, 0.1 }, new[] { "A", "B" }));
                double[] y = output.DependentNumericVariable.Data;
                Assert.InRange(y[0], -0.1 - 0.4, -0.1 + 0.4);
                Assert.InRange(y[1], 4.5 - 0.4, 4.5 + 0.4);
            }
        }

        [Fact]
        public void BestNetSearchPicksAmongNetTypes()
        {
            var input = MakeInput(false);
            // The one-hour limit caps the search, and SearchStoppedTooEarly must still come back
            // false.
            input.StoppingConditions.StopAfterHours = true;
            input.StoppingConditions.StopAfterHoursNumber = 1;
            // The search may try PNN/GRNN and MLFNs with 2 or 3 hidden nodes; for a numeric
            // dependent the candidates are GRNN or MLFN, as checked below.
            var search = new BestNetSearchInput { TrainingInput = input, TrainPnnOrGrnn = true, MlfnMinNodeCount = 2, MlfnMaxNodeCount = 3 };
            var output = new BestNetFinder().Search_Internal(search, null);
            Assert.False(output.SearchStoppedTooEarly);
            Assert.Contains(output.BestNet.Information.NetType, new[] { NetType.NumericPredictorGrnn, NetType.NumericPredictorMlfn });
            Assert.True(output.BestNetTestingOutput.RootMeanSquareError < 0.5);
        }

        [Fact]
        public void ImpactAnalysisRanksInputs()
        {
            var input = MakeInput(false);
            using (var net = TrainedMlfn(input))
            {
                var iv = input.IndependentVariables;
                // The analysis runs on the same 60 rows the net was trained on.
                var data = NewRows(iv.NumericVariables["x1"].Data, iv.NumericVariables["x2"].Data, iv.CategoryVariables["c"].Data);
                var impact = new ImpactAnalyzer().Analyze_Internal(new ImpactAnalysisInput { Net = net, DataForAnalysis = data }, null);
                // With inputs in [0, 1), c moves y by 3, x1 by up to 2 and x2 by up to 1, which
                // gives the asserted order c > x1 > x2.
                Assert.True(impact.GetCategoryVariableImpact("c") > impact.GetNumericVariableImpact("x1"));
                Assert.True(impact.GetNumericVariableImpact("x1") > impact.GetNumericVariableImpact("x2"));
            }
        }

        [Fact]
        public void SavesAndLoadsNetFile()
        {
            // A GUID in the name keeps parallel runs from sharing a file, and finally removes it
            // even when an assertion fails.
            string file = Path.Combine(Path.GetTempPath(), "nn-" + Guid.NewGuid().ToString("N") + ".net");
            var rows = NewRows(new[] { 0.3 }, new[] { 0.6 }, new[] { "B" });
            try
            {
                double before;
                using (var net = TrainedMlfn(MakeInput(false)))
                {
                    before = net.PredictInternal(rows).DependentNumericVariable.Data[0];
                    net.Save(file);
                }
                // The loaded net must reproduce the saved net's prediction to 10 decimal places.
                using (var loaded = NeuralNet.Load(file))
                    Assert.Equal(before, loaded.PredictInternal(rows).DependentNumericVariable.Data[0], 10);
            }
            finally { File.Delete(file); }
        }

        // A file in the original format reads back what the program wrote; a file naming any other type is refused.
        [Fact]
        public void OriginalFormatFileLoadsOnlyTheTypesTheProgramWrites()
        {
            string file = Path.Combine(Path.GetTempPath(), "nn-" + Guid.NewGuid().ToString("N") + ".xlnet");
            var rows = NewRows(new[] { 0.3 }, new[] { 0.6 }, new[] { "B" });
            try
            {
                using (var net = TrainedMlfn(MakeInput(false)))
                {
                    // Saves the net together with its information, then reads it back with
                    // LoadOriginalFormat and compares predictions on the same row.
                    Utilities.SaveNeuralNetOrInformationOriginalFormat(file, net, net.Information);
                    using (var loaded = NeuralNet.LoadOriginalFormat(file))
                        Assert.Equal(net.PredictInternal(rows).DependentNumericVariable.Data[0], loaded.PredictInternal(rows).DependentNumericVariable.Data[0], 10);
                }
                // Overwrites the file with the expected identifier followed by a serialized
                // StringBuilder, so only the type check can reject it.
                using (var stream = File.Create(file))
                {
                    new BinaryWriter(stream).Write(Utilities.NEURAL_NET_INFO_FILE_IDENTIFIER);
                    new BinaryFormatter().Serialize(stream, new System.Text.StringBuilder("not a net"));
                }
                // Loading must fail with a SerializationException rather than return the
                // StringBuilder.
                Assert.Throws<SerializationException>(() => NeuralNetInformation.LoadOriginalFormat(file));
            }
            finally { File.Delete(file); }
        }

        /// <summary>
        /// Serializes with an optional surrogate selector but deserializes without one, so the
        /// type's own deserialization reads whatever the surrogate wrote.
        /// </summary>
        static T RoundTrip<T>(T value, SurrogateSelector selector = null)
        {
            using (var stream = new MemoryStream())
            {
                new BinaryFormatter { SurrogateSelector = selector }.Serialize(stream, value);
                stream.Position = 0;
                return (T)new BinaryFormatter().Deserialize(stream);
            }
        }

        [Fact]
        public void SerializedNetInformationKeepsRegressionCoefficients()
        {
            using (var net = TrainedMlfn(MakeInput(false)))
            {
                var trained = net.Information.GetCopyOfOriginalTrainingInput().IndependentVariables;
                var restored = RoundTrip(net.Information).GetCopyOfOriginalTrainingInput().IndependentVariables;
                Assert.Equal(trained.NumericVariables["x1"].LinearRegressionCoefficient, restored.NumericVariables["x1"].LinearRegressionCoefficient);
                // x1's coefficient must survive exactly, while the last category, B, carries NaN
                // instead of a coefficient.
                Assert.True(double.IsNaN(restored.CategoryVariables["c"].ValidCategories["B"].LinearRegressionCoefficient)); // the last category gets none
                Assert.True(restored.IsEqual(trained));
            }
        }

        // A list written by an older version holds only its hashtable of items.
        sealed class HashtableOnlySurrogate : ISerializationSurrogate
        {
            /// <summary>
            /// Writes the version info first, then only the hashtable, leaving out every other
            /// field the list serializes.
            /// </summary>
            public void GetObjectData(object obj, SerializationInfo info, StreamingContext context)
            {
                Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
                info.AddValue("_hashtable", ((NamedObjectList)obj)._hashtable);
            }
            /// <summary>
            /// Only used for writing; RoundTrip deserializes without the selector, so this is never
            /// called.
            /// </summary>
            public object SetObjectData(object obj, SerializationInfo info, StreamingContext context, ISurrogateSelector selector) { throw new NotSupportedException(); }
        }

        [Fact]
        public void ListWithoutOrderedItemsLoadsItsItems()
        {
            var list = MakeInput(false).IndependentVariables.NumericVariables;
            var selector = new SurrogateSelector();
            // The surrogate replaces NumericVariables' own serialization for every streaming
            // context.
            selector.AddSurrogate(typeof(NumericVariables), new StreamingContext(StreamingContextStates.All), new HashtableOnlySurrogate());
            var restored = RoundTrip(list, selector);
            // The restored names are sorted before comparing because items read from a hashtable
            // come back in no set order.
            Assert.Equal(new[] { "x1", "x2" }, restored.GetNames().OrderBy(n => n));
            // Finds x2 by its position in the restored list rather than assuming it is second.
            Assert.Equal(list["x2"].Data, restored[Array.IndexOf(restored.GetNames(), "x2")].Data);
        }

        [Fact]
        public void UserStandardizationSurvivesTraining()
        {
            var input = MakeInput(false);
            // Only these two standardization values are set by the user; the rest are left for
            // training to fill.
            input.IndependentVariables.NumericVariables["x1"].StandardizationMean = 0.25;
            input.IndependentVariables.NumericVariables["x2"].StandardizationStdDeviation = 2;
            // Five trials are enough because the test checks kept settings, not fit.
            input.StoppingConditions.StopAfterTrialsNumber = 5;
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
            {
                net.Information.MlfnNumberOfNodesLayer1 = 3;
                net.TrainInternal(input);
                var trained = net.Information.GetCopyOfOriginalTrainingInput().IndependentVariables.NumericVariables;
                Assert.Equal(0.25, trained["x1"].StandardizationMean);
                Assert.Equal(2.0, trained["x2"].StandardizationStdDeviation);
                // x1's standard deviation was not set by the user, and training must fill it in
                // while keeping the mean it was given.
                Assert.False(double.IsNaN(trained["x1"].StandardizationStdDeviation));
            }
        }

        [Fact]
        public void UntrainedNetInformationSavesAndLoads()
        {
            string file = Path.Combine(Path.GetTempPath(), "nn-" + Guid.NewGuid().ToString("N") + ".nni");
            try
            {
                // An information object that was never trained must still save, load and compare
                // equal.
                var info = new NeuralNetInformation(NetType.NumericPredictorMlfn) { Name = "untrained" };
                info.Save(file);
                var loaded = NeuralNetInformation.Load(file);
                Assert.Equal("untrained", loaded.Name);
                Assert.True(info.IsEqual(loaded));
            }
            finally { File.Delete(file); }
        }

        [Fact]
        public void TrainsMlfnWithOneNode()
        {
            var input = MakeInput(false);
            input.StoppingConditions.StopAfterTrialsNumber = 5;
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
            {
                net.Information.MlfnNumberOfNodesLayer1 = 1;
                // Even a single hidden node trains and runs exactly the 5 trials the stopping
                // condition allows.
                Assert.Equal(5, net.TrainInternal(input).TrialCount);
            }
        }

        // ---- the rules the jobs rest on ----

        [Fact]
        public void PublicEntriesReportMissingPermission()
        {
            var input = MakeInput(false);
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
            {
                // Only Train's message is checked; Test, Search and Analyze need only throw.
                Assert.Contains("Permission to use neural net library missing", Assert.Throws<Exception>(() => net.Train(input)).Message);
                Assert.Throws<Exception>(() => net.Test(TestSet(input)));
                Assert.Throws<Exception>(() => new BestNetFinder().Search(new BestNetSearchInput { TrainingInput = input }));
                Assert.Throws<Exception>(() => new ImpactAnalyzer().Analyze(new ImpactAnalysisInput { Net = net }));
            }
        }

        [Fact]
        public void FailedCustomRuntimeStartLeavesGateShut()
        {
            // The engine loads by its name; the start then fails for want of the installed runtime.
            Assert.Throws<PalNeuralExceptionPCRNotInstalled>(() => NeuralNetCustomRuntime.PCRLibraryInitialize());
            // After the failed start, the public Train entry still refuses.
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
                Assert.Throws<Exception>(() => net.Train(MakeInput(false)));
            int inUse;
            // The licence checkout fails with the library's own exception instead of giving out a
            // count in use.
            Assert.Throws<PalNeuralExceptionInRskLibDLL>(() => NeuralNetCustomRuntime.LicenseCheckOut("session-1", out inUse));
        }

        [Fact]
        public void TrainingRulesRefuseBadUse()
        {
            var input = MakeInput(false);
            // No hidden-layer size is set on this net, so training is refused.
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
                Assert.Contains("number of nodes", Assert.Throws<Exception>(() => net.TrainInternal(input)).Message);
            // Predicting before any training is refused.
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
                Assert.Contains("hasn't been trained", Assert.Throws<Exception>(() => net.PredictInternal(NewRows(new[] { 0.1 }, new[] { 0.1 }, new[] { "A" }))).Message);
            // A second TrainInternal call on an already trained net is refused.
            using (var net = TrainedMlfn(input))
                Assert.Contains("already been trained", Assert.Throws<Exception>(() => net.TrainInternal(input)).Message);
        }

        [Fact]
        public void TrialLimitStopsTraining()
        {
            var input = MakeInput(false);
            input.StoppingConditions.StopAfterTrialsNumber = 5;
            using (var net = new NeuralNet(NetType.NumericPredictorMlfn))
            {
                net.Information.MlfnNumberOfNodesLayer1 = 3;
                // With 3 nodes, the trial limit again ends training after exactly 5 trials.
                Assert.Equal(5, net.TrainInternal(input).TrialCount);
            }
        }
    }
}
