using System;
using System.Collections.ObjectModel;
using System.Linq;
using Galvator.DT.TimeSeries;
using Galvator.DT.TimeSeries.Transformations_autodetect;
using Xunit;

namespace Galvator.DT.TimeSeries.Tests
{
    public class TimeSeriesTests
    {
        /// <summary>Normal shocks from a fixed seed.</summary>
        private static double[] Shocks(int n, int seed)
        {
            var rnd = new Random(seed);
            return Enumerable.Range(0, n).Select(_ => Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())).ToArray();
        }

        /// <summary>AR(1) around 10: y = 10 + a1·(y' - 10) + σ·z.</summary>
        private static double[] AR1Series(int n, double a1, double sigma, int seed = 1)
        {
            var z = Shocks(n, seed);
            var y = new double[n];
            double prev = 10;
            for (int t = 0; t < n; t++) prev = y[t] = 10 + a1 * (prev - 10) + sigma * z[t];
            return y;
        }

        /// <summary>Prices whose log returns follow GARCH(1,1) with ω=2e-5, a=0.1, b=0.85.</summary>
        private static double[] GarchPrices(int n, int seed = 2)
        {
            var z = Shocks(n, seed);
            var p = new double[n + 1];
            p[0] = 100;
            double h = 4e-4, r = 0;
            for (int t = 0; t < n; t++)
            {
                h = 2e-5 + 0.1 * r * r + 0.85 * h;
                r = Math.Sqrt(h) * z[t];
                p[t + 1] = p[t] * Math.Exp(0.0005 + r);
            }
            return p;
        }

        private static FitResult Fit(Model model, double[] data, Transformation transformation = null, FitDefinition.FitMethod method = FitDefinition.FitMethod.MLE)
        {
            return new FitDefinition(new FitInput(data, transformation), method, model).FitSingleModel();
        }

        // Job: fit a price series (as log returns) with each model family.
        [Theory]
        [InlineData("AR1")] [InlineData("AR2")] [InlineData("MA1")] [InlineData("MA2")] [InlineData("ARMA11")]
        [InlineData("GBM")] [InlineData("BMMR")] [InlineData("GBMJD")] [InlineData("BMMRJD")]
        [InlineData("ARCH1")] [InlineData("GARCH11")] [InlineData("EGARCH11")] [InlineData("APARCH11")]
        public void FitsEachModelFamily(string name)
        {
            var result = Fit(Model.ModelByFunctionName(name), GarchPrices(400), new Transformation(1, 0, 1, 0.0, 0.0));

            Assert.True(result.Valid);
            Assert.All(result.Series.Parameters, p => Assert.False(double.IsNaN(p.Value) || double.IsInfinity(p.Value)));
            Assert.False(double.IsNaN(result.GetStatistic(Statistic.StatisticType.AIC).Value));
        }

        // Job: a fitted series is carried forward as its worksheet function, started at the end of the data.
        [Fact]
        public void FittedSeriesGivesItsRiskFunctionFromTheLastValue()
        {
            double[] data = AR1Series(500, 0.6, 1.0);
            FitResult result = Fit(new ModelAR1(), data);

            string[] args = result.FunctionStringAtRisk(result.GetStartParametersEnd(), ";", null, System.Globalization.CultureInfo.InvariantCulture)
                .Replace("RiskAR1(", "").TrimEnd(')').Split(';');
            double[] values = args.Select(double.Parse).ToArray();
            Assert.Equal(4, values.Length);
            Assert.InRange(values[0], 9.5, 10.5);   // μ
            Assert.InRange(values[1], 0.9, 1.1);    // σ
            Assert.InRange(values[2], 0.5, 0.7);    // a1
            Assert.Equal(data.Last(), values[3], 10);   // Y0
        }

        // Job: a mean-reverting series fitted by conditional sums of squares gives back its α, μ and σ.
        [Fact]
        public void ConditionalMeanRevertingFitFindsItsParameters()
        {
            // α = 0.5 and σ = 1 sample as an AR(1) with a1 = e^(-0.5) and step variance 1 - e^(-1).
            FitResult result = Fit(new ModelBMMR(), AR1Series(1000, Math.Exp(-0.5), Math.Sqrt(1 - Math.Exp(-1))), null, FitDefinition.FitMethod.CSS);

            var p = result.Series.Parameters.ToDictionary(x => x.Name, x => x.Value);
            Assert.InRange(p["α"], 0.4, 0.6);
            Assert.InRange(p["μ"], 9.8, 10.2);
            Assert.InRange(p["σ"], 0.9, 1.1);
        }

        [Fact]
        public void KalmanResidualsAreStandardizedInnovations()
        {
            // White noise of variance 4: every innovation has variance 4, so the residuals are the unit shocks.
            double[] z = Shocks(50, 5);
            Utilities.KalmanFilter(z.Select(x => 2 * x).ToArray(), 1, new[] { 1.0 }, new double[,] { { 0 } }, new double[,] { { 4 } },
                new[] { 0.0 }, new double[,] { { 4 } }, out double sumLog, out double sumSq, out double[] residuals);

            Assert.Equal(z, residuals, new Func<double, double, bool>((a, b) => Math.Abs(a - b) < 1e-12));
            Assert.Equal(sumSq, residuals.Sum(r => r * r), 10);
        }

        // The exact autoregressive fits standardize their first residuals as the Kalman filter of the fitted model does.
        [Theory]
        [InlineData("AR1")] [InlineData("AR2")] [InlineData("BMMR")]
        public void FirstResidualsMatchTheKalmanFilterOfTheFittedModel(string name)
        {
            double[] data = AR1Series(200, 0.6, 1.0);
            FitResult result = Fit(Model.ModelByFunctionName(name), data);

            var p = result.Series.Parameters.ToDictionary(x => x.Name, x => x.Value);
            double a1 = name == "BMMR" ? Math.Exp(-p["α"]) : p["a1"], a2 = name == "AR2" ? p["a2"] : 0;
            // Stationary variance and lag-one covariance in units of the step variance.
            double g0 = (1 - a2) / ((1 + a2) * ((1 - a2) * (1 - a2) - a1 * a1)), g1 = a1 / (1 - a2) * g0;
            Utilities.KalmanFilter(data.Select(y => y - p["μ"]).ToArray(), 2, new[] { 1.0, 0 }, new double[,] { { a1, a2 }, { 1, 0 } },
                new double[,] { { 1, 0 }, { 0, 0 } }, new double[2], new double[,] { { g0, g1 }, { g1, g0 } }, out _, out _, out double[] expected);
            Assert.Equal(expected.Take(3), result.Residuals.Take(3), new Func<double, double, bool>((a, b) => Math.Abs(a - b) < 1e-9));
        }

        // Job: the transformation that makes a series stationary is detected.
        [Fact]
        public void AutoDetectsDifferencingOfARandomWalk()
        {
            double level = 100;
            double[] walk = Shocks(200, 3).Select(z => level += 0.5 + z).ToArray();

            var detector = new AutoTransformer(walk);

            Assert.Equal(AutoTransformer.StationarityStatus.OK, detector.Status);
            Assert.Equal(AutoTransformer.DetrendingMethodEnum.FirstOrderDifferencing, detector.DetrendingMethod);
        }

        [Fact]
        public void BestFitRanksByCriterionAndPutsFailedFitsLast()
        {
            // GBM refuses data that are not log returns; its statistics are NaN.
            var models = new Collection<Model> { new ModelGBM(), new ModelMA1(), new ModelAR1() };
            FitResults results = new FitDefinition(new FitInput(AR1Series(300, 0.8, 1.0)), FitDefinition.FitMethod.MLE, models).Fit();

            Assert.Equal(FitResult.FitStatus.RequiresLogReturn, results[0].Status);
            Assert.IsType<ModelAR1>(results.BestFit(Statistic.StatisticType.AIC).Series.Model);
            Assert.IsType<ModelAR1>(results.BestFit(Statistic.StatisticType.LogLikelihood).Series.Model);
            Assert.Null(new FitResults(new FitResult[0]).BestFit(Statistic.StatisticType.BIC));
        }

        [Fact]
        public void ConstantDataAreRefusedByEveryFamily()
        {
            double[] constant = Enumerable.Repeat(5.0, 50).ToArray();
            foreach (var model in new Model[] { new ModelAR1(), new ModelMA2(), new ModelGARCH11(), new ModelEGARCH11(), new ModelAPARCH11() })
            {
                FitResult result = Fit(model, constant);
                Assert.Equal(FitResult.FitStatus.ConstantSequence, result.Status);
                Assert.True(double.IsNaN(result.GetStatistic(Statistic.StatisticType.BIC).Value));
                Assert.Equal(0, result.LengthOfSynchronization);
            }
        }

        [Fact]
        public void StartParametersNeedEnoughSynchronizationData()
        {
            FitResult result = Fit(new ModelAR2(), AR1Series(30, 0.5, 1.0));

            Assert.Throws<ArgumentOutOfRangeException>(() => result.GetStartParametersEnd(-1));
            Assert.Throws<ErrorSyncDataTooShort>(() => result.GetStartParametersEnd(29));   // AR(2) needs 2 points
            Assert.Equal(28, result.GetStartParametersEnd(2).Offset);
        }

        [Fact]
        public void SquareRootInverseRefusesAValueBelowItsRange()
        {
            var sqrt = new TransformBoxCox(0.5, 1.0);
            Assert.Equal(new[] { 8.0 }, sqrt.InverseTransform(new[] { 3.0 }, null).ToArray());
            Assert.Throws<ErrorTransform>(() => sqrt.InverseTransform(new[] { 3.0, -2.0 }, null).ToArray());
        }

        [Fact]
        public void StationarityTestFlagsShiftsInMeanAndVariance()
        {
            double[] noise = Shocks(100, 4);
            Assert.Equal(AutoTransformer.StationarityStatus.OK, AutoTransformer.StationarityTest(noise));
            Assert.Equal(AutoTransformer.StationarityStatus.MeanNotStationary,
                AutoTransformer.StationarityTest(noise.Select((z, i) => i < 50 ? z : z + 5).ToArray()));
            Assert.Equal(AutoTransformer.StationarityStatus.VarianceNotStationary,
                AutoTransformer.StationarityTest(noise.Select((z, i) => i < 50 ? z : z * 6).ToArray()));
            Assert.Equal(AutoTransformer.StationarityStatus.NotEnoughData, AutoTransformer.StationarityTest(noise.Take(13).ToArray()));
        }
    }
}
