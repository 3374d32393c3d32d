using Galvator.DT.Native;

namespace Galvator.DT.Simulation
{
    /// <summary>
    /// Parameters for SixSigma analysis.
    /// </summary>
    public struct SixSigmaParams
    {
        /// <summary>
        /// Lower spec limit.
        /// </summary>
        public readonly double LSL;

        /// <summary>
        /// Upper spec limit.
        /// </summary>
        public readonly double USL;

        /// <summary>
        /// Target.
        /// </summary>
        public readonly double Target;

        /// <summary>
        /// Shift.
        /// </summary>
        public readonly double Shift;

        /// <summary>
        /// Number of standard deviations.
        /// </summary>
        public readonly double NumStdDev;
    }

    /// <summary>
    /// SixSigma results.
    /// </summary>
    public struct SixSigmaStatistics
    {
        /// <summary>
        /// CPK(min).
        /// </summary>
        public readonly double Cpk;
        
        /// <summary>
        /// CPK(upper).
        /// </summary>
        public readonly double CpkUpper;
        
        /// <summary>
        /// CPK(lower).
        /// </summary>
        public readonly double CpkLower;
        
        /// <summary>
        /// CP.
        /// </summary>
        public readonly double Cp;
        
        /// <summary>
        /// Z(upper).
        /// </summary>
        public readonly double Zupper;
        
        /// <summary>
        /// Z(lower).
        /// </summary>
        public readonly double Zlower;
        
        /// <summary>
        /// DPM.
        /// </summary>
        public readonly double DPM;
        
        /// <summary>
        /// Sigma Level.
        /// </summary>
        public readonly double SigmaLevel;

        /// <summary>
        /// PNC.
        /// </summary>
        public readonly double PNC;
        
        /// <summary>
        /// PNC Upper.
        /// </summary>
        public readonly double PNCUpper;
        
        /// <summary>
        /// PNC Lower.
        /// </summary>
        public readonly double PNCLower;
        
        /// <summary>
        /// K.
        /// </summary>
        public readonly double K;
        
        /// <summary>
        /// YV.
        /// </summary>
        public readonly double YV;
        
        /// <summary>
        /// Upper X bound.
        /// </summary>
        public readonly double UpperXBound;
        
        /// <summary>
        /// Lower X bound.
        /// </summary>
        public readonly double LowerXBound;
        
        /// <summary>
        /// CPM.
        /// </summary>
        public readonly double Cpm;
        
        /// <summary>
        /// Zmin.
        /// </summary>
        public readonly double Zmin;
        
        /// <summary>
        /// PPM Lower.
        /// </summary>
        public readonly double PPMLower;
        
        /// <summary>
        /// PPM Upper.
        /// </summary>
        public readonly double PPMUpper;
    }
}
