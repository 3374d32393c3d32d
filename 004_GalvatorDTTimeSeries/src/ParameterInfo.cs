using Galvator.DT.Core;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Describes one argument of a time-series worksheet function: its name, default value and
    /// domain, and whether it is a model parameter or a start value.
    /// </summary>
    public class ParameterInfo
    {
        public string Name { get; private set; }
        public double DefaultValue { get; private set; }
        public FitLib.DomainLimit MinValue { get; private set; }
        public FitLib.DomainLimit MaxValue { get; private set; }

        /// <summary>True for a model parameter, false for a start value (Y0, ε0, σ0).</summary>
        public bool ModelParameter { get; private set; }

        // Filled in by the user interface for display.
        public string DisplayName { get; set; }
        public string DisplayNameHTML { get; set; }
        public string Description { get; set; }

        public ParameterInfo(string name, double defaultValue, FitLib.DomainLimit minValue, FitLib.DomainLimit maxValue, bool limits)
        {
            Name = name;
            DisplayName = name;
            DefaultValue = defaultValue;
            MinValue = minValue;
            MaxValue = maxValue;
            ModelParameter = limits;
        }
    }
}
