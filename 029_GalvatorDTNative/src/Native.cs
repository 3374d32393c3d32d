/*
 * Converts values to and from flat byte sequences in the machine's byte order, and declares enums
 * and a statistics struct for the native wrappers. Serializers return a new List<byte> holding a
 * fixed-size or count-prefixed encoding. Deserializers read from a byte array at a caller-owned
 * offset passed by ref, and advance it past what they consumed, so that consecutive calls walk one
 * buffer field by field. Nothing in the bytes marks types or boundaries, so readers must run in
 * exactly the order the producer wrote the fields.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace Galvator.DT.Native
{
    #region "static classes"
    #region "Serializer"
    /// <summary>
    /// Holds only static methods, so callers use it without an instance.
    /// </summary>
    public sealed class Serializer
    {
        #region "serializers"

        #region "Strings"
        /// <summary>
        /// Writes a 4-byte count of UTF-16 code units, then the string as UTF-16 little-endian
        /// bytes: "abc" gives 3, then 6 bytes, 10 in all. A character outside the basic plane
        /// counts as 2 units. The top bit of the count is never set here, so deserialize_string
        /// reads the result on its two-byte path.
        /// </summary>
        public static List<byte> serialize(string v)
        {
            List<byte> ret = new List<byte>(0);
            byte[] utf16Bytes = System.Text.Encoding.Unicode.GetBytes(v);
            ret.AddRange(BitConverter.GetBytes(utf16Bytes.Length / 2));
            ret.AddRange(utf16Bytes);
            return ret;
        }
        #endregion

        #region "int/double/short"

        /// <summary>
        /// Emits the 8 raw bytes with no prefix, so the reader must already know that a double
        /// comes next.
        /// </summary>
        public static List<byte> serialize(double v)
        {
            List<byte> ret = new List<byte>(0);
            ret.AddRange(BitConverter.GetBytes(v));

            return ret;
        }

        /// <summary>
        /// Emits exactly 2 bytes, the size that deserialize_short consumes.
        /// </summary>
        public static List<byte> serialize(short v)
        {
            List<byte> ret = new List<byte>(0);
            ret.AddRange(BitConverter.GetBytes(v));

            return ret;
        }

        /// <summary>
        /// Emits 4 bytes. DataTransformations also uses it for enum values cast to int.
        /// </summary>
        public static List<byte> serialize(int v)
        {
            List<byte> ret = new List<byte>(0);
            ret.AddRange(BitConverter.GetBytes(v));
            return ret;
        }
        #endregion

        #region "double arrays"
        /// <summary>
        /// Writes the element count as a 4-byte int, then 8 bytes per element. Five values take 4 +
        /// 40 = 44 bytes, and an empty array takes only the count. v must not be null, since
        /// GetLength on null throws.
        /// </summary>
        public static List<byte> serialize(double[] v)
        {
            List<byte> ret = new List<byte>(0);
            var iiDim1 = v.GetLength(0);
            ret.AddRange(BitConverter.GetBytes(iiDim1));
            for (int ii1 = 0; ii1 < iiDim1; ii1++)
            {
                ret.AddRange(BitConverter.GetBytes(v[ii1]));
            }
            return ret;
        }
        #endregion

        #region "string arrays"
        public static List<byte> serialize(string[,] v, bool asJaggedArray)
        {
            List<byte> ret = new List<byte>(0);
            var iiDim1 = v.GetLength(0);
            var iiDim2 = v.GetLength(1);
            // write v GetLength(0)

            ret.AddRange(BitConverter.GetBytes(iiDim1));
            // Jagged form repeats the column count before every row: a 2×3 grid writes 2, then 3
            // and three strings, then 3 and three strings.
            if (asJaggedArray)
            {
                //    @'write the values as jagged
                for (int ii1 = 0; ii1 < iiDim1; ii1++)
                {
                    ret.AddRange(BitConverter.GetBytes(iiDim2));
                    for (int ii2 = 0; ii2 < iiDim2; ii2++)
                    {
                        ret.AddRange(serialize(v[ii1, ii2]));
                    }
                }
            }
            else
            {
                // Rectangular form writes both dimensions once, then all six strings of a 2×3 grid
                // in row-major order.
                ret.AddRange(BitConverter.GetBytes(iiDim2));
                for (int ii1 = 0; ii1 < iiDim1; ii1++)
                {
                    for (int ii2 = 0; ii2 < iiDim2; ii2++)
                    {
                        ret.AddRange(serialize(v[ii1, ii2]));
                    }
                }
            }
            return ret;
        }
        #endregion
        #endregion

        #region "deserializers"

        #region "simple data elements: strings, bools, bytes, ints, doubles, and shorts"
        /// <summary>
        /// Reads one byte, where any non-zero value is true. BitConverter throws if the offset lies
        /// past the end of data.
        /// </summary>
        public static bool deserialize_bool(byte[] data, ref int offset)
        {
            bool ret = BitConverter.ToBoolean(data, offset);
            offset += sizeof(bool);
            return ret;
        }

        /// <summary>
        /// Each reader below decodes at offset and then advances offset by the type's size, so the
        /// next read starts right after it.
        /// </summary>
        public static byte deserialize_byte(byte[] data, ref int offset)
        {
            byte ret = data[offset];
            offset += sizeof(byte);
            return ret;
        }

        public static short deserialize_short(byte[] data, ref int offset)
        {
            short ret = BitConverter.ToInt16(data, offset);
            offset += sizeof(short);
            return ret;
        }

        public static int deserialize_int(byte[] data, ref int offset)
        {
            int ret = BitConverter.ToInt32(data, offset);
            offset += sizeof(int);
            return ret;
        }

        public static double deserialize_double(byte[] data, ref int offset)
        {
            double ret = BitConverter.ToDouble(data, offset);
            offset += sizeof(double);
            return ret;
        }

        /// <summary>
        /// The 4-byte header's top bit selects one byte per character, and its low 31 bits give the
        /// character count. For 0x80000003 it copies 3 bytes and widens each to a char; for 3 it
        /// reads three 2-byte chars, 6 bytes in all.
        /// </summary>
        public static string deserialize_string(byte[] data, ref int offset)
        {
            // length of string stored in 31 bits
            uint strLenOrig = BitConverter.ToUInt32(data, offset);
            offset += sizeof(int);
            bool ascii = (strLenOrig & 0x80000000) != 0;
            int len = (int)(strLenOrig & 0x7FFFFFFF);
            var sb = new StringBuilder(len);
            // Setting Length fills the builder with len '\0' chars, which keeps the indexed writes
            // below in range.
            sb.Length = len;
            if (ascii)
            {
                for (int i = 0; i < len; i++)
                {
                    sb[i] = (char)data[offset++];
                }
            }
            else
            {
                for (int i = 0; i < len; i++)
                {
                    sb[i] = BitConverter.ToChar(data, offset);
                    offset += sizeof(char);
                }
            }

            return sb.ToString();
        }
        #endregion

        #region "double arrays"
        /// <summary>
        /// Reads the count-then-doubles layout written by serialize(double[]). A count of 0 yields
        /// an empty array and leaves offset just past the count.
        /// </summary>
        public static double[] deserialize_double_array_1D(byte[] data, ref int offset)
        {
            int iiDim1 = BitConverter.ToInt32(data, offset);
            offset += sizeof(int);

            double[] ret = new double[iiDim1];
            for (int ii1 = 0; ii1 < iiDim1; ii1++)
            {
                ret[ii1] = BitConverter.ToDouble(data, offset);
                offset += sizeof(double);
            }

            return ret;
        }

        /// <summary>
        /// Reads two 4-byte dimensions, then dim1×dim2 doubles in row-major order, so a 2×3 matrix
        /// consumes 8 + 48 = 56 bytes.
        /// </summary>
        public static double[,] deserialize_double_array_2D(byte[] data, ref int offset)
        {
            int iiDim1 = BitConverter.ToInt32(data, offset);
            offset += sizeof(int);
            int iiDim2 = BitConverter.ToInt32(data, offset);
            offset += sizeof(int);

            double[,] ret = new double[iiDim1, iiDim2];
            for (int ii1 = 0; ii1 < iiDim1; ii1++)
            {
                for (int ii2 = 0; ii2 < iiDim2; ii2++)
                {
                    ret[ii1, ii2] = BitConverter.ToDouble(data, offset);
                    offset += sizeof(double);
                }
            }

            return ret;
        }
        #endregion

        #endregion
    }
    #endregion
    #endregion

    #region "enum data types"

    #region "short"
    public enum CorrelationEnabledState  : int
    {
        Disabled,
        Enabled
    }

    public enum IsDiscreteUses : short
    {
        Percentile,
        Graphing,
        Mode
    }

    public enum PercentileMethod : short
    {
        /// <summary>
        /// Default shares value 3 with EmpiricalDistributionFunction, so the two compare equal and
        /// converting 3 back to a name may yield either.
        /// </summary>
        Default = 3,
        Excel = 0,
        WeightedAverageAtX_np = 1,
        ObservationNumberedClosestToNP = 2,
        EmpiricalDistributionFunction = 3,
        WeightedAverageAtXpn_plus_1 = 4,
        EmpiricalDistributionFuncstionWithAveraging = 5
    }
    public enum GalvatorApp : short
    {
        Any = -3,
        Unknown = -2,
        DecisionToolsSuite = -1,

        AtRisk = 0,
        TopRank = 1,
        Evolver = 2,
        PrecisionTree = 3,
        AtRiskForProject = 4,
        StatTools = 5,
        RiskOptimizer = 6,
        NueralTools = 7,
        BigPicture = 8,
        PCR = 9
    };
    #endregion

    #endregion

    #region "structs"
    /// <summary>
    /// Every field is readonly and no constructor is declared, so new NativeStatistics() leaves
    /// each count and double at zero.
    /// </summary>
    public struct NativeStatistics
    {
        public readonly int NumTotalData;
        public readonly int NumUsedData;
        public readonly int NumErrs;
        public readonly int NumFiltered;
        public readonly double Minimum;
        public readonly double Maximum;
        public readonly double Mean;
        public readonly double StandardDeviation;
        public readonly double Variance;
        public readonly double Skewness;
        public readonly double Kurtosis;
    }
    #endregion

}
