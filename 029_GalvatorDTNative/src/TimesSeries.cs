/*
 * Wraps native time-series generators. Each GenerateData method serializes a DataTransformations
 * to bytes, passes it with the model parameters to a matching RSKLIB_Funcs call, and decodes the
 * returned byte array into GeneratedData. Decoding shares one offset, passed by ref from
 * GeneratedData into each Statistics and then into each Statistic, and every reader advances it by
 * exactly what it consumed. The order of reads in these constructors therefore defines the byte
 * layout they expect, and moving any read would shift every field after it.
 */
using System.Collections.Generic;

namespace Galvator.DT.Native
{
    /// <summary>
    /// For native exposure of the time series functions available in RSKLIB
    /// </summary>
    public class TimesSeries
    {
        #region "Generate Data"
        /// <summary>
        /// Static entry points that differ only in the model parameters they forward. Each one
        /// starts decoding at offset 0, so the returned buffer must begin with the GeneratedData
        /// layout.
        /// </summary>
        public class GenerateData
        {
            #region "special results structures"

            /// <summary>
            /// Result of one generation call. Either field stays null when its presence flag in the
            /// buffer is false.
            /// </summary>
            public class GeneratedData
            {
                public readonly double[,] Paths;
                public readonly Statistics[] Statistics;

                internal GeneratedData(byte[] serializedResults, ref int offset)
                {
                    // One-byte flag. When set, two int dimensions and row-major doubles follow.
                    // When clear, nothing more is read here and Paths stays null.
                    if (Serializer.deserialize_bool(serializedResults, ref offset))
                    {
                        Paths = Serializer.deserialize_double_array_2D(serializedResults, ref offset);
                    }
                    // A second flag guards the statistics block: an int count, then that many
                    // Statistics records read back to back. A count of 0 gives an empty array,
                    // unlike the null left when the flag is clear. Whether the block is present
                    // depends on this flag in the returned bytes; calculateStats is not checked
                    // here.
                    if (Serializer.deserialize_bool(serializedResults, ref offset))
                    {
                        var count = Serializer.deserialize_int(serializedResults, ref offset);
                        Statistics = new Statistics[count];
                        for (int ii = 0; ii < count; ii++)
                        {
                            Statistics[ii] = new Statistics(serializedResults, ref offset);
                        }
                    }
                }
            }
            #endregion

            /// <summary>
            /// Serializes dataTransformations before the call, so a null argument throws before
            /// anything is generated. xValues and pValues are passed to the native call as they
            /// are, without serialization.
            /// </summary>
            public static GeneratedData GBM(double mu, double sigma, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateGBMDataNet(mu, sigma, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);

            }

            /// <summary>
            /// Same flow as GBM, with alpha and r0 also forwarded to the native call.
            /// </summary>
            public static GeneratedData BMMR(double mu, double sigma, double alpha, double r0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateBMMRDataNet(mu, sigma, alpha, r0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            /// <summary>
            /// Same flow, also forwarding lambda, jumpMu and jumpSigma.
            /// </summary>
            public static GeneratedData GBMJD(double mu, double sigma, double lambda, double jumpMu, double jumpSigma, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateGBMJDDataNet(mu, sigma, lambda, jumpMu, jumpSigma, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            public static GeneratedData BMMRJD(double mu, double sigma, double alpha, double lambda, double jumpMu, double jumpSigma, double r0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateBMMRJDDataNet(mu, sigma, alpha, lambda, jumpMu, jumpSigma, r0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            public static GeneratedData AR1(double mu, double sigma, double a1, double r0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateAR1DataNet(mu, sigma, a1, r0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            /// <summary>
            /// Same flow. a1, a2, r0 and rNeg1 are passed in this order, which must match the
            /// native function's parameter order.
            /// </summary>
            public static GeneratedData AR2(double mu, double sigma, double a1, double a2, double r0, double rNeg1, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateAR2DataNet(mu, sigma, a1, a2, r0, rNeg1, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            public static GeneratedData MA1(double mu, double sigma, double b1, double e0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateMA1DataNet(mu, sigma, b1, e0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            /// <summary>
            /// Same flow. b1, b2, e0 and eNeg1 are forwarded in the order of the native signature.
            /// </summary>
            public static GeneratedData MA2(double mu, double sigma, double b1, double b2, double e0, double eNeg1, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateMA2DataNet(mu, sigma, b1, b2, e0, eNeg1, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            public static GeneratedData ARMA11(double mu, double sigma, double a1, double b1, double r0, double e0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateARMA11DataNet(mu, sigma, a1, b1, r0, e0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            public static GeneratedData ARCH1(double mu, double omega, double a, double r0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateARCH1DataNet(mu, omega, a, r0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            /// <summary>
            /// Same flow, forwarding omega, a, b, r0 and sigma0 ahead of the shared parameters.
            /// </summary>
            public static GeneratedData GARCH11(double mu, double omega, double a, double b, double r0, double sigma0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateGARCH11DataNet(mu, omega, a, b, r0, sigma0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            public static GeneratedData APARCH11(double mu, double omega, double delta, double gamma, double a, double b, double r0, double sigma0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateAPARCH11DataNet(mu, omega, delta, gamma, a, b, r0, sigma0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }

            /// <summary>
            /// Same flow as the other wrappers. theta and gamma sit between omega and a in the
            /// native argument list.
            /// </summary>
            public static GeneratedData EGARCH11(double mu, double omega, double theta, double gamma, double a, double b, double r0, double sigma0, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
            {
                var offset = 0;
                var metaResult = RSKLIB_Funcs.RSK8_GenerateEGARCH11DataNet(mu, omega, theta, gamma, a, b, r0, sigma0, numPoints, seed, dataTransformations.serialize().ToArray(), numPathsToGenerate, calculateStats, xValues, pValues);
                return new GeneratedData(metaResult, ref offset);
            }
        }
        #endregion

        #region "DataTransformations class"
        /// <summary>
        /// Written to the stream as a 4-byte int (none 0, ln 1, sqrt 2), so reordering the members
        /// changes what the receiver reads.
        /// </summary>
        public enum FunctionalType
        {
            none,
            ln,
            sqrt
        }

        /// <summary>
        /// Also written as an int, from none 0 through timeVariantMultiplicative 5.
        /// </summary>
        public enum SeasonalityType
        {
            none,
            differenced,
            doubly_differenced,
            additive,
            multiplicative,
            timeVariantMultiplicative
        }

        /// <summary>
        /// Immutable bundle of transformation settings passed to every generator, and converted to
        /// bytes only by serialize. The arrays are held by reference, so later changes to the
        /// caller's arrays appear in the next serialize call.
        /// </summary>
        public class DataTransformations
        {
            public readonly FunctionalType FunctionalType;
            public readonly double FunctionalShift;
            public readonly double[] YValues;
            public readonly SeasonalityType SeasonalityType;
            public readonly int SeasonalityStartIndex;
            public readonly double[] SeasonalityAdjustments;
            public DataTransformations(FunctionalType functionalType,
                            double functionalShift,
                            double[] yValues,
                            SeasonalityType seasonalityType,
                            int seasonalityStartIndex,
                            double[] seasonalityAdjustments)
            {
                FunctionalType = functionalType;
                FunctionalShift = functionalShift;
                YValues = yValues;
                SeasonalityType = seasonalityType;
                SeasonalityStartIndex = seasonalityStartIndex;
                SeasonalityAdjustments = seasonalityAdjustments;
            }

            /// <summary>
            /// Fixed order: functional type as int, shift as double, YValues as count plus doubles,
            /// seasonality type and start index as ints, then adjustments as count plus doubles.
            /// With 5 y-values and 4 adjustments this gives 4 + 8 + 44 + 4 + 4 + 36 = 100 bytes.
            /// Both arrays must be non-null; an empty array costs 4 bytes.
            /// </summary>
            internal List<byte> serialize()
            {
                List<byte> serialized = new List<byte>(0);
                serialized.AddRange(Serializer.serialize((int)FunctionalType));
                serialized.AddRange(Serializer.serialize(FunctionalShift));
                serialized.AddRange(Serializer.serialize(YValues));
                serialized.AddRange(Serializer.serialize((int)SeasonalityType));
                serialized.AddRange(Serializer.serialize(SeasonalityStartIndex));
                serialized.AddRange(Serializer.serialize(SeasonalityAdjustments));

                return serialized;
            }
        }
        #endregion
        #region "Statistics class"
        /// <summary>
        /// One set of summary values decoded from the native result. The layout is seven fixed
        /// records, then a counted list of targets and a counted list of percentiles.
        /// </summary>
        public class Statistics
        {
            public readonly Statistic Min;
            public readonly Statistic Max;
            public readonly Statistic Mean;
            public readonly Statistic Variance;
            public readonly Statistic Skewness;
            public readonly Statistic Kurtosis;
            public readonly Statistic Mode;
            public readonly Statistic[] Targets;
            public readonly Statistic[] Percentiles;


            #region "class statistics" structs"

            public class Statistic
            {
                /// <summary>
                /// Each record is 10 bytes: an 8-byte double value, then a 2-byte flag. The
                /// constructor's read order, not the order of the field declarations, sets this
                /// layout.
                /// </summary>
                internal Statistic(byte[] serializedResults, ref int offset)
                {
                    Value = Serializer.deserialize_double(serializedResults, ref offset);
                    // The short is cast without a range check, so a value outside the named
                    // members is kept as a plain number.
                    Flag = (FlagValues)Serializer.deserialize_short(serializedResults, ref offset);
                }

                public readonly double Value;
                public readonly FlagValues Flag;

                /// <summary>
                /// OK is 0, and the other members are separate bits, from 1 through 8.
                /// </summary>
                public enum FlagValues : short { 
                    OK = 0,
                    Estimated = 1,
                    None = 2,
                    NotUnique = 4,
                    Error = 8
                }
            }
            #endregion

            /// <summary>
            /// Reads Min through Mode in exactly this order, then the two lists, each prefixed by
            /// an int count. With 2 targets and 3 percentiles one record takes 7×10 + 4 + 20 + 4 +
            /// 30 = 128 bytes.
            /// </summary>
            internal Statistics(byte[] serializedResults, ref int offset)
            {
                Min = new Statistic(serializedResults, ref offset);
                Max = new Statistic(serializedResults, ref offset);
                Mean = new Statistic(serializedResults, ref offset);
                Variance = new Statistic(serializedResults, ref offset);
                Skewness = new Statistic(serializedResults, ref offset);
                Kurtosis = new Statistic(serializedResults, ref offset);
                Mode = new Statistic(serializedResults, ref offset);
                // A count of 0 yields an empty array, and the percentile count is read immediately
                // after.
                int numTargets = Serializer.deserialize_int(serializedResults, ref offset);
                Targets = new Statistic[numTargets];
                for (int i = 0; i < numTargets; i++)
                {
                    Targets[i] = new Statistic(serializedResults, ref offset);
                }

                int numPercentiles = Serializer.deserialize_int(serializedResults, ref offset);
                Percentiles = new Statistic[numPercentiles];
                for (int i = 0; i < numPercentiles; i++)
                {
                    Percentiles[i] = new Statistic(serializedResults, ref offset);
                }
            }
        }
        #endregion
    }
}
