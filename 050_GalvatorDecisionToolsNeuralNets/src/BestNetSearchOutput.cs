/*
 * Result of a best-net search, filled only by BestNetFinder through the internal fields. The best
 * net and its outputs are replaced when a later net's test error is strictly lower: RMS error for
 * numeric predictions, or the percent of wrong categories for category predictions.
 * SearchStoppedTooEarly is set when the search ends with no best net.
 */
using System.Runtime.InteropServices; 

namespace Galvator.DecisionTools.NeuralNets
{
[ClassInterface(ClassInterfaceType.None)]
public sealed class BestNetSearchOutput : IBestNetSearchOutput
   {
   internal NeuralNet _bestNet;
   internal TrainingOutput _bestNetTrainingOutput;
   internal TestingOutput _bestNetTestingOutput;
   internal bool _searchStoppedTooEarly;

   // -- constructor
   internal BestNetSearchOutput()
      {
      this._bestNet=null;
      this._bestNetTrainingOutput=null;
      this._bestNetTestingOutput=null;
      this._searchStoppedTooEarly=false;
      }

   // -- properties
   public NeuralNet BestNet
      {
      get
         {
         return this._bestNet;
         }
      }
   public TrainingOutput BestNetTrainingOutput
      {
      get
         {
         return this._bestNetTrainingOutput;
         }
      }
   public TestingOutput BestNetTestingOutput
      {
      get
         {
         return this._bestNetTestingOutput;
         }
      }

   public bool SearchStoppedTooEarly
      {
      get
         {
         return this._searchStoppedTooEarly;
         }
      }
   }
}
