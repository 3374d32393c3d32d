/*
 * Abstract base for the fittable time-series models. Each subclass fits itself to a FitInput and
 * accepts parameters either as a named list or as a flat AtRisk array. It turns trailing
 * synchronization data into its own start-up object, which its generation methods then consume.
 * Two static helpers form a registry: one pairs model types with display labels, and the other
 * builds a fresh instance from a function name.
 */
using System;
using System.Reflection;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using static Galvator.DT.Native.TimesSeries;
using TimesSeries = Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
    public abstract class Model
    {
        protected Model() { }

        #region Fitting

        /// <summary>
        /// Returns this model's FitResult for the given data and method; FitDefinition.Fit discards
        /// null results.
        /// </summary>
        internal abstract FitResult FitModel(FitInput input, FitDefinition.FitMethod method);

        internal abstract void SetParameters(List<Parameter> parameters);

        #endregion

        #region At-Risk Functions Support

        internal abstract void SetAtRiskParameters(double[] parameters);

        /// <summary>
        /// In ModelAR2 both overloads return the same flat layout, parameters followed by start-up
        /// values; one reads a named list and the other reads the model's current fields.
        /// </summary>
        internal abstract double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues);
      
        internal abstract double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues);

        public abstract ParameterInfo[] AtRiskParametersInfo();
        public abstract string FunctionNameAtRisk { get; }
        internal abstract TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool onlySummary, double[] xValues = null, double[] pValues = null);
        internal abstract TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] pars, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool onlySummary, double[] xValues = null, double[] pValues = null);
        /// <summary>
        /// The returned object is later cast back to the subclass's own start-up type by that
        /// subclass's generation and parameter-export methods, so it must come from the same model
        /// type.
        /// </summary>
        internal abstract StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData);
        public abstract int MinimumSyncLength { get; }
        public abstract double[] GenerateTimeSeriesBackward(double[] input, int N);

        #endregion

        /// <summary>
        /// Builds a new collection on each call with eleven type and label pairs; EGARCH11 and
        /// APARCH11 are not listed here, although ModelByFunctionName can still create them.
        /// </summary>
        public static Collection<Tuple<Type, string>> AllFittableModelTypes()
        {
            return new Collection<Tuple<Type, string>>
            { new Tuple< Type, string >(typeof(ModelAR1), "AR(1)"), new Tuple<Type, string>(typeof(ModelAR2), "AR(2)"), 
              new Tuple< Type, string >(typeof(ModelMA1), "MA(1)"), new Tuple<Type, string>(typeof(ModelMA2), "MA(2)"), 
              new Tuple< Type, string >(typeof(ModelAR1MA1), "ARMA(1,1)"), 
              new Tuple<Type, string>(typeof(ModelGBM), "GBM"), new Tuple<Type, string>(typeof(ModelBMMR), "BMMR"), 
              new Tuple<Type, string>(typeof(ModelGBMJD), "GBMJD"), new Tuple<Type, string>(typeof(ModelBMMRJD), "BMMRJD"),
              new Tuple<Type, string>(typeof(ModelARCH1), "ARCH(1)"), new Tuple<Type, string>(typeof(ModelGARCH11), "GARCH(1,1)"), 
            };
        }

        /// <summary>
        /// Matching is exact and case-sensitive, and the keys differ from the display labels
        /// ("ARMA11" versus "ARMA(1,1)"). Any other name, null included, falls to the default
        /// branch and throws ArgumentException.
        /// </summary>
        public static Model ModelByFunctionName(string name)
        {
            switch (name) 
            {
                case "AR1": return new ModelAR1(); 
                case "AR2": return new ModelAR2();
                case "MA1": return new ModelMA1();
                case "MA2": return new ModelMA2();
                case "ARMA11": return new ModelAR1MA1();
                case "GBM": return new ModelGBM();
                case "BMMR": return new ModelBMMR();
                case "GBMJD": return new ModelGBMJD();
                case "BMMRJD": return new ModelBMMRJD();
                case "ARCH1": return new ModelARCH1();
                case "GARCH11": return new ModelGARCH11();
                case "EGARCH11": return new ModelEGARCH11();
                case "APARCH11": return new ModelAPARCH11();
                default: throw new ArgumentException("Unsupported model: " + name);
            }
        }
    }
}
