using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
// -----------------------------------------------------------------------------

[ClassInterface(ClassInterfaceType.None)]
[ComSourceInterfaces("Galvator.DecisionTools.NeuralNets.BestNetFinderEvents")]
public sealed class BestNetFinder
   :IBestNetFinder
   {
   /// <summary>
   /// Synchronized locks this instance, so two searches on one finder run one after the other and
   /// never share the progress handler.
   /// </summary>
   [MethodImpl(MethodImplOptions.Synchronized)]
   public BestNetSearchOutput Search(BestNetSearchInput theInput)
      {
      // Runs before the input is checked, so a caller without permission fails before any net is
      // built or trained.
      NeuralGate.CheckPermission();
      // Check trains and disposes a small trial net, so an input that passes here has already been
      // trained and tested once.
      CheckingOutput theCheckingOutput=theInput.Check();
      if(!theCheckingOutput.Checks)
         {
         throw new Exception("The following problem encountered in Best Net Search input: "
            +theCheckingOutput.ErrorReport);
         }
   
      BestNetSearchOutput theOutput=new BestNetSearchOutput();

      // Kept after the PNN/GRNN step so the loop can read the stop flag of the net trained last,
      // including the PNN/GRNN net.
      NeuralNet theNet=null;

      // train the appropriate PNN/GRNN
      if(theInput.TrainPnnOrGrnn)
         {
         // A null dependent category variable means a numeric target; the same test picks the net
         // type, the testing variable type and the error measure below.
         if(theInput.TrainingInput.DependentCategoryVariable==null)
            {
            theNet=new NeuralNet(NetType.NumericPredictorGrnn);
            }
         else
            {
            theNet=new NeuralNet(NetType.CategoryPredictorPnn);
            }
         // The PNN/GRNN net is always number 1, so the multilayer nets count on from 2 when it is
         // trained.
         theNet._BNSNetNumber=1;
         this.ProcessNet(theNet,theInput, theOutput);
         }
   
      // now train the MLF nets
      for(int n=theInput.MlfnMinNodeCount; n<=theInput.MlfnMaxNodeCount; n++)
         {
         // Only a StopSearch request from the progress handler sets this flag; a net stopped just
         // with StopTraining lets the loop go on to the next node count.
         if(theNet!=null){if(theNet._BNSStoppedDuringTraining){break;}}

         // first create a net
         if(theInput.TrainingInput.DependentCategoryVariable==null)
            {
            theNet=new NeuralNet(NetType.NumericPredictorMlfn);
            }
         else
            {
            theNet=new NeuralNet(NetType.CategoryPredictorMlfn);
            }
         // set the net number variable that is used to refer to net being trained
         if(theInput.TrainPnnOrGrnn)
            {
            // With the PNN/GRNN net first, node counts 2..6 become nets 2..6: for n=2 this gives
            // 1+(1+0)=2.
            theNet._BNSNetNumber=1+(1+n-theInput.MlfnMinNodeCount);
            }
         else
            {
            // Without the PNN/GRNN net, numbering starts at 1: for n=2 this gives 1+0=1.
            theNet._BNSNetNumber=1+(n-theInput.MlfnMinNodeCount);
            }
         // now set the number of nodes in the current layer of the net
         theNet.Information.MlfnNumberOfNodesLayer1=n; 

         // now process the net
         this.ProcessNet(theNet,theInput, theOutput);
         }

      // detect whether the search procedure may have stopped too early
      if(theOutput.BestNet==null)
         {
         // Still null when every net stopped too early or the search was stopped before any net
         // was tested.
         theOutput._searchStoppedTooEarly=true;
         }

      return theOutput;
      }
   
   /// <summary>
   /// Trains and tests one net, then keeps it as best or disposes it; every net passed in is either
   /// kept in the output or disposed.
   /// </summary>
   private void ProcessNet(
      NeuralNet theNet
     ,BestNetSearchInput theInput
     ,BestNetSearchOutput theOutput
     )
      {
      TrainingOutput theTrainingOutput=null;
      TestingOutput theTestingOutput=null;
      
      // set total number of nets to be trained as part of search
      theNet._BNSModeTraining=true;
      // Node counts 2..6 give 5 nets; one more is added when the PNN/GRNN net is trained, for 6 in
      // all.
      theNet._BNSNetCount=(theInput.MlfnMaxNodeCount-theInput.MlfnMinNodeCount+1);
      if(theInput._trainPnnOrGrnn){theNet._BNSNetCount=theNet._BNSNetCount+1;}

      // add event delegate
      theNet.TrainingProgressEvent+=new TrainingProgressEventHandler(this.OnNetRaisedEventCheck);

      // train the net
      theTrainingOutput=theNet.Train(theInput.TrainingInput);
      // A net that stopped too early is disposed without testing and can never become the best
      // net.
      if(theTrainingOutput.TrainingStoppedTooEarly)
         {
         theNet.Dispose();
         return;
         }

      // now create a Testing Input
      TestingInput theTestingInput=null;
      if(theInput.TrainingInput.DependentCategoryVariable==null)
         {
         theTestingInput=new TestingInput(TypeOfVariable.NumericVariable);
         }
      else
         {
         theTestingInput=new TestingInput(TypeOfVariable.CategoryVariable);
         }
      // Testing reuses the training variables; the case tags split the cases into training and
      // testing.
      theTestingInput.IndependentVariables=theInput.TrainingInput.IndependentVariables;
      theTestingInput.DependentVariable=theInput.TrainingInput.DependentVariable;
      // now test the net against the Testing Input
      theTestingOutput=theNet.Test(theTestingInput);

      // now see whether you need to update the output
      if(theOutput.BestNet==null)
         {
         // The first net that finishes training becomes the best net, whatever its error.
         theOutput._bestNet=theNet;
         theOutput._bestNetTrainingOutput=theTrainingOutput;
         theOutput._bestNetTestingOutput=theTestingOutput;
         }
      else
         {
         bool thisNetIsBest=false;
         if(theInput.TrainingInput.DependentCategoryVariable==null)
            {
            // A lower root mean square error wins; on a tie the earlier net stays best.
            thisNetIsBest=theTestingOutput.RootMeanSquareError
               <theOutput._bestNetTestingOutput.RootMeanSquareError;
            }
         else
            {
            // For category targets the percent of wrong predictions decides, again keeping the
            // earlier net on a tie.
            thisNetIsBest=theTestingOutput.IncorrectCategoryPredictionsAsPercent
               <theOutput._bestNetTestingOutput.IncorrectCategoryPredictionsAsPercent;
            }
         if(thisNetIsBest)
            {
            // The net it replaces is disposed, so only the best net stays alive in the output.
            theOutput._bestNet.Dispose();
            theOutput._bestNet=theNet;
            theOutput._bestNetTrainingOutput=theTrainingOutput;
            theOutput._bestNetTestingOutput=theTestingOutput;
            }
         else
            {
            // A net that is not better is disposed at once; its outputs are dropped.
            theNet.Dispose();
            }
         }

      return;
      }
   
   /// <summary>
   /// Passes each training progress report on as a search progress event, then copies the handler's
   /// stop requests back to the engine.
   /// </summary>
   private void OnNetRaisedEventCheck(object sender, TrainingProgressEventArgs args)
      {
      BNSProgressEventArgs theArgs=new BNSProgressEventArgs();

      // set output arguments
      theArgs._bestRootMeanSquareError=args.BestRootMeanSquareError;
      theArgs._canStopAndGetUsableNet=args.CanStopAndGetUsableNet;
      theArgs._rootMeanSquareError=args.RootMeanSquareError;
      theArgs._trainingTime=args.TrainingTime;
      theArgs._trialCount=args.TrialCount;
      // The sender is the net being trained, because the handler is added in ProcessNet to that
      // net's event.
      theArgs._netBeingTrained=(NeuralNet)sender;
      theArgs._netNumber=theArgs._netBeingTrained._BNSNetNumber;

      // With no subscriber, both stop flags stay false and training runs on.
      if(this.BNSProgressEvent!=null)
         {this.BNSProgressEvent(this,theArgs);}

      // set the StopTraining argument to stop the current net from being trained;
      // setting StopSearch in the handler also stops the whole search procedure
      args.StopTraining=(theArgs._stopTraining || theArgs._stopSearch);
      // Recorded on the net so Search can break out of its loop after this net has finished.
      theArgs._netBeingTrained._BNSStoppedDuringTraining=theArgs._stopSearch;
      }

   // -- event interface -------------------------------------------------------
   public event BNSProgressEventHandler BNSProgressEvent;
   }
}
