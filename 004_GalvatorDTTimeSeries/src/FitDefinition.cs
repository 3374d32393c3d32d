/*
 * Binds one input series and a preferred estimation method to one or more models, and runs each
 * model's own fit over that input. Fit walks the models in collection order and brackets each fit
 * with UIRefresher begin and end calls. It then drops null results before wrapping the rest in
 * FitResults. FitSingleModel fits only the model at a given index. SetInput replaces the series
 * for later fits and leaves the models and method as they are.
 */
using System;
using System.Linq;
using System.Collections.ObjectModel;

namespace Galvator.DT.TimeSeries
{
    public class FitDefinition 
    {
        public FitInput Input { get; private set; }
        public FitMethod PreferredMethod { get; set; }
        public Collection<Model> Models { get; private set; }
        
        public enum FitMethod { MLE, CSS }

        #region Constructors 

        /// <summary>
        /// Wraps the single model in a new collection so that Fit and FitSingleModel can treat both
        /// constructors alike.
        /// </summary>
        public FitDefinition(FitInput input, FitMethod method, Model model)
        {
            this.Input = input;
            this.PreferredMethod = method;
            this.Models = new Collection<Model>();
            Models.Add(model);
        }

        public FitDefinition(FitInput input, FitMethod method, Collection<Model> models)
        {
            this.Input = input;
            this.PreferredMethod = method;
            // Stores the caller's collection itself rather than a copy, so models the caller adds
            // or removes later take part in later fits.
            this.Models = models;
        }       

        #endregion

        #region Fit functions

        // fit single model:
        public FitResult FitSingleModel(int index = 0)
        {
            // An index at or past the model count yields null instead of throwing; a negative
            // index is not caught here and goes on to the collection indexer.
            if (Models.Count <= index) { 
                return null;
            }

            return Models[index].FitModel(Input, PreferredMethod);
        }

        public FitResults Fit()
        {
            //Array that will contain the fit result for each model
            FitResult[] results = new FitResult[Models.Count()];
            for (int i = 0; i < results.Count(); i++)
            {
                UIRefresher.BeginFit(Models[i].ToString(), Input.Name);
                results[i] = Models[i].FitModel(Input, PreferredMethod);
                UIRefresher.EndFit(Models[i].ToString(), Input.Name);
            }

            // Null results are filtered out, so FitResults can hold fewer entries than there are
            // models.
            return new FitResults(results.Where(r => r != null));
        }

        #endregion

        public void SetInput(FitInput NewInput)
        {
            this.Input = NewInput;
        }

    }
}
