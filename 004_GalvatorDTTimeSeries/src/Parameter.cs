using System.Collections.Generic;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    // Fitted parameter of the model
    public class Parameter
    {
        // Name of the parameter
        public string Name { get; private set; }

        // Value of the parameter
        public double Value { get; private set; }

        // Ctor
        public Parameter(string name, double value)
        {
            Name = name;
            Value = value;
        }

        // Display in UI
        public override string ToString()
        {
            return Name + ":\t" + Value.ToString();
        }

        // Get a parameter with certain name from a list
        internal static double GetParameter(List<Parameter> parameters, string name)
        {
            var par = parameters.Where(p => p.Name == name);
            // A missing name or a duplicate name both throw.
            if (par.Count() != 1)
                throw new System.Exception("Parameter " + name + " unknown.");
            return par.First().Value;
        }
    }
}
