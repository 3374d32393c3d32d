/*
 * Holds the settings for a best net search: the training input, whether a PNN or GRNN net is
 * tried, and the range of MLFN first-layer node counts. Check and CheckInternal validate these
 * settings before BestNetFinder uses them. Besides checking the settings, CheckInternal actually
 * trains a throwaway two-node MLFN for two trials on a copy of the input, so that the testing
 * check runs against a trained net. The case counts from the training check and the testing check
 * are summed into one CheckingOutput.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets 
{
	/// <summary>
	/// Implements the IBestNetSearchInput interface. Documentation on the object and its members: see interface file and/or docs.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class BestNetSearchInput : IBestNetSearchInput
	{
		#region Private/internal fields
		internal TrainingInput _trainingInput;
		internal bool _trainPnnOrGrnn;
		internal int _mlfnMinNodeCount;
		internal int _mlfnMaxNodeCount;
		#endregion

		#region Public interface		
		
		/// <summary>
		/// Defaults give one PNN or GRNN net plus MLFNs with 2 to 6 nodes, six nets in all.
		/// </summary>
		public BestNetSearchInput()
		{
			_trainPnnOrGrnn = true;
			_mlfnMinNodeCount = 2;
			_mlfnMaxNodeCount = 6;
		}
		
		public TrainingInput TrainingInput
		{
			get {return _trainingInput;} 
			set {_trainingInput = value;}
		}

		public bool TrainPnnOrGrnn 
		{
			get {return _trainPnnOrGrnn;}
			set {_trainPnnOrGrnn = value;}
		}
		
		public int MlfnMinNodeCount 
		{
			get {return _mlfnMinNodeCount;}
			set 
			{
				// Each setter checks only its own lower bound of 2. Whether min is at most max is
				// checked in CheckInternal, so the two can be set in any order.
				if (value<2)
				{
					throw new ArgumentException("Value of MlfnMinNodeCount property of BestNetSearchInput");
				}
				_mlfnMinNodeCount = value;
			}
		}

		public int MlfnMaxNodeCount 
		{
			get {return _mlfnMaxNodeCount;}
			set 
			{
				if (value<2)
				{
					throw new ArgumentException("Value of MlfnMaxNodeCount property of BestNetSearchInput");
				}
				_mlfnMaxNodeCount = value;
			}
		}

		public CheckingOutput Check()
		{
			NeuralGate.CheckPermission();
			return CheckInternal();
		}

		// The check behind the permission check of Check and BestNetFinder.Search.
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckingOutput CheckInternal()
		{
			CheckingOutput output = new CheckingOutput();
			if (_trainingInput == null)
			{
				output._errorReport = "No TrainingInput passed BestNetSearchInput object";
			}
			else if (_mlfnMinNodeCount>_mlfnMaxNodeCount)
			{
				output._errorReport = "Minimum number of nodes in MLF nets to be trained as part of Best Net Search > maximum number of nodes.";
			}
			else if (_trainingInput.IndependentVariables.TagVariable.Data == null)
			{
				output._errorReport = "Best Net Search requires cases to be tagged as training and testing cases; tags are missing.";
			}
			else if (!_trainingInput.StoppingConditions.StopAfterHours)
			{
				output._errorReport = "Time-based stopping condition (StopAfterHours) needs to be defined for Best Net Search.";
			}
			else
			{	// Now check the data:
				// The data is checked against an MLFN type matching the dependent variable, the
				// same family as the nets the search will train.
				NetType netTypeToCheckWith;
				if (_trainingInput.DependentCategoryVariable == null)
				{
					netTypeToCheckWith = NetType.NumericPredictorMlfn;
				}
				else
				{
					netTypeToCheckWith = NetType.CategoryPredictorMlfn;
				}

				NeuralNet net = null;
				CheckingOutput trainingCheckOutput = null;
				CheckingOutput testingCheckOutput = null;
				try
				{
					net = new NeuralNet(netTypeToCheckWith);
					trainingCheckOutput = _trainingInput.Check(net);

					if (trainingCheckOutput.Checks)
					{
						// The trial training works on a copy with its own stopping conditions (two
						// trials) and no dialog, so the caller's TrainingInput is left unchanged.
						TrainingInput dummyTrainInput = (TrainingInput)_trainingInput.Copy();
						dummyTrainInput.TrainingDialogShow = false;
						dummyTrainInput.StoppingConditions = new TrainingStoppingConditions();
						dummyTrainInput.StoppingConditions.StopAfterTrials = true;
						dummyTrainInput.StoppingConditions.StopAfterTrialsNumber = 2.0;
						net.Information.MlfnNumberOfNodesLayer1 = 2;
						// The result of this training is not read; it only gives the net a trained
						// state so testInput.Check can run.
						net.TrainInternal(dummyTrainInput);
						
						TestingInput testInput;
						if (_trainingInput.DependentCategoryVariable == null)
						{
							testInput = new TestingInput(TypeOfVariable.NumericVariable);
						}
						else
						{
							testInput = new TestingInput(TypeOfVariable.CategoryVariable);
						}
						testInput.IndependentVariables = _trainingInput.IndependentVariables;
						testInput.DependentVariable = _trainingInput.DependentVariable;
						testingCheckOutput = testInput.Check(net);
					}
				}
				finally
				{
					// The throwaway net is disposed even when a check or the trial training
					// throws.
					if (net!=null)
					{
						net.Dispose();
					}
				}

				// If the training check failed, the testing check never ran and testingCheckOutput
				// is null; the else-if keeps that null from being read.
				if (!trainingCheckOutput.Checks)
				{
					output._errorReport = "Best Net Search input not suitable for training purposes: " + trainingCheckOutput.ErrorReport;
				}
				else if (!testingCheckOutput.Checks)
				{
					output._errorReport = "Best Net Search input not suitable for testing purposes: " + testingCheckOutput.ErrorReport;
				}
				else
				{
					output._checks = true;
					// Every count adds the training and testing figures, e.g. 80 + 20 gives
					// CasesAll 100.
					output._casesAll = trainingCheckOutput.CasesAll + testingCheckOutput.CasesAll;
					output._casesWithMissingData = trainingCheckOutput.CasesWithMissingData + testingCheckOutput.CasesWithMissingData;
					output._casesWithProcedureTag = trainingCheckOutput.CasesWithProcedureTag + testingCheckOutput.CasesWithProcedureTag;
					output._casesWithProcedureTagAndMissingData = 
						trainingCheckOutput.CasesWithProcedureTagAndMissingData + testingCheckOutput.CasesWithProcedureTagAndMissingData;
				}
			}
			return output;
		}
		#endregion
	}
}
