/*
 * Holds one series prepared for fitting: the raw values, their transformed values, and a flag
 * telling whether the transformed values are effectively constant. When no transformation is
 * passed, a default Transformation is used. IndexStart places the series on a timeline, and
 * IndexEnd is derived from it and the raw length.
 */
using System;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    public class FitInput
    {
        public string Name { get; }

        public int IndexStart { get; private set; }
        public int IndexEnd
        {
            get { return IndexStart + DataOriginal.Length - 1; } //"- 1" because indexes are inclusive, e.g if we got indexStart = 1 and a array of length 3 that means Indexend = 3 and not 4
            // Setting IndexEnd shifts IndexStart and keeps the length fixed: with 3 values,
            // setting IndexEnd = 10 gives IndexStart = 8.
            set { IndexStart = value - DataOriginal.Length + 1; }
        }

        public double[] DataOriginal { get; }

        public Transformation Transformation { get; }
        public double[] DataTransformed { get; }

        public bool IsConstantSequence { get; }

        public FitInput(double[] data, Transformation transformation = null, string name = "", int indexStart = 0)
        {
            this.DataOriginal = data;
            if (transformation == null)
            {
                transformation = new Transformation();
            }
            this.Transformation = transformation;
            this.DataTransformed = transformation.Transform(data).ToArray();

            // Max and Min throw on an empty sequence, so empty data fails at this point.
            double maxValue = DataTransformed.Max();
            double minValue = DataTransformed.Min();
            // The equality test comes first so an all-zero series never reaches the division;
            // otherwise the spread is taken relative to the largest magnitude, so 1e6 and 1e6 +
            // 1e-8 (relative 1e-14) count as constant.
            IsConstantSequence = (minValue == maxValue || (maxValue - minValue) / Math.Max(Math.Abs(maxValue), Math.Abs(minValue)) < 1e-13);

            Name = name;
            IndexStart = indexStart;
        }
    }
}
