namespace Galvator.DT.Native
{
    /// <summary>
    /// Values are explicit, so every member keeps its number regardless of declaration order.
    /// </summary>
    public enum SamplingType
    {
        TrueEv = 0,                 /* The values at EVPX Calculation Points that were obtained from the true function of the EV are saved. */
        IntEv = 1,                  /* The values that were obtained on the interpolation function of the EV are saved. */
        MonteCarlo = 2,             /* SimTable is a MC table. */
        LatinHypercube = 3,         /* SimTable is a LHS table. */
        WhatIf = 4,                 /* SimTable holds the stepped values of a what-if analysis. */
        /// <summary>
        /// Codes jump from 3 to 7, leaving 4 to 6 unassigned; a new member must not reuse those
        /// numbers by accident.
        /// </summary>
        XToP = 7,               /*  X to cdf conversion. */
        PToX = 8,               /*  cdf to X conversion. */
        TopRank = 9,            /*  Top value rank result null sim table. */
        XToY = 10,                 /*  X to Y conversion. */
        Minimum = 11,                 /*  Minimum Stat. */
        Maximum = 12,                 /*  Maximum Stat. */
        Variance = 13,                 /*  Variance Stat. */
        Skewness = 14,                 /*  Skewness Stat. */
        Kurtosis = 15,                 /*  Kurtosis Stat. */
        Mode = 16,                 /*  Mode Stat. */
        XToQ = 17,                 /*  X to Quantile conversion. */
        QToX = 18,                 /*  Quantile to X conversion. */
        SimResults = 19,                 /*  Sim Results */  
        Median = 20,


        /// <summary>
        /// Sentinel set to int.MaxValue so it can never collide with a real sampling or statistic
        /// code.
        /// </summary>
        Unspecified = int.MaxValue

    }
}
