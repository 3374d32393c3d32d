/*
 * Runs a best net search: it trains a series of candidate nets on the same training input, tests
 * each one, and keeps only the one with the lowest test error. Search checks permission and then
 * hands off to Search_Internal. Search_Internal validates the input, optionally trains one PNN or
 * GRNN net, then trains one MLFN net for each first-layer node count in the configured range.
 * ProcessNet trains and tests each candidate and swaps it into the output if it beats the current
 * best, disposing the loser. Each net's training progress events are relayed as BNSProgressEvent,
 * and a listener's StopSearch request ends the node-count loop.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Implements the IBestNetFinder interface.
	/// For documentation on the BestNetFinder object, see the Neural Network Library documentation.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[ComSourceInterfaces("Galvator.DecisionTools.NeuralNets.BestNetFinderEvents")]
	public sealed class BestNetFinder : IBestNetFinder
	{
		#region Public methods
		
		public BestNetFinder()
		{}
		
		public BestNetSearchOutput Search(BestNetSearchInput theInput)
		{
			NeuralGate.CheckPermission();
			return Search_Internal(theInput, null);
		}
		
		public BestNetSearchOutput Search(BestNetSearchInput theInput, string customUserSessionID)
		{
			NeuralGate.CheckPermission();
			return Search_Internal(theInput, customUserSessionID);
		}
		
		#endregion

		#region Implementation - private methods

		/// <summary>
		/// Synchronized locks on this instance, so two searches on the same finder run one after
		/// the other.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal BestNetSearchOutput Search_Internal(BestNetSearchInput theInput, string customUserSessionID)
		{
			// The permission check (in Search) comes before the input is checked, so an unpermitted caller
			// never starts the trial training that Check performs.
            CheckingOutput checkOut = theInput.CheckInternal();
			// An input that fails the check throws before any net is built, and the check's error
			// report is put into the message.
			if (!checkOut.Checks)
			{
				throw new Exception("The following problem encountered in Best Net Search input: "+checkOut.ErrorReport);
			}

			BestNetSearchOutput output = new BestNetSearchOutput();

			NeuralNet net = null;
			// The PNN or GRNN candidate is always net number 1. Its type follows the dependent
			// variable: no category variable means a numeric GRNN.
			if (theInput.TrainPnnOrGrnn)
			{
				if (theInput.TrainingInput.DependentCategoryVariable == null)
				{
					net = new NeuralNet(NetType.NumericPredictorGrnn);
				}
				else
				{
					net = new NeuralNet(NetType.CategoryPredictorPnn);
				}
				net._BNSNetNumber = 1;
				ProcessNet(net, theInput, output, customUserSessionID);
			}

			// Both bounds are inclusive; the defaults of 2 to 6 give five MLFN nets.
			for (int nodeCount=theInput.MlfnMinNodeCount; nodeCount<=theInput.MlfnMaxNodeCount; nodeCount++)
			{
				// net still holds the previous candidate, even if that net was disposed. Its
				// _BNSStoppedDuringTraining flag, set from StopSearch in OnNetRaisedEventCheck,
				// ends the search.
				if (net!=null && net._BNSStoppedDuringTraining)
				{
					break;
				}
				if (theInput.TrainingInput.DependentCategoryVariable == null)
				{
					net = new NeuralNet(NetType.NumericPredictorMlfn);
				}
				else
				{
					net = new NeuralNet(NetType.CategoryPredictorMlfn);
				}
				
				if (theInput.TrainPnnOrGrnn)
				{
					// Numbers continue after the PNN or GRNN net. With min 2 and nodeCount 2 the
					// net is number 2 with a PNN or GRNN and number 1 without.
					net._BNSNetNumber = 1 + (1 + nodeCount - theInput.MlfnMinNodeCount);
				}
				else
				{
					net._BNSNetNumber = 1 + nodeCount - theInput.MlfnMinNodeCount;
				}
				net.Information.MlfnNumberOfNodesLayer1 = nodeCount;
				ProcessNet(net, theInput, output, customUserSessionID);
			}

			// No candidate finished training, so the caller gets no best net and the too-early
			// flag set.
			if (output.BestNet == null)
			{
				output._searchStoppedTooEarly = true;
			}

			return output;
		}

		/// <summary>
		/// Trains and tests one candidate and updates theOutput. It either keeps theNet as the new
		/// best or disposes of it, so each net that is not kept is disposed here.
		/// </summary>
		private void ProcessNet(NeuralNet theNet, BestNetSearchInput theInput, BestNetSearchOutput theOutput, string customUserSessionID)
		{
			TrainingOutput trainOut = null;
			TestingOutput testOut = null;
			
			theNet._BNSModeTraining = true;
			
			// Total net count for progress reporting, e.g. 2 to 6 nodes with PNN or GRNN gives 5 +
			// 1 = 6.
			theNet._BNSNetCount = (theInput.MlfnMaxNodeCount - theInput.MlfnMinNodeCount) + 1;
			if (theInput._trainPnnOrGrnn)
			{
				theNet._BNSNetCount = theNet._BNSNetCount + 1;
			}
			// Subscribing before TrainInternal lets every progress event of this net reach
			// OnNetRaisedEventCheck.
			theNet.TrainingProgressEvent += new TrainingProgressEventHandler(OnNetRaisedEventCheck);

			trainOut = theNet.TrainInternal(theInput.TrainingInput);
			
			if (trainOut.TrainingStoppedTooEarly)
			{
				theNet.Dispose();
				return; // Net is discarded because training did not finish
			}

			TestingInput testInput = null;
			if (theInput.TrainingInput.DependentCategoryVariable == null)
			{
				testInput = new TestingInput(TypeOfVariable.NumericVariable);
			}
			else
			{
				testInput = new TestingInput(TypeOfVariable.CategoryVariable);
			}
			testInput.IndependentVariables = theInput.TrainingInput.IndependentVariables;
			testInput.DependentVariable = theInput.TrainingInput.DependentVariable;
			// The test reuses the training input's variables; CheckInternal has already required
			// that these carry tag data.
			testOut = theNet.TestInternal(testInput, customUserSessionID);
			
			if (theOutput.BestNet == null)
			{
				// We have the first net
				theOutput._bestNet = theNet;
				theOutput._bestNetTrainingOutput = trainOut;
				theOutput._bestNetTestingOutput = testOut;
			}
			else
			{
				// Compare with the best net obtained so far:
				bool newBestNetFound = false;
				// Lower is better: RMS error for a numeric dependent variable, and percent of
				// wrong predictions for a category one. The comparison is strict, so on a tie the
				// earlier net stays the best.
				if (theInput.TrainingInput.DependentCategoryVariable == null)
				{
					// Dependent variable is numeric
					newBestNetFound = (testOut.RootMeanSquareError < theOutput._bestNetTestingOutput.RootMeanSquareError);
				}
				else
				{
					// Dependent variable is category
					newBestNetFound = (testOut.IncorrectCategoryPredictionsAsPercent < theOutput._bestNetTestingOutput.IncorrectCategoryPredictionsAsPercent);
				}
				
				if (newBestNetFound)
				{
					// The replaced best net is disposed, so only one candidate is held at any
					// time.
					theOutput._bestNet.Dispose();
					theOutput._bestNet = theNet;
					theOutput._bestNetTrainingOutput = trainOut;
					theOutput._bestNetTestingOutput = testOut;
				}
				else
				{
					theNet.Dispose();
				}
			}
		}
		
		/// <summary>
		/// Wraps each training progress event of a candidate into a BNSProgressEventArgs, raises
		/// BNSProgressEvent, and then applies the listener's stop flags to the net being trained.
		/// </summary>
		private void OnNetRaisedEventCheck(object sender, TrainingProgressEventArgs args)
		{
			BNSProgressEventArgs myArgs = new BNSProgressEventArgs();
			myArgs._bestRootMeanSquareError = args.BestRootMeanSquareError;
			myArgs._canStopAndGetUsableNet = args.CanStopAndGetUsableNet;
			myArgs._rootMeanSquareError = args.RootMeanSquareError;
			myArgs._trainingTime = args.TrainingTime;
			myArgs._trialCount = args.TrialCount;
			myArgs._netBeingTrained = (NeuralNet)sender;
			myArgs._netNumber = myArgs._netBeingTrained._BNSNetNumber;
			
			if (BNSProgressEvent != null)
			{
				BNSProgressEvent(this, myArgs);
			}

			// Either flag stops the current net. Only StopSearch marks the net so the node-count
			// loop in Search_Internal breaks.
			args.StopTraining = (myArgs._stopTraining || myArgs._stopSearch);
			myArgs._netBeingTrained._BNSStoppedDuringTraining = myArgs._stopSearch;
		}
		#endregion

		#region Public events
		public event BNSProgressEventHandler BNSProgressEvent;
		#endregion
	}
}
