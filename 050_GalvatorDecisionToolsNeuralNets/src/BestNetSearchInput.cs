/*
 * Holds the settings for a best-net search and validates them before any net is trained. The
 * settings are the training input, whether a PNN or GRNN joins the search, and an inclusive range
 * of hidden-node counts for MLF nets. Check tests simple rules first. It then builds a disposable
 * MLF net, checks the training input against it, trains it for two trials and checks a testing
 * input built from the same variables against the trained net. The net is disposed in the finally
 * block even when a step throws, and BestNetFinder.Search throws with the error report when Check
 * fails.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.IO;
using Galvator.DecisionTools.NeuralEngine;

using SysPath=System.IO.Path;
using SysFile=System.IO.File;

namespace Galvator.DecisionTools.NeuralNets
{
[ClassInterface(ClassInterfaceType.None)]
public sealed class BestNetSearchInput : IBestNetSearchInput
   {
   internal TrainingInput _trainingInput;
   internal bool _trainPnnOrGrnn;
   internal int _mlfnMinNodeCount;
   internal int _mlfnMaxNodeCount;
   public BestNetSearchInput()
      {
      // Defaults include the PNN/GRNN and MLF nets with 2 to 6 hidden nodes, so a default search
      // trains 1+5=6 nets.
      this._trainPnnOrGrnn=true;
      this._mlfnMinNodeCount=2;
      this._mlfnMaxNodeCount=6;
      }
   public TrainingInput TrainingInput
      {
      get
	      {
         return this._trainingInput;
         }
      set
	      {
	      this._trainingInput=value;
         }
      }
   public bool TrainPnnOrGrnn
      {
      get
	      {
         return this._trainPnnOrGrnn;
         }
      set
	      {
	      this._trainPnnOrGrnn=value;
         }
      }
   public int MlfnMinNodeCount
      {
      get
	      {
         return this._mlfnMinNodeCount;
         }
      set
	      {
	      // Both node-count setters enforce only the lower bound of 2 and never compare min with
	      // max, so the two can be set in either order; Check reports min > max.
	      if(value<2)
		      {
            throw new ArgumentException(
				   "Value of MlfnMinNodeCount property of BestNetSearchInput"
					);
		      }
	      this._mlfnMinNodeCount=value;
         }
      }
   public int MlfnMaxNodeCount
      {
      get
	      {
         return this._mlfnMaxNodeCount;
         }
      set
	      {
	      if(value<2)
		      {
            throw new ArgumentException(
				   "Value of MlfnMaxNodeCount property of BestNetSearchInput"
					);
		      }
	      this._mlfnMaxNodeCount=value;
         }
      }
   [MethodImpl(MethodImplOptions.Synchronized)]
   public CheckingOutput Check()
      {
      CheckingOutput theOutput=new CheckingOutput();
   
      // check the input settings
      if(this._trainingInput==null)
         {
         // The rules run as an else-if chain, so only the first failure is reported, and the rules
         // after this one may dereference _trainingInput because it is non-null by then.
         theOutput._errorReport="No TrainingInput passed BestNetSearchInput object";
         }
      else if(this._mlfnMinNodeCount>this._mlfnMaxNodeCount)
         {
        theOutput._errorReport="Minimum number of nodes in MLF nets to be trained as part of Best Net Search > maximum number of nodes.";
         }
      else if(this._trainingInput.IndependentVariables.TagVariable.Data==null)
         {
         theOutput._errorReport="Best Net Search requires cases to be tagged as training and " 
            +"testing cases; tags are missing.";
         }
      else if(!this._trainingInput.StoppingConditions.StopAfterHours)
         {
         theOutput._errorReport="Time-based stopping condition (StopAfterHours) needs to be "
            +"defined for Best Net Search.";
         }
      else
         {
         // now create a net and check whether it if of the right category with
         // respect to the independent and dependent variables
         NetType netType;
         // The probe net is an MLF net of the kind matching the dependent variable: numeric when
         // no category variable is set, otherwise category.
         if(this._trainingInput.DependentCategoryVariable==null)
            {
            netType=NetType.NumericPredictorMlfn;
            }
         else
            {
            netType=NetType.CategoryPredictorMlfn;
            }
   
         NeuralNet theNet=null;
         CheckingOutput trainingInputCheck=null;
         CheckingOutput testingInputCheck=null;
         try
            {
            // create a net
            theNet=new NeuralNet(netType);
            // check training input
            trainingInputCheck=this._trainingInput.Check(theNet);
   
            // -- now create a TestingInput and check it -------------------------
            if(trainingInputCheck.Checks)
               {
               // create a training input for training the created net for 2 trials
               TrainingInput thisInput=(TrainingInput)this._trainingInput.Copy();
               // Dialog off and a fresh stopping-condition object limited to 2 trials keep this
               // trial training short; the time-based condition demanded above is not used here.
               thisInput.TrainingDialogShow=false;
               thisInput.StoppingConditions=new TrainingStoppingConditions();
               thisInput.StoppingConditions.StopAfterTrials=true;
               thisInput.StoppingConditions.StopAfterTrialsNumber=2;

               // train the net with it
               theNet.Information.MlfnNumberOfNodesLayer1=2; 
               // The training result is discarded; only the trained net is needed for the
               // testing-input check below.
               theNet.Train(thisInput);
   
               // now create a Testing Input
               TestingInput _testingInputForCheck=null;
               if(this._trainingInput.DependentCategoryVariable==null)
                  {
                  _testingInputForCheck=
                     new TestingInput(TypeOfVariable.NumericVariable);
                  }
               else
                  {
                  _testingInputForCheck=
                     new TestingInput(TypeOfVariable.CategoryVariable);
                  }

               _testingInputForCheck.IndependentVariables
                  =this._trainingInput.IndependentVariables;
               _testingInputForCheck.DependentVariable
                  =this._trainingInput.DependentVariable;
               // now check the Testing Input
               testingInputCheck=_testingInputForCheck.Check(theNet);
               }
            }
         finally
            {
            // now free up resources
            if(theNet!=null){theNet.Dispose();}
            }
         // If the training check failed, testingInputCheck is still null, so this test must stay
         // ahead of the testing one; each failure message prefixes the nested report.
         if(!trainingInputCheck.Checks)
            {
            theOutput._errorReport="Best Net Search input not suitable "
               +"for training purposes: "
               +trainingInputCheck.ErrorReport;
            }
         else if(!testingInputCheck.Checks)
            {
            theOutput._errorReport="Best Net Search input not suitable "
               +"for testing purposes: "
               +testingInputCheck.ErrorReport;
            }
         else
            {
            // Each count adds the two checks' figures, e.g. a CasesAll of 120 from training and
            // 120 from testing is reported as 240.
            theOutput._checks=true;
            // output counts are summed over the training and testing checks
            theOutput._casesAll
               =trainingInputCheck.CasesAll
               +testingInputCheck.CasesAll;
            theOutput._casesWithMissingData
               =trainingInputCheck.CasesWithMissingData
               +testingInputCheck.CasesWithMissingData;
            theOutput._casesWithProcedureTag
               =trainingInputCheck.CasesWithProcedureTag
               +testingInputCheck.CasesWithProcedureTag;
            theOutput._casesWithProcedureTagAndMissingData
               =trainingInputCheck.CasesWithProcedureTagAndMissingData
               +testingInputCheck.CasesWithProcedureTagAndMissingData;
            }
         }

      // done
      return theOutput;
      }
   }
}
