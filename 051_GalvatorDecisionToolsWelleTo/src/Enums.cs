namespace Galvator.DecisionTools.WelleTo
{
    #region user dialog stuff

    /// <summary>
    /// Indicates which sort of fit graph the user wishes to display on the screen
    /// </summary>
    public enum PDFResultsToDisplay
    {
        /// <summary>
        /// The screen will display a comparison of the input and fitted data
        /// </summary>
        FitComparisonGraph,
        /// <summary>
        /// The screen will display a P-P Plot
        /// </summary>
        PPPlot,
        /// <summary>
        /// The screen will display a Q-Q Plot
        /// </summary>
        QQPlot
    }


    /// <summary>
    /// A continuous distribution effectively has nearly infinite possible input values.  A bounded distribution has a 
    /// distinct starting place and/or ending point.  For example, a normal distribution is both continuous and unbounded
    /// while an exponential continuous distribution is bounded on the low side and unbounded on the high side because
    /// its minimum value is zero and its maximum value is unlimited (infinity, actually). A beta distribution is both
    /// continuous and bounded for both high and low sets of values because it has a minimum value of zero and a maximum
    /// non-zero value.
    ///
    /// A continuous distribution's possible input values can be plotted as a fairly smooth curve.  
    ///
    /// A discrete distribution has a finite number of points for which the output is 
    /// non-zero.  For example, a step distribution has only a finite number of points where peaks occur.  
    ///
    /// Any discrete distribution will have a horizontal probability plot (bar chart is the probability plot, bearing in 
    /// mind that at some point, for a very large number of peaks, the plot will appear like a line), while a continuous
    /// distribution will have negligible rise over pixel-sized areas of the probability plot.
    /// </summary>
    public enum PDPDistributionCategory
    {
        /// <summary>
        /// This is used to include in a list all distributions, including discrete and continuous.
        /// </summary>
        PDPAllDistributions,
        /// <summary>
        /// This is used to include in a list all bounded and unbounded Discrete distributions.
        /// </summary>
        PDPDiscreteDistributions,
        /// <summary>
        /// This is used to include in a list all bounded and unbounded Continuous distributions.
        /// </summary>
        PDPContinuousDistributions
    };





    /// <summary>
    /// This data type indicates how the function should return parameters.
    /// </summary>
    public enum PDPParameterType
    {
        /// <summary>
        /// Shape, scale and location are returned.
        /// </summary>
        StandardParameter,
        /// <summary>
        /// Mean, standard deviation, and (optionally) skewness are returned.
        /// </summary>
        AlternateParameter,
        /// <summary>
        /// Discrete distributions that are not continuous
        /// </summary>
        TableParameter,
        /// <summary>
        /// Truncation parameters are returned
        /// </summary>
        TruncationParameter,
        /// <summary>
        /// Shift parameter is returned
        /// </summary>
        ShiftParameter,
        /// <summary>
        /// static value parameter is returned
        /// </summary>
        StaticValueParameter
    }

    #endregion
}
