using System;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Maximizes a function with the Nelder-Mead downhill simplex (reflection, expansion,
    /// contraction, shrink). Points where the function is -∞ or NaN count as worst.
    /// </summary>
    public class NelderMead
    {
        private readonly int m_Dim;
        private readonly Func<double[], double> m_Function;
        private readonly double[] m_InitialValues;
        private readonly double[] m_InitialSteps;
        private readonly int m_MaxIterations;
        private readonly double m_Tolerance;

        /// <param name="initialSteps">Size of the first simplex along each axis; null takes 10% of
        /// each value (0.00025 for a zero value).</param>
        /// <param name="tolerance">Stop when the values at the simplex corners differ by less.</param>
        public NelderMead(int dim, Func<double[], double> function, double[] initialValues, double[] initialSteps = null,
            int maxIterations = 1000, double tolerance = 1e-8)
        {
            if (initialValues.Length != dim) throw new ArgumentException("Invalid size of initialValues");
            m_Dim = dim;
            m_Function = function;
            m_InitialValues = initialValues;
            m_InitialSteps = initialSteps ?? initialValues.Select(x => x == 0 ? 0.00025 : 0.1 * x).ToArray();
            m_MaxIterations = maxIterations;
            m_Tolerance = tolerance;
        }

        private double Value(double[] x)
        {
            double y = m_Function(x);
            return double.IsNaN(y) ? double.NegativeInfinity : y;
        }

        /// <summary>Returns the best point found and its function value.</summary>
        public Tuple<double[], double> Optimize()
        {
            int n = m_Dim;
            double[][] pts = new double[n + 1][];
            double[] val = new double[n + 1];
            for (int i = 0; i <= n; i++)
            {
                pts[i] = (double[])m_InitialValues.Clone();
                if (i > 0) pts[i][i - 1] += m_InitialSteps[i - 1];
                val[i] = Value(pts[i]);
            }

            for (int iter = 0; iter < m_MaxIterations; iter++)
            {
                // Order corners from best (largest) to worst.
                int[] order = Enumerable.Range(0, n + 1).OrderByDescending(i => val[i]).ToArray();
                pts = order.Select(i => pts[i]).ToArray();
                val = order.Select(i => val[i]).ToArray();

                if (!double.IsInfinity(val[n]) && Math.Abs(val[0] - val[n]) <= m_Tolerance * (Math.Abs(val[0]) + Math.Abs(val[n]) + 1e-300))
                    break;
                if (iter % 20 == 0) UIRefresher.RefreshUI();

                double[] centroid = new double[n];
                for (int i = 0; i < n; i++)
                    for (int j = 0; j < n; j++) centroid[j] += pts[i][j] / n;

                Func<double, double[]> along = t => centroid.Select((c, j) => c + t * (pts[n][j] - c)).ToArray();
                double[] xr = along(-1.0);
                double yr = Value(xr);
                if (yr > val[0])
                {
                    double[] xe = along(-2.0);
                    double ye = Value(xe);
                    if (ye > yr) { pts[n] = xe; val[n] = ye; } else { pts[n] = xr; val[n] = yr; }
                }
                else if (yr > val[n - 1])
                {
                    pts[n] = xr; val[n] = yr;
                }
                else
                {
                    double[] xc = yr > val[n] ? along(-0.5) : along(0.5);
                    double yc = Value(xc);
                    if (yc > Math.Max(yr, val[n]))
                    {
                        pts[n] = xc; val[n] = yc;
                    }
                    else
                    {
                        // Shrink every corner towards the best one.
                        for (int i = 1; i <= n; i++)
                        {
                            pts[i] = pts[i].Select((x, j) => pts[0][j] + 0.5 * (x - pts[0][j])).ToArray();
                            val[i] = Value(pts[i]);
                        }
                    }
                }
            }

            int best = Enumerable.Range(0, n + 1).OrderByDescending(i => val[i]).First();
            return new Tuple<double[], double>(pts[best], val[best]);
        }
    }
}
