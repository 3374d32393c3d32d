/*
 * Builds one predictive model on either of two paths and takes it through a train-once, then test
 * and predict lifecycle. One path drives a network through NeuralNetEngine text commands; the
 * other runs a stepwise linear regression in a native library. Train checks a copy of the input
 * and stores statistics and a copy of that input in _info. It then either feeds data to the
 * engine, with OnStopCheck applying stopping rules and reporting progress, or packs flat arrays
 * for a worker thread that the calling thread polls. Test and Predict need a successful training
 * run and reuse the stored training input for category lists and regression coefficients. Public
 * entries check permission or a session licence before calling internal versions, and Dispose
 * releases the engine and the loaded fitting library.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.IO;
using System.Windows.Forms;
using System.Threading;
using Galvator.DecisionTools.NeuralEngine;


namespace Galvator.DecisionTools.NeuralNets
{
   ///<summary><para>The NeuralNet class provides all of the capabilities of NeuralTools for the .NET Framework, without
   ///a graphical interface.  Initialize these objects by either training, or loading from a file.  You can train
   ///or predict from an opened NeuralNet object. Dispose of NeuralNet objects when you are done with them.</para></summary>
   ///<remarks><para>NeuralNets are resource-intensive objects. Be sure to Dispose() of these objects as soon as possible.</para></remarks>
   [ClassInterface(ClassInterfaceType.None)]
   [ComSourceInterfaces(typeof(NeuralNetEvents))]
   public sealed class NeuralNet : INeuralNet, IDisposable
   {
      #region Constants and member variables.

      /// <summary>
      /// Caps how many variables the native stepwise regression may use. A result is flagged as
      /// accelerated when the packed variable count exceeds it; for example, 1200 packed variables
      /// set _linearRegressionAccelerated to true.
      /// </summary>
      const int MAX_VARS_STEPWISE_REGRESSION = 1000;

      ///<summary>Subscribe to this event to receive real-time updates while training.</summary>
      public event TrainingProgressEventHandler TrainingProgressEvent;

      ///<summary>Subscribe to this event to receive real-time updates while performing linear regression.</summary>
      public event LRegressionProgressEventHandler LRegressionProgressEvent;

      /// <summary>
      /// Holds what Save writes and IsEqual compares: the net type, the hidden layer sizes, the
      /// training count, the session id and the copy of the training input. Regression coefficients
      /// are stored in that copy.
      /// </summary>
      internal NeuralNetInformation _info;
      /// <summary>
      /// Engine that trains and predicts for every net type except linear regression. It stays null
      /// for regression nets and is set to null by Dispose, which is why engine calls are guarded
      /// by a type check.
      /// </summary>
      internal NeuralNetEngine _nEngine;
      /// <summary>
      /// Progress dialog for the current run, or null. While it is set, OnStopCheck updates the
      /// dialog and does not raise TrainingProgressEvent.
      /// </summary>
      internal FormTraining _formTraining;
      /// <summary>
      /// Lowest RMS error seen in the current run. It starts at double.MaxValue so that the first
      /// usable value always replaces it, and it is what the error-change trackers and the dialog
      /// receive.
      /// </summary>
      internal double _bestTrainingRmsError;
      internal double _trialCountSoFar;
      /// <summary>
      /// Trackers for the stop-on-error-change rules, one fed with whole training minutes and one
      /// with zero-based trial indexes. Each is created only when its stopping condition is
      /// switched on, and only OnStopCheck uses them.
      /// </summary>
      internal ErrorChangeTracker _minuteErrorChangeTracker;
      internal ErrorChangeTracker _trialErrorChangeTracker;
      /// <summary>
      /// Latest stop request from the dialog button or from a TrainingProgressEvent subscriber,
      /// copied into the training output when the run ends.
      /// </summary>
      internal bool _trainingStoppedByUser;

      // Variables to keep track of time spent training, and frequency of stopcheck calls:
      internal DateTime _timeTrainingStarted;
      /// <summary>
      /// Time at which the once-per-second block of OnStopCheck last started.
      /// </summary>
      internal DateTime _timeEventProcessed;
      /// <summary>
      /// Minimum gap between those blocks; a gap has to exceed it strictly.
      /// </summary>
      internal TimeSpan _eventProcesssingInterval;
      /// <summary>
      /// Sum of the event-handling durations that are treated as pauses and subtracted from elapsed
      /// training time.
      /// </summary>
      internal TimeSpan _totalEventProcessingSpan;
      /// <summary>
      /// Only event handling that lasts longer than this counts as a pause; shorter handling stays
      /// part of training time.
      /// </summary>
      internal TimeSpan _maxEventProcessingSpanToDisregard;

      /// <summary>
      /// Checked copy of the caller's input, used only during a run; TrainInternal sets it to null
      /// once the case counts have been read from it.
      /// </summary>
      internal TrainingInput _workingCopyOfTrainingInput; // We will need the original input's properties

      /// <summary>
      /// One args object reused for every progress event; OnStopCheck overwrites its fields before
      /// each raise.
      /// </summary>
      internal TrainingProgressEventArgs _trainingProgressEventArgs;

      /// <summary>
      /// The first StopCheck callback of each run is ignored, and this flag records that it has
      /// already been seen; TrainInternal resets it before training.
      /// </summary>
      internal bool _ignoredFirstTimeEngineRaisedEvent;

      /// <summary>
      /// Set at the end of Dispose. IsEqual, Information, TrainInternal, TestInternal and
      /// PredictInternal test it and throw.
      /// </summary>
      internal bool _disposedOf;

      // Repeated training fields:
      internal bool _BNSModeTraining = false;
      /// <summary>
      /// Copies the dialog's _BNSSearchStopped flag after a run that showed the dialog. It is reset
      /// at the start of every TrainInternal call, so it never carries over from an earlier call.
      /// </summary>
      internal bool _BNSStoppedDuringTraining = false;
      internal int  _BNSNetNumber = 0;  // "Net number" here is current net being trained as part of BNS search.
      internal int  _BNSNetCount = 0;   // This is total number of nets to be tried

      /// <summary>
      /// Always returns true.
      /// </summary>
      internal bool InvariantNeuralNet()
      {
          return true;
      }

      ///<summary>Tests for whether another NeuralNet contains the same weights, specifications,
      ///and optimized variables.</summary>
      public bool IsEqual(NeuralNet net)
      {
         // Only the two _info objects are compared; engine state is not part of the comparison.
         if (_disposedOf)
         {
            throw new Exception("NeuralNet object disposed of");
         }
         return _info.IsEqual(net._info);
      }

      /// <summary>
      /// State shared between RunLinearRegression and the worker thread in
      /// LinearRegressionThreadMethod. Inputs are filled before the thread starts. The native call
      /// writes progress, R², coefficients and the return code, and the polling thread writes the
      /// stop flag. ResetRegressionVariables clears all of it except the library handle, which
      /// lasts until Dispose.
      /// </summary>
      int m_Regression_FitLibHandle = 0;
      /// <summary>
      /// Set in the worker's finally block. The polling loop in RunLinearRegression waits for it,
      /// so it must become true whether the native call returns or throws.
      /// </summary>
      bool m_Regression_CallReturned = false;
      bool m_Regression_CallThrewException = false;
      string m_Regression_CallExceptionText = "";
      DateTime m_Regression_TimeStarted = DateTime.Now;

      int m_Regression_ProgressIndicator = 0;
      /// <summary>
      /// Passed by reference to the native call. The polling loop sets it to 1 when a progress
      /// handler asks to stop, and the loop keeps waiting for the call to return.
      /// </summary>
      int m_Regression_StopFlag = 0;
      int m_Regression_NumVars = 0;
      int m_Regression_SampleSize = 0;
      double[] m_Regression_DepData = null;
      double[] m_Regression_IndepData = null;
      double[] m_Regression_Coeffs = null;
      double m_Regression_Rsquare = 0.0;
      int m_RegressionRC = 0;


      /// <summary>
      /// Win32 loader calls, with module handles kept as int. LoadLibrary puts the fitting library
      /// into the process by full path before its initializer is called, and FreeLibrary releases
      /// it in Dispose.
      /// </summary>
      [DllImport("kernel32", EntryPoint = "LoadLibraryA", SetLastError = true, CharSet = CharSet.Ansi, ExactSpelling = true)]
      private static extern int LoadLibrary(
      string lpLibFileName);

      [DllImport("kernel32", SetLastError = true, CharSet = CharSet.Ansi, ExactSpelling = true)]
      private static extern int FreeLibrary(
      int hLibModule);

      /// <summary>
      /// Native stepwise regression. indepData is laid out variable by variable, each block holding
      /// sampleSize values, and coeffs has numVars + 1 slots, the last of which is read back as the
      /// intercept. rsquare, progressIndicator and stopFlag are passed by reference so that the
      /// call can report progress and see a stop request while it runs.
      /// </summary>
      [DllImport("RskLib7_x86.dll", SetLastError = true, CharSet = CharSet.Ansi, ExactSpelling = true)]
      private static extern int RSK5_CalcDoubleArrayStepwiseRegressionNet(
      int numVars, 
      int sampleSize, 
      int maxVarsToUse, 
      [In,Out] double[] depData, 
      [In,Out] double[] indepData, 
      [In,Out] double[] coeffs, 
      ref double rsquare, 
      ref int progressIndicator, 
      ref int stopFlag);

      /// <summary>
      /// Initializer of the fitting library. Because PreserveSig is false, a failing HRESULT
      /// surfaces as an exception, which RunLinearRegression reports as a regression failure.
      /// </summary>
      [DllImport("FitLib7_x86.dll", EntryPoint = "FitLibInitializeLibrary", CharSet = CharSet.Unicode, PreserveSig = false)]
      private static extern void FitLibInitializeLibrary_X86();
      #endregion

      // We don't load the engine in this static constructor.  We only load it later, when needed, to avoid performance hit for NTDK users
      static NeuralNet()
      {
        // Runs once, before any NeuralNet member is used. It sets the engine's session name
        // through a static call without creating an engine, so nets that never train a network do
        // not pay for one.
        NeuralNetEngine.SessionNameSet("nnuser");
      }

      #region EventHandlers

      /// <summary>
      /// Creates this net's own engine, turns the engine's own progress output off and makes engine
      /// errors throw. It also routes the engine's StopCheck callbacks to OnStopCheck, which is
      /// where stopping rules and progress reporting run during TrainNetwork.
      /// </summary>
      internal void ConstructAndInitializeNeuralEngine()
      {
         _nEngine = new NeuralNetEngine();
         _nEngine.ExecuteCommand("PROGRESS OFF");
         _nEngine.ThrowExceptionsOnErrors();
         _nEngine.StopCheck += new StopCheckCallback(OnStopCheck);
      }

      private void InitializeNonSavedMembers()
      {
          // Settings that are not kept in _info, such as the one-second interval and the reusable
          // event args. Both constructors call this because OnStopCheck and the elapsed-time
          // figure depend on these values.
          _eventProcesssingInterval = new TimeSpan(0, 0, 1);  // One second
          _maxEventProcessingSpanToDisregard = new TimeSpan(0, 0, 1); // One second
          _trainingProgressEventArgs = new TrainingProgressEventArgs();
      }

      #endregion

      #region Constructors and Destructors
      internal NeuralNet()
      {
         // Leaves _info null and creates no engine, so both have to be set before any member that
         // dereferences them is used.
         this._info = null;

         InitializeNonSavedMembers();
      }

      ///<summary>Creates a new NeuralNet.</summary>
      ///<param name="typeOfNet">Specifies type of neural net.</param>
      public NeuralNet(NetType typeOfNet)
      {
         this._info = new NeuralNetInformation(typeOfNet);

         InitializeNonSavedMembers();

         // Don't need neural engine if doing linear regression
         if (typeOfNet != NetType.NumericPredictorLinearRegression)
         {
             // Linear regression nets never create an engine. Later code checks the net type
             // before touching _nEngine for this reason.
             ConstructAndInitializeNeuralEngine();
         }
      }

      ///<summary>Destructor for NeuralNet7.</summary>
      ~NeuralNet()
      {
         // Disposes the engine only when Dispose has not run. Dispose also takes the object off
         // the finalization queue, so this path is reached only for nets that were never disposed.
         if (_disposedOf)
         {
            return;
         }

         if (_nEngine != null)
         {
            _nEngine.Dispose();  // Since view tables cannot be shared, each net has its own instance of NeuralNetEngine
         }
      }

      /// <summary>
      /// Synchronized on the instance like Train, TrainInternal, Test, TestInternal, Predict and
      /// Save, so it cannot run in the middle of one of them called on another thread. A repeated
      /// call returns at once.
      /// </summary>
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      public void Dispose()
      {
          // Only dispose once
          if (_disposedOf)
          {
              return;
          }

          // The engine is null for regression nets.
          if (_nEngine != null)
          {
              _nEngine.Dispose();
          }
          _nEngine = null;

          // Releases the fitting library that a regression run loaded; it does nothing when no
          // handle is held.
          FreeFitLib();

          // Call GC.SuppressFinalize to take this object off the finalization queue and prevent finalization code from executing a second time.
          GC.SuppressFinalize(this);

          // Set last, so that an exception above leaves the object marked as not disposed and
          // Dispose can be called again.
          _disposedOf = true;
      }
      #endregion

      #region Progress

      /// <summary>
      /// Engine callback that runs on the training thread during TrainNetwork. Every call records
      /// the trial count and applies the trial-based rules. When more than a second has passed
      /// since the last time, it also applies the hour and minute rules and reports progress to the
      /// dialog or to TrainingProgressEvent. Setting args.StopTraining asks the engine to stop; the
      /// early returns skip reporting because training is ending anyway.
      /// </summary>
      private void OnStopCheck(Object sender, StopCheckEventArgs args)
         {
            double currentRmsError;
            int roundedNumberOfMinutes;
            DateTime timeNow;
            TimeSpan timeSinceLastProcessingEvent;
            TimeSpan durationThisEvent;

            // The first callback of a run is skipped entirely: it neither records the trial count
            // nor reports progress.
            if (!this._ignoredFirstTimeEngineRaisedEvent)
            {
                this._ignoredFirstTimeEngineRaisedEvent = true;
                return;
            }

            // Trial limit check follows. If DoNotAutoStopBeforeNetUsable is set, the stop waits
            // until the engine reports that it can stop with a usable net. For example, with a
            // limit of 100, reaching trial 100 before a usable net exists keeps training going
            // until a usable callback arrives.
            this._trialCountSoFar = args.TrialCount;

            // Stuff that's done at each stopcheck, but is lightning fast
            if ((this._workingCopyOfTrainingInput.StoppingConditions.StopAfterTrials) &&
               (args.TrialCount >= this._workingCopyOfTrainingInput.StoppingConditions.StopAfterTrialsNumber))
            {
               if ((!this._workingCopyOfTrainingInput.StoppingConditions.DoNotAutoStopBeforeNetUsable) ||
                  args.CanStopAndGetUsableNet)
               {
                  args.StopTraining = true;
                  return; // No need to do any more work than this; no need to display clickable dialog to user
               }
            }
            // Error figures are only tracked once a usable net exists. The trial tracker receives
            // the zero-based trial index and the best RMS so far, so it sees a series that never
            // rises.
            if (args.CanStopAndGetUsableNet)
            {
                // Converts Mse to RMS; an Mse of 0.04 gives 0.2.
                currentRmsError = Math.Sqrt(args.Mse);
                if (currentRmsError < this._bestTrainingRmsError)
                {
                    this._bestTrainingRmsError = currentRmsError;
                }
                if (this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterTrials)
                {
                   if (this._trialErrorChangeTracker.AddItemAndTellWhetherToStop((long)(args.TrialCount-1), this._bestTrainingRmsError))
                   {
                      args.StopTraining = true;
                   }
                }
            }

            // Stuff that we do only every second
            timeNow = DateTime.Now;
            // The interval comparison is strict, so this block runs at most about once a second
            // however often the engine calls back.
            timeSinceLastProcessingEvent = timeNow.Subtract(this._timeEventProcessed); 
            if (timeSinceLastProcessingEvent.CompareTo(this._eventProcesssingInterval) > 0)
            { // Only deal with this every second.

                // Records the start of the block before its work runs, so time spent handling an
                // event does not postpone the next block.
                this._timeEventProcessed = timeNow;

               // Hour limit, measured on training time with long event pauses removed. It follows
               // the same usable-net rule as the trial limit.
               if ((this._workingCopyOfTrainingInput.StoppingConditions.StopAfterHours) &&                
                   (this.TrainingDurationExcludingPauses.TotalHours > this._workingCopyOfTrainingInput.StoppingConditions.StopAfterHoursNumber))
               {
                  if ((!this._workingCopyOfTrainingInput.StoppingConditions.DoNotAutoStopBeforeNetUsable) ||
                     args.CanStopAndGetUsableNet)
                  {
                     args.StopTraining = true;
                     return; // No need to do any more work than this; no need to display clickable dialog to user
                  }
               }

               if (args.CanStopAndGetUsableNet)
               {
                   // Whole minutes of training, rounded down; 2.9 minutes gives 2.
                   roundedNumberOfMinutes = (int)Math.Floor(this.TrainingDurationExcludingPauses.TotalMinutes);
                   if ((this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterMinutes) &&
                      (this._minuteErrorChangeTracker.AddItemAndTellWhetherToStop(roundedNumberOfMinutes, this._bestTrainingRmsError)))
                   {
                       args.StopTraining = true;
                   }
               }

               #region Issue event
               // With no dialog, progress goes to TrainingProgressEvent subscribers through the
               // reused args object.
               if (this._formTraining == null)
               {
                   this._trainingProgressEventArgs._trainingTime = this.TrainingDurationExcludingPauses;
                   // Cleared before each raise so that a request left in the reused object from
                   // the previous event does not count again.
                   this._trainingProgressEventArgs.StopTraining = false;
                   this._trainingProgressEventArgs._canStopAndGetUsableNet = args.CanStopAndGetUsableNet;
                   this._trainingProgressEventArgs._trialCount = args.TrialCount;
                   if (args.CanStopAndGetUsableNet)
                   {
                       // A NaN Mse leaves the previous RMS value in the args unchanged.
                       if (!double.IsNaN(args.Mse))
                       {
                           this._trainingProgressEventArgs._rootMeanSquareError = Math.Sqrt(args.Mse);
                       }
                       this._trainingProgressEventArgs._bestRootMeanSquareError = this._bestTrainingRmsError;
                   }
                   else
                   {
                       // Before a usable net exists, both error values are reported as 0.
                       this._trainingProgressEventArgs._rootMeanSquareError = 0;
                       this._trainingProgressEventArgs._bestRootMeanSquareError = 0;
                   }

                   if (this.TrainingProgressEvent != null)
                   {
                       this.TrainingProgressEvent(this, this._trainingProgressEventArgs);
                   }

                   // A subscriber sets StopTraining to end the run. The same value is recorded as
                   // the user-stop result, so a later event that leaves it false overwrites it.
                   if (this._trainingProgressEventArgs._stopTraining)
                   {
                       args.StopTraining = true;
                   }
                   this._trainingStoppedByUser = this._trainingProgressEventArgs._stopTraining;
               }
               else
               {
                   // Set up the benchmarking and progress screens
                   this._formTraining.TimeElapsed = Utilities.TimeSpanToHoursMinutesSeconds(this.TrainingDurationExcludingPauses);
                   this._formTraining.TrialCount = args.TrialCount.ToString();

                   if (args.CanStopAndGetUsableNet)  // Otherwise we are unable to benchmark
                   {
                       // The dialog shows only the best RMS, in exponential notation.
                       this._formTraining.RmsString = String.Format("{0:e}", this._bestTrainingRmsError);
                       // Clears the dialog's stopping message once an error figure can be shown,
                       // unless StoppingMessageChanged is set.
                       if (!this._formTraining.StoppingMessageChanged)
                       {
                           this._formTraining.StoppingMessage = "";
                       }
                   }

                   // Pumps pending window messages on this thread, which the engine otherwise
                   // keeps busy. This lets the dialog repaint and lets its stop button register a
                   // click.
                   Application.DoEvents();

                   if (this._formTraining.StopTrainingClicked)
                   {
                       args.StopTraining = true;
                   }
                   this._trainingStoppedByUser = this._formTraining.StopTrainingClicked;
               }

               #endregion

               #region Disregard time spent inside event:
                // Time spent in this block. Only a duration above one second is added to the pause
                // total, so ordinary quick updates still count as training time. A handler that
                // blocks for 5 s adds 5 s, while one that takes 0.3 s adds nothing.
                durationThisEvent = DateTime.Now.Subtract(timeNow);
                if (durationThisEvent.CompareTo(this._maxEventProcessingSpanToDisregard) > 0)
                {
                    this._totalEventProcessingSpan = this._totalEventProcessingSpan.Add(durationThisEvent);
                }
                #endregion Disregard time spent inside event
            }           
         }

      /// <summary>
      /// Wall-clock time since the run started minus the accumulated long pauses. With 10 minutes
      /// elapsed and 30 s of long event handling, the result is 9.5 minutes.
      /// </summary>
      private TimeSpan TrainingDurationExcludingPauses
      {
         get
         {
            TimeSpan timeDifference;
            timeDifference = DateTime.Now.Subtract(this._timeTrainingStarted);
            return timeDifference.Subtract(this._totalEventProcessingSpan);
         }
      }


      #endregion

      #region Properties

      ///<summary>Information about this neural net.</summary>
      public NeuralNetInformation Information { get
         {
            if (_disposedOf)
            {
               throw new Exception("NeuralNet object disposed of");
            }
            return this._info;
         }
      }
      #endregion

      #region Training and Predicting
      ///<summary>Train this NeuralNet. Before calling, you must create and properly set a TrainingInput object.</summary>
      ///<param name="input">TrainingInput object, specifying data, options,
      ///and number of neurons for MLFN.</param>
      ///<returns>A TrainingOutput object containing training summary statistics.</returns>
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      public TrainingOutput Train(TrainingInput input)
      {
          // Permission is checked before any state changes; TrainInternal does the work.
          NeuralGate.CheckPermission();
          return TrainInternal(input);
      }

      // Training behind the permission check of the public entry (Train, BestNetFinder.Search).
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      internal TrainingOutput TrainInternal(TrainingInput input)
      {
          TrainingOutput trainingOutput = null;

          System.IO.FileInfo fileinfo = null;
          System.IO.FileStream fstr = null;
          
          this._BNSStoppedDuringTraining = false; // Might not go through repeated training, so make sure it gets initialized

          try
          {
              if (_disposedOf)
              {
                  throw new Exception("NeuralNet object disposed of");
              }

              // A net trains at most once. A second call throws instead of retraining, and so does
              // a call on a regression net that already trained successfully.
              if (_info._timesTrained > 0)
              {
                  throw new Exception("The neural net has already been trained, and cannot be trained again");
              }

              // MLFN types need the size of the first hidden layer; zero there means it was never
              // set.
              if ((this._info._typeOfNet == NetType.NumericPredictorMlfn) || (this._info._typeOfNet == NetType.CategoryPredictorMlfn))
              {
                  if (this._info._mlfnNumberOfNodesLayer1 == 0)
                  {
                      throw new Exception("The number of nodes in the first layer needs to be defined before training an MLFN net");
                  }
              }


              // Works on a copy so that the caller's input is left as it was. The copy keeps its
              // arrays through Check because _toProcessFlags and the case counts are used below.
              this._workingCopyOfTrainingInput = (TrainingInput)input.Copy();
              this._workingCopyOfTrainingInput._keepArraysAfterCheck = true;
              CheckingOutput checkingOutput = this._workingCopyOfTrainingInput.Check(this);
              // A failed check clears the stored training input before throwing, so no
              // half-prepared copy remains in _info.
              if (!checkingOutput.Checks)
              {
                  this._info._originalTrainingInput = null;
                  throw new Exception("The following problem encountered in training input: " +
                     checkingOutput.ErrorReport);
              }

              this._workingCopyOfTrainingInput._keepArraysAfterCheck = false;

              // Make sure the training stats are calculated and saved for future use.  Same for standardization.
              // Important to do this before trainindInput.CleanUpInformation()
              foreach (NumericVariable variable in this._workingCopyOfTrainingInput.IndependentVariables.NumericVariables)
              {
                  // Statistics use only the cases that Check flagged for processing.
                  variable.DetermineTrainingStatistics(this._workingCopyOfTrainingInput._toProcessFlags);
                  if (this._info._typeOfNet != NetType.NumericPredictorLinearRegression)
                  { // No standardization for LR
                      // Standardization values are computed when standardization is on for all
                      // numeric inputs or is forced on for this variable; regression nets skip
                      // this step.
                      if (this._workingCopyOfTrainingInput.StandardizeNumericVariables ||
                          variable.OverrideFalseStandardizationSetting)
                      {
                          variable.DetermineStandardizationMeanAndStdDevIfMissing(this._workingCopyOfTrainingInput._toProcessFlags);
                      }
                  }
              }
              // The dependent variable gets the same treatment only when it is numeric.
              if (this._workingCopyOfTrainingInput._dependentVariable.GetVariableType() == TypeOfVariable.NumericVariable)
              {
                  NumericVariable variable = (NumericVariable)this._workingCopyOfTrainingInput._dependentVariable;
                  variable.DetermineTrainingStatistics(this._workingCopyOfTrainingInput._toProcessFlags);
                  if (this._info._typeOfNet != NetType.NumericPredictorLinearRegression)
                  {  // No standardization for LR
                      if (this._workingCopyOfTrainingInput.StandardizeNumericVariables ||
                          variable.OverrideFalseStandardizationSetting)
                      {
                          variable.DetermineStandardizationMeanAndStdDevIfMissing(this._workingCopyOfTrainingInput._toProcessFlags);
                      }
                  }
              }


              // The copy kept in _info has its check information cleaned up and FreeData called on
              // it. It has to exist before RunLinearRegression, which writes coefficients and the
              // intercept into it; Test and Predict read it later.
              this._info._originalTrainingInput = _workingCopyOfTrainingInput.Copy();
              this._info._originalTrainingInput.CleanUpInfoStoredDuringCheck();
              this._info._originalTrainingInput.FreeData();

              // Both branches fill this output. Regression failures are recorded in it instead of
              // being thrown.
              trainingOutput = new TrainingOutput();
              if (this._info._typeOfNet == NetType.NumericPredictorLinearRegression)
              {
                  RunLinearRegression(this._workingCopyOfTrainingInput, trainingOutput);
              }
              else
              {
                  #region Specify training data with NeuralNetEngine messages to be passed off to it

                  // A category predictor passes all training data in one call. A numeric predictor
                  // passes inputs and output separately and then builds the set with CUMULATE
                  // TRAINING SET.
                  if (Utilities.IsCategoryPredictor(this._info._typeOfNet))
                  {
                      this._workingCopyOfTrainingInput.PassTrainingDataToNeuralEngineUsedAsCategoryPredictor(this._nEngine);
                  }
                  else
                  {
                      this._workingCopyOfTrainingInput.PassIndependentVariablesToNeuralEngineUsedAsNumericPredictor(this._nEngine, this._workingCopyOfTrainingInput);
                      this._workingCopyOfTrainingInput.PassDependentVariableToNeuralEngineUsedAsNumericPredictor(this._nEngine, this._workingCopyOfTrainingInput);

                      this._nEngine.ExecuteCommand("CUMULATE TRAINING SET");
                      // No need to send input or output lists here, because PassIndepedentVars... sends them already
                  }


                  #endregion

                  #region Adjust other training settings

                  // Specify to the engine what type of a net we are constructing
                  if (Utilities.IsMlfnNet(this._info._typeOfNet))
                  {

                      // MLFN model with one or two hidden layers; the second layer's size is sent
                      // only when it is positive.
                      this._nEngine.ExecuteCommand("NETWORK MODEL = MLFN");
                      this._nEngine.ExecuteCommand("MLFN HID 1 = " + this._info._mlfnNumberOfNodesLayer1.ToString());
                      if (this._info._mlfnNumberOfNodesLayer2 > 0)
                      {
                          this._nEngine.ExecuteCommand("MLFN HID 2 = " + this._info._mlfnNumberOfNodesLayer2.ToString());
                      }
                  }
                  else // Not a MLFN
                  {
                      // Other net types get the SEPVAR model, sigma bounds of 0.01 and 15 with 30
                      // tries, and accuracy 4 for category or 3 for numeric predictors.
                      this._nEngine.ExecuteCommand("SIGMA LOW = 0.01");
                      this._nEngine.ExecuteCommand("SIGMA HIGH = 15.0");
                      this._nEngine.ExecuteCommand("SIGMA TRIES = 30");

                      this._nEngine.ExecuteCommand("NETWORK MODEL = SEPVAR");

                      if (Utilities.IsCategoryPredictor(this.Information.NetType))
                      {
                          this._nEngine.ExecuteCommand("ACCURACY = 4");
                      }
                      else
                      { // Numeric Predictor
                          this._nEngine.ExecuteCommand("ACCURACY = 3");
                      }
                      this._nEngine.ExecuteCommand("REFINE = 0");
                  }

                  // Specify when to allow training to stop
                  this._nEngine.ExecuteCommand("ALLOWABLE ERROR = 0.0");

                  // Specify some prediction settings:
                  if (!Utilities.IsMlfnNet(this._info._typeOfNet))
                  { // MLFN's don't have ACCURACY and REFINE options

                      if (Utilities.IsCategoryPredictor(this.Information.NetType))
                      {
                          this._nEngine.ExecuteCommand("ACCURACY = 4");
                      }
                      else
                      { // Numeric Predictor
                          this._nEngine.ExecuteCommand("ACCURACY = 3");
                      }
                      this._nEngine.ExecuteCommand("REFINE = 0");
                  }

                  // Initialize some variables that are specific to the training run:
                  this._bestTrainingRmsError = double.MaxValue;
                  // Together with the best-RMS reset above, this is per-run state that OnStopCheck
                  // reads. All of it has to be set before TrainNetwork starts calling back.
                  this._trialCountSoFar = 0.0;

                  if (this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterMinutes)
                  {
                      // The minute count is rounded up for the tracker, so 2.5 minutes becomes 3.
                      this._minuteErrorChangeTracker = new ErrorChangeTracker((int)Math.Ceiling(this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterMinutesNumber),
                         this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterMinutesPercent);
                  }

                  if (this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterTrials)
                  {
                      this._trialErrorChangeTracker = new ErrorChangeTracker(this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterTrialsNumber,
                         this._workingCopyOfTrainingInput.StoppingConditions.StopOnErrorChangeAfterTrialsPercent);
                  }

                  this._trainingStoppedByUser = false;
                  // Both clocks start now and the pause total starts at zero.
                  // TrainingDurationExcludingPauses therefore counts from here, and the first
                  // once-a-second block comes more than a second later.
                  this._timeTrainingStarted = DateTime.Now;
                  this._timeEventProcessed = DateTime.Now;
                  this._totalEventProcessingSpan = new TimeSpan(0, 0, 0);
                  this._ignoredFirstTimeEngineRaisedEvent = false;

                  // When the dialog is shown, OnStopCheck reports to it instead of raising
                  // TrainingProgressEvent.
                  if (this._workingCopyOfTrainingInput.TrainingDialogShow)
                  {
                      this._formTraining = new FormTraining(this, this._workingCopyOfTrainingInput);
                      this._formTraining.ShowMe();
                  }
                  #endregion

                  #region Train the network

                  // Start the actual training
                  this._info._trainingInProgressFlag = true;

                  // Blocks until training ends, and OnStopCheck runs on this thread during the
                  // call; the in-progress flag set above is cleared in finally. Only a true result
                  // counts as trained and gives the net a new 20-character session id. False marks
                  // the output as stopped too early and leaves _timesTrained as it was, so Test
                  // and Predict keep refusing the net.
                  if (_nEngine.TrainNetwork("THE_NETWORK"))
                  {
                      trainingOutput.TrainingStoppedTooEarlySet(false);
            
                      _info._timesTrained++;
                      _info._guidOfLastTrainingSession = Utilities.Get20CharacterGuid();
                  }
                  else
                  { // Assume could not train network using fewer than 20 rows of data.
                      trainingOutput.TrainingStoppedTooEarlySet(true);
                  }

                  #endregion

                  // Copies the dialog's search-stopped flag before the dialog is hidden and
                  // released.
                  if (this._workingCopyOfTrainingInput.TrainingDialogShow)
                  {
                      this._BNSStoppedDuringTraining = this._formTraining._BNSSearchStopped;
                      this._formTraining.Hide();
                      this._formTraining = null;
                  }

                  // Empties the engine's input, output and training lists, and the class list for
                  // category predictors. Later Test and Predict calls then start from empty lists
                  // and use the network named THE_NETWORK.
                  this._nEngine.ExecuteCommand("CLEAR INPUT LIST");
                  this._nEngine.ExecuteCommand("CLEAR OUTPUT LIST");
                  this._nEngine.ExecuteCommand("CLEAR TRAINING SET");
                  if (Utilities.IsCategoryPredictor(this._info._typeOfNet))
                  {
                      this._nEngine.ExecuteCommand("CLEAR CLASSES");
                  }


                  // The reported training time excludes long event pauses, the same figure the
                  // hour rule uses.
                  trainingOutput._trainingTime = this.TrainingDurationExcludingPauses;
                  trainingOutput.TrainingStoppedByUserSet(this._trainingStoppedByUser);
                  trainingOutput.TrialCountSet(this._trialCountSoFar);

          
              }// LINEAR REGRESSION VS NEURAL NETWORK

              // Case counts come from Check on the working copy and are filled for both branches.
              trainingOutput._casesProcessed = this._workingCopyOfTrainingInput._toProcessCount;
              trainingOutput._casesWithMissingData = this._workingCopyOfTrainingInput._casesWithMissingData;
              trainingOutput._casesAll = this._workingCopyOfTrainingInput._casesAll;
              trainingOutput._casesWithProcedureTag = this._workingCopyOfTrainingInput._casesWithProcedureTag;
              trainingOutput._casesWithProcedureTagAndMissingData = this._workingCopyOfTrainingInput._casesWithProcedureTagAndMissingData;
              // The working copy is dropped once its counts are read. OnStopCheck reads this
              // field, so the field is valid only during a run.
              this._workingCopyOfTrainingInput.CleanUpInfoStoredDuringCheck();
              this._workingCopyOfTrainingInput = null;
          }
          finally
          {
              // Runs even when training throws, so the in-progress flag never stays set.
              this._info._trainingInProgressFlag = false;
              if (fstr != null) fstr.Close();

              if ((fileinfo != null) && (fileinfo.Exists))
              {
                  fileinfo.Delete();
              }
          }
          return trainingOutput;

      }

      /// <summary>
      /// Dummy-codes category inputs and packs every processed case into flat arrays. The native
      /// stepwise regression then runs on a worker thread while this thread polls every 500 ms for
      /// progress and stop requests, and the return code is mapped into p_TrainingOutput.
      /// Exceptions are caught and reported in the output, not thrown. Only on success are the
      /// coefficients and intercept written into _info._originalTrainingInput and the net counted
      /// as trained.
      /// </summary>
      private void RunLinearRegression(TrainingInput p_WorkingCopyOfTrainingInput, TrainingOutput p_TrainingOutput)
      {
          NumericVariable numVar = null;
          CategoryVariable catVar = null;
          int i = 0;
          int j = 0;
          int k = 0;
          int m_Regression_Index = 0;
          int h;
          string curCatName = "";

          ResetRegressionVariables();
          this.m_Regression_TimeStarted = DateTime.Now;
          Thread newStackThread = null;
          try
          {
                // Each numeric input is one regression variable, and each category input adds one
                // 0/1 variable per valid category except the last. Two numeric inputs and a
                // category with 3 valid categories give 2 + 2 = 4 variables.
                this.m_Regression_NumVars = p_WorkingCopyOfTrainingInput.IndependentVariables.NumericVariables.Count;
                foreach (CategoryVariable curCatVar in p_WorkingCopyOfTrainingInput.IndependentVariables.CategoryVariables)
                {
                    this.m_Regression_NumVars += (curCatVar.ValidCategories.Count - 1); // -1 is important
                }

                // There must be more processed cases than variables: with 4 variables, 4 cases
                // throw and 5 are accepted.
                if (p_WorkingCopyOfTrainingInput._toProcessCount <= this.m_Regression_NumVars)
                {
                    throw new Exception("Unable to perform linear regression, because there are too few data points.");
                }

                // One value per case for the dependent variable, cases times variables for the
                // inputs, and one extra coefficient slot for the intercept. 5 cases and 4
                // variables give arrays of 5, 20 and 5.
                this.m_Regression_DepData = new double[p_WorkingCopyOfTrainingInput._toProcessCount];
                this.m_Regression_IndepData = new double[(p_WorkingCopyOfTrainingInput._toProcessCount) * (this.m_Regression_NumVars)];
                this.m_Regression_Coeffs = new double[this.m_Regression_NumVars + 1];

                #region Load data for RskLib RSK_CalcDoubleArrayStepwiseRegressionNet
                numVar = p_WorkingCopyOfTrainingInput.DependentNumericVariable;
                // Only cases flagged in _toProcessFlags are copied. The flag index is relative to
                // RealIndexStart, and j counts the packed cases.
                for (int curIndex = numVar.RealIndexStart; curIndex <= numVar.RealIndexStop; curIndex++)
                {
                    if (p_WorkingCopyOfTrainingInput._toProcessFlags[curIndex - numVar.RealIndexStart])
                    {
                        this.m_Regression_DepData[j] = numVar.Data[curIndex];
                        j++;
                    }
                }

                // Inputs are packed one variable at a time: all processed cases of the first
                // numeric variable, then the next, with k running across every block, category
                // blocks included.
                for (i = 0; i < p_WorkingCopyOfTrainingInput.IndependentVariables.NumericVariables.Count; i++)
                {
                    numVar = p_WorkingCopyOfTrainingInput.IndependentVariables.NumericVariables[i];
                    for (int curIndex = numVar.RealIndexStart; curIndex <= numVar.RealIndexStop; curIndex++)
                    {
                        if (p_WorkingCopyOfTrainingInput._toProcessFlags[curIndex - numVar.RealIndexStart])
                        {
                            this.m_Regression_IndepData[k] = numVar.Data[curIndex];
                            k++;
                        }
                    }
                }
                for (i = 0; i < p_WorkingCopyOfTrainingInput.IndependentVariables.CategoryVariables.Count; i++)
                {
                    catVar = p_WorkingCopyOfTrainingInput.IndependentVariables.CategoryVariables[i];
                    for (h = 0; h < catVar.ValidCategories.Count - 1; h++) // -1 is important.  Create one less variables than there are cats, 
                        // because, after specifying most, the last will be deturemined by summing to the constant of one.
                    {
                        // For each category except the last, each processed case gets 1.0 when its
                        // value matches the category name, ignoring case, and 0.0 otherwise.
                        // Values A, C, B with categories A, B, C give the block 1,0,0 for A and
                        // 0,0,1 for B.
                        curCatName = catVar.ValidCategories[h].Name;
                        for (int curIndex = catVar.RealIndexStart; curIndex <= catVar.RealIndexStop; curIndex++)
                        {
                            if (p_WorkingCopyOfTrainingInput._toProcessFlags[curIndex - catVar.RealIndexStart])
                            {
                                if (string.Compare(catVar.Data[curIndex], curCatName, true, GlobalItems.StringComparisonCulture) == 0)
                                {
                                    this.m_Regression_IndepData[k] = 1.0;
                                }
                                else
                                {
                                    this.m_Regression_IndepData[k] = 0.0;
                                }
                                k++;
                            }
                        }
                    }
                }

                #endregion

                #region Call RSK5_CalcDoubleArrayStepwiseRegressionNet using FitLib7.dll and RskLib7_x86.dll )

                // The library is loaded from the system directory by full path before its
                // initializer is called. The handle is kept until Dispose frees it.
                string sGalvatorSystemFolder = Utilities.GetGalvatorSystemDirectory();
                string sDllWithPath = sGalvatorSystemFolder + "\\FitLib7_x86.dll";

                m_Regression_FitLibHandle = LoadLibrary(sDllWithPath);
                if (m_Regression_FitLibHandle == 0)
                    throw new Exception("Could not load FitLib.dll");

                // Runs on this thread after the load; a failure throws and becomes a regression
                // failure message.
                FitLibInitializeLibrary_X86();

                this.m_Regression_SampleSize = p_WorkingCopyOfTrainingInput._toProcessCount;

                // call regression function on separate thread to allow GUI responsiveness while waiting
                LRegressionProgressEventArgs args = new LRegressionProgressEventArgs();

                // The native call runs on its own thread so that this thread can keep raising
                // progress events. The shared fields carry the inputs, results and stop flag
                // between the two threads.
                newStackThread = new Thread(new ThreadStart(LinearRegressionThreadMethod));
                newStackThread.Start();     // kick off regression calc on new stack thread

                // let the regression calc occur on different thread, polling every 500 msec for
                // regression progress and inspecting args.StopTraining

                while (!this.m_Regression_CallReturned)
                {
                    // The loop runs until the worker's finally block sets
                    // m_Regression_CallReturned, whether the call returned or threw. Each pass
                    // waits 500 ms and then reports the percentage the native call wrote and the
                    // elapsed time.
                    Thread.Sleep(500);     // give regression calc time to execute for half-second

                    // notify UI client
                    args._percentDone = this.m_Regression_ProgressIndicator;
                    args._stopTraining = false;
                    args._elapsedTime = DateTime.Now.Subtract(this.m_Regression_TimeStarted);
                    if (LRegressionProgressEvent != null)
                    {
                        LRegressionProgressEvent(this, args);
                    }
                    // A stop request sets the flag that the native call holds by reference; the
                    // loop keeps waiting for the call to return.
                    if (args._stopTraining)
                    {
                        this.m_Regression_StopFlag = 1;  // signal DLL to quit
                    }
                } //while
                

                // An exception from the native call is recorded as a failure. Otherwise return
                // code 0 means success, so R² and the accelerated flag are set.
                if (this.m_Regression_CallThrewException)
                {
                    p_TrainingOutput._linearRegressionFailed = true;
                    p_TrainingOutput._linearRegressionFailureMessage = this.m_Regression_CallExceptionText;
                }
                else
                {
                    if (this.m_RegressionRC == 0)
                    {
                        p_TrainingOutput._linearRegressionRSquare = this.m_Regression_Rsquare;
                        p_TrainingOutput._linearRegressionAccelerated = (this.m_Regression_NumVars > MAX_VARS_STEPWISE_REGRESSION);
                    }
                }
                // Return codes: 1 is out of memory; 2 is a user stop that still gives R² and
                // coefficients; 3 is a user stop with no usable result; any other positive code is
                // a generic failure.
                if (this.m_RegressionRC == 1)
                {
                    p_TrainingOutput._linearRegressionFailed = true;
                    p_TrainingOutput._linearRegressionFailureMessage = "Out of memory error while performing linear regression.";
                }
                else if (this.m_RegressionRC == 2)
                {
                    p_TrainingOutput._trainingStoppedByUser = true;
                    p_TrainingOutput._linearRegressionRSquare = this.m_Regression_Rsquare;
                    p_TrainingOutput._linearRegressionAccelerated = (this.m_Regression_NumVars > MAX_VARS_STEPWISE_REGRESSION);
                }
                else if (this.m_RegressionRC == 3)
                {
                    p_TrainingOutput._trainingStoppedByUser = true;
                    p_TrainingOutput._trainingStoppedTooEarly = true;
                }
                else if (this.m_RegressionRC > 0)
                {
                    p_TrainingOutput._linearRegressionFailed = true;
                    p_TrainingOutput._linearRegressionFailureMessage = "Linear regression failed with return code " + m_RegressionRC.ToString();
                }

                #endregion
            }
            catch (Exception except)
            {
                // An exception during packing, library loading or polling becomes a failure
                // message, so the call returns to TrainInternal normally.
                p_TrainingOutput._linearRegressionFailed = true;
                p_TrainingOutput._linearRegressionFailureMessage = except.Message;
            }
            finally
            {
                try
                {
                    // Coefficients are stored unless the run failed or stopped too early, so code
                    // 2 still stores them. They are read in packing order: numeric inputs, then
                    // each category but the last, then the intercept at index
                    // m_Regression_NumVars.
                    if ((!p_TrainingOutput._linearRegressionFailed) && (!p_TrainingOutput._trainingStoppedTooEarly))
                    {
                        #region Store coefficient information
                        for (i = 0; i < _info._originalTrainingInput.IndependentVariables.NumericVariables.Count; i++)
                        {
                            numVar = _info._originalTrainingInput.IndependentVariables.NumericVariables[i];
                            numVar._linearRegressionCoefficient = m_Regression_Coeffs[m_Regression_Index];
                            m_Regression_Index++;
                        }
                        for (i = 0; i < _info._originalTrainingInput.IndependentVariables.CategoryVariables.Count; i++)
                        {
                            catVar = this._info._originalTrainingInput.IndependentVariables.CategoryVariables[i];
                            for (h = 0; h < catVar.ValidCategories.Count - 1; h++) // -1 - ignore the last, orig needs one less than #cats,
                            {
                                catVar.ValidCategories[h]._linearRegressionCoefficient =
                                    this.m_Regression_Coeffs[m_Regression_Index];
                                m_Regression_Index++;
                            }
                        }
                        // The intercept is the extra slot after the variable coefficients; with 4
                        // variables it is m_Regression_Coeffs[4].
                        TrainingInput pTrainingInput = (TrainingInput)this._info._originalTrainingInput; //converts to TrainingInput
                        pTrainingInput._linearRegressionIntercept = this.m_Regression_Coeffs[m_Regression_Index];

                        // This is the only place a regression net counts as trained and gets a
                        // session id.
                        this._info._timesTrained++;
                        this._info._guidOfLastTrainingSession = Utilities.Get20CharacterGuid();

                        #endregion
                    }
                }
                catch (Exception except)
                {
                    // A failure while storing coefficients is also reported in the output, and the
                    // net stays untrained.
                    p_TrainingOutput._linearRegressionFailed = true;
                    p_TrainingOutput._linearRegressionFailureMessage = except.Message;
                }
                finally
                {
                    // The training time covers the whole method. Resetting the shared state
                    // releases the arrays and gives the next run clean flags.
                    p_TrainingOutput._trainingTime = DateTime.Now.Subtract(this.m_Regression_TimeStarted);
                    ResetRegressionVariables();
                }
            }
      }

      /// <summary>
      /// Frees the library handle if one is held and zeroes it, so a second call does nothing.
      /// Exceptions are swallowed so that Dispose can finish.
      /// </summary>
      private void FreeFitLib()
      {
          try
          {  
              if (m_Regression_FitLibHandle != 0)
              {
                  FreeLibrary(m_Regression_FitLibHandle);
                  m_Regression_FitLibHandle = 0;
              }
          }
          catch
          { }
      }

      /// <summary>
      /// Clears every field shared with the worker thread except the library handle. It is called
      /// at the start and at the end of each regression run.
      /// </summary>
      private void ResetRegressionVariables()
      {
          this.m_Regression_CallReturned = false;
          this.m_Regression_CallThrewException = false;
          this.m_Regression_CallExceptionText = "";
          this.m_Regression_ProgressIndicator = 0;
          this.m_Regression_StopFlag = 0;
          this.m_Regression_NumVars = 0;
          this.m_Regression_SampleSize = 0;
          this.m_Regression_DepData = null;
          this.m_Regression_IndepData = null;
          this.m_Regression_Coeffs = null;
          this.m_Regression_Rsquare = 0.0;
          this.m_RegressionRC = 0;
      }

      /// <summary>
      /// Worker thread body. Any exception is recorded instead of escaping the thread, and
      /// m_Regression_CallReturned is set in finally so that the polling loop always ends.
      /// </summary>
      private void LinearRegressionThreadMethod()
      {
        try
        {
            this.m_RegressionRC = RSK5_CalcDoubleArrayStepwiseRegressionNet(this.m_Regression_NumVars,
                this.m_Regression_SampleSize,
                MAX_VARS_STEPWISE_REGRESSION,
                this.m_Regression_DepData,
                this.m_Regression_IndepData,
                this.m_Regression_Coeffs,
                ref this.m_Regression_Rsquare,
                ref this.m_Regression_ProgressIndicator,
                ref this.m_Regression_StopFlag);
        } // try
        catch (Exception except)
        {
            this.m_Regression_CallThrewException = true;
            this.m_Regression_CallExceptionText = except.Message;
        } // catch
        finally
        {
            this.m_Regression_CallReturned = true;
        }
      }

        /// <summary>Test/cross-validate this NeuralNet. Input should specify variables with data not used for
        /// training (get counted sepearetly for counts of data used for training, tested, or both tested and used for training)</summary>
        /// <param name="input">TestingInput object, which specifies the data.</param>
        /// <returns>A TestingOutput object containing summary cross-validation statistics.</returns>
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      public TestingOutput Test(TestingInput input)
      {
            // Permission is checked first; TestInternal does the work.
            NeuralGate.CheckPermission();
            return TestInternal(input);
      }

      // Testing behind the permission check of the public entry (Test, BestNetFinder.Search).
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      internal TestingOutput TestInternal(TestingInput input)
      {
            // Predicts the checked test cases through PredictInternal and compares the predictions
            // with the test input's dependent values. Category nets get a classification matrix
            // and a mismatch percentage. Numeric nets get RMS error, mean absolute error and the
            // standard deviation of the absolute errors, skipping cases where either value is
            // missing.
            TestingOutput testingOutput = null;

            if (_disposedOf)
            {
                throw new Exception("NeuralNet object disposed of");
            }

            if (_info._timesTrained == 0)
            {
                throw new Exception("The neural net cannot be tested/used to predict, since it hasn't been trained.");
            }

            // The input is copied and checked, and Check supplies the case counts copied below.
            TestingInput inputToTest = (TestingInput)input.Copy();
            CheckingOutput checkingOutput = inputToTest.Check(this);
            if (!checkingOutput.Checks)
            {
                throw new Exception("Invalid input: " + checkingOutput.ErrorReport);
            }
            
            testingOutput = new TestingOutput();
            testingOutput._casesProcessed = inputToTest._toProcessCount;
            testingOutput._casesWithMissingData = inputToTest._casesWithMissingData;
            testingOutput._casesAll = inputToTest._casesAll;
            testingOutput._casesWithProcedureTag = inputToTest._casesWithProcedureTag;
            testingOutput._casesWithProcedureTagAndMissingData = inputToTest._casesWithProcedureTagAndMissingData;

            PredictionInput p = new PredictionInput();
            p.IndependentVariables = inputToTest.IndependentVariables;
            // When the tag variable has data, the testing tag is used as the prediction tag, so
            // the cases chosen for testing are the ones predicted.
            if (p.IndependentVariables.TagVariable.Data != null)
            {   // Should skip calulating TagPrediction, unless there actually is a TagVariable

                p.IndependentVariables.TagVariable.TagPrediction = p.IndependentVariables.TagVariable.TagTesting;
            }
            // Calls PredictInternal directly, so there is no second permission check and the
            // probabilities are kept.
            PredictionOutput predictionForCV = this.PredictInternal(p);

            // Calculate statistics
            if (Utilities.IsCategoryPredictor(this.Information.NetType))
            {
                testingOutput._rootMeanSquareError = double.NaN;
                testingOutput._meanAbsoluteError = double.NaN;
                testingOutput._standardDeviationOfAE = double.NaN;

                // The matrix is built from the categories stored at training time.
                testingOutput._classificationMatrix = new ClassificationMatrix((
                    (CategoryVariable)this._info._originalTrainingInput._dependentVariable).ValidCategories);

                int countOfCases = 0;
                int countOfErrors = 0;
                String actualCat = null;
                String predictedCat = null;

                CategoryVariable dependentInput = (CategoryVariable)inputToTest.DependentVariable;
                CategoryVariable dependentOutput = (CategoryVariable)predictionForCV.DependentVariable;

                // Prediction arrays start at 0, while the input's data may begin at
                // DataIndexStart; curIndex + i lines the two up. With DataIndexStart 10,
                // prediction 0 is compared with input element 10.
                int curIndex = 0;
                if (dependentInput.DataIndexStart > -1)
                {
                    curIndex = dependentInput.DataIndexStart;
                }

                for (int i = 0; i < dependentOutput.Data.Length; i++)
                {
                    // An empty string counts as missing and the case is skipped, whichever side it
                    // is on.
                    if ((dependentOutput.Data[i].Length > 0) && // Don't count missing predictiond
                        (dependentInput.Data[curIndex + i].Length > 0)) // Don't count missing data ininput
                    {
                        countOfCases++;

                        actualCat = dependentInput.Data[curIndex + i];
                        predictedCat = dependentOutput.Data[i];
                        // countOfErrors is incremented on a case-insensitive match, so it actually
                        // counts correct predictions.
                        if (string.Compare(actualCat, predictedCat, true, GlobalItems.StringComparisonCulture) == 0)
                        {
                            countOfErrors++;
                        }

                        // Updates the counts for the actual category, the predicted category and
                        // their pair in the matrix.
                        testingOutput._classificationMatrix._countsForActualCategories[actualCat].IncrementTestingOutputCounter();
                        testingOutput._classificationMatrix._countsForPredictedCategories[predictedCat].IncrementTestingOutputCounter();
                        ((VariableCategories)(testingOutput._classificationMatrix._countsForActualPredictedCombinations[actualCat]))[predictedCat].IncrementTestingOutputCounter();
                    } // Check for missing data
                }


                // 100 minus the match percentage gives the percentage of mismatches: 45 matches
                // out of 50 cases give 100 - 90 = 10.
                testingOutput._incorrectCategoryPredictionsAsPercent = 100.0 - (100.0 * ((double)countOfErrors / (double)countOfCases));
            }
            else
            {

                // Numeric nets have no category error figure.
                testingOutput._incorrectCategoryPredictionsAsPercent = double.NaN;

                double cumSumSquaredErrors = 0;
                double cumSumErrors = 0;
                int countErrors = 0;

                // predictedVar holds the test input's dependent values and actualVar holds the
                // predictions; the names are the other way round.
                NumericVariable predictedVar = (NumericVariable)inputToTest.DependentVariable;
                NumericVariable actualVar = (NumericVariable)predictionForCV.DependentVariable;

                int curOrigIndex = 0;
                if (predictedVar.DataIndexStart > -1)
                {
                    curOrigIndex = predictedVar.DataIndexStart;
                }


                // The first pass sums squared and absolute errors over cases where neither value
                // is missing.
                for (int i = 0; i < actualVar.Data.Length; i++)
                {
                    if ((NumericVariable.IsMissingDataValue(actualVar.Data[i])) || // Don't count missing predictions
                        NumericVariable.IsMissingDataValue(predictedVar.Data[curOrigIndex + i]))    // Don't count missing input
                    {
                          // Then we are missing either input or output
                          // Skip it
                        continue; 
                    }


                    // Now for the usual calculations:

                    cumSumSquaredErrors += Math.Pow(actualVar.Data[i] - predictedVar.Data[curOrigIndex + i], 2);
                    cumSumErrors += Math.Abs(actualVar.Data[i] - predictedVar.Data[curOrigIndex + i]);
                    countErrors++;
                }
                            
                // Errors of 1 and -3 give an RMS of sqrt((1 + 9) / 2) ≈ 2.236 and an MAE of (1 +
                // 3) / 2 = 2.
                testingOutput._rootMeanSquareError = Math.Sqrt(cumSumSquaredErrors / countErrors);
                testingOutput._meanAbsoluteError = cumSumErrors / countErrors;

                // The second pass needs the mean from the first. It uses the same skip rule and
                // divides by the same count, n rather than n - 1. With errors 1 and -3 the
                // deviations are -1 and 1, giving sqrt(2 / 2) = 1.
                double cumSumSquareDeviationsOfAE = 0;
                for (int i = 0; i < actualVar.Data.Length; i++)
                {
                    if ((NumericVariable.IsMissingDataValue(actualVar.Data[i])) || // Don't count missing predictions
                        NumericVariable.IsMissingDataValue(predictedVar.Data[curOrigIndex + i]))    // Don't count missing input
                    {
                          // Then we are missing either input or output
                          // Skip it
                        continue;
                    } // if

                    cumSumSquareDeviationsOfAE +=
                        Math.Pow(Math.Abs(actualVar.Data[i] - predictedVar.Data[curOrigIndex + i]) - testingOutput._meanAbsoluteError, 2);
                }
                testingOutput._standardDeviationOfAE = Math.Sqrt(cumSumSquareDeviationsOfAE / countErrors);

            }

            // Don't allow neural net to retain memory from testing run
            if (this.Information.NetType != NetType.NumericPredictorLinearRegression)
            {
                // Resets the engine after testing so that state from this run does not carry into
                // later calls; regression nets have no engine.
                this._nEngine.A_reset();
            }

            return testingOutput;
        }

        /// <summary>
        /// Another testing path. It passes test data to the engine, builds it with CUMULATE TEST
        /// SET, runs TestNetwork and clears the lists. For numeric nets it then computes only the
        /// RMS error through the public Predict; category nets get NaN. Unlike TestInternal it
        /// skips only missing predictions, and a count of zero gives NaN.
        /// </summary>
        internal TestingOutput TestOld(TestingInput input)
        {
            if (this._disposedOf)
            {
                throw new Exception("NeuralNet object disposed of");
            }

            if (this._info._timesTrained == 0)
            {
                throw new Exception("The neural net cannot be tested/used to predict, since it hasn't been trained.");
            }

            TestingInput inputToTest = (TestingInput)input.Copy();

            // Arrays are kept through Check because the calls that pass data to the engine use
            // them.
            inputToTest._keepArraysAfterCheck = true;
            CheckingOutput checkingOutput = inputToTest.Check(this);
            if (!checkingOutput.Checks)
            {
                throw new Exception("Invalid input: " + checkingOutput.ErrorReport);
            }
            inputToTest._keepArraysAfterCheck = false;

            // The stored training input is passed alongside the test data, as PredictInternal does
            // for predictions.
            inputToTest.PassIndependentVariablesToNeuralEngineUsedAsNumericPredictor(
                      this._nEngine, (TrainingInput)this._info._originalTrainingInput);
            inputToTest.PassDependentVariableToNeuralEngineUsedAsNumericPredictor(
                      this._nEngine, (TrainingInput)this._info._originalTrainingInput);

            this._nEngine.ExecuteCommand("CUMULATE TEST SET");
            this._nEngine.TestNetwork("THE_NETWORK");

            TestingOutput testingOutput = null;

            testingOutput = new TestingOutput();
            testingOutput._casesProcessed = inputToTest._toProcessCount;
            testingOutput._casesWithMissingData = inputToTest._casesWithMissingData;
            testingOutput._casesAll = inputToTest._casesAll;
            testingOutput._casesWithProcedureTag = inputToTest._casesWithProcedureTag;
            testingOutput._casesWithProcedureTagAndMissingData = inputToTest._casesWithProcedureTagAndMissingData;
            
            this._nEngine.ExecuteCommand("CLEAR INPUT LIST");
            this._nEngine.ExecuteCommand("CLEAR OUTPUT LIST");
            this._nEngine.ExecuteCommand("CLEAR TEST SET");

            // Clean up test input
            inputToTest.CleanUpInfoStoredDuringCheck();

            if (Utilities.IsCategoryPredictor(Information.NetType))
            {
                testingOutput._rootMeanSquareError = Double.NaN;
            }
            else
            {
                #region Calcualte index to MSE

                PredictionInput p = new PredictionInput();
                PredictionOutput predictionForCV =
                    new PredictionOutput(TypeOfVariable.NumericVariable);

                IndependentVariables tagHolder;

                // A copy of the independent variables is changed, so inputToTest stays as it was.
                // The testing tag replaces the prediction tag only when both the prediction tag
                // and tag data exist.
                tagHolder = inputToTest.IndependentVariables.Copy();
                if (tagHolder.TagVariable.TagPrediction != null)
                {
                    if (tagHolder.TagVariable.Data != null)
                    {   // Should skip calulating TagPrediction, unless there actually is a TagVariable

                        tagHolder.TagVariable.TagPrediction = tagHolder.TagVariable.TagTesting;
                    }
                }

                p.IndependentVariables = tagHolder;


                // The public Predict, so the permission check runs again and probabilities are
                // removed for non-PNN nets.
                predictionForCV = this.Predict(p);

                double cumSumSquaredErrors = 0;
                int countErrors = 0;

                NumericVariable predictedVar = (NumericVariable)inputToTest.DependentVariable;
                NumericVariable actualVar = (NumericVariable)predictionForCV.DependentVariable;

                int curOrigIndex = 0;
                if (predictedVar.DataIndexStart > -1)
                {
                    curOrigIndex = predictedVar.DataIndexStart;
                }


                for (int i = 0; i < actualVar.Data.Length; i++)
                {
                    if (NumericVariable.IsMissingDataValue(actualVar.Data[i]))
                    {
                        continue;
                    }

                    // Now for the usual calculations:

                    cumSumSquaredErrors += Math.Pow(actualVar.Data[i] - predictedVar.Data[curOrigIndex + i], 2);
                    countErrors++;
                }

                // When no prediction was present, the result is NaN instead of a division by zero.
                if (countErrors == 0)
                {
                    testingOutput._rootMeanSquareError = Double.NaN;
                }
                else
                {
                    testingOutput._rootMeanSquareError = Math.Sqrt(cumSumSquaredErrors / countErrors);
                }

                #endregion

            }

            return testingOutput;
        }

      #endregion

      #region Load and Save

      ///<summary>Saves this NeuralNet to the saved file with the given file name.</summary>
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      public void Save(string fileName)
      {
         // Synchronized with training, so a net cannot be saved during a run on the same instance.
         // Information throws if the net has been disposed.
         Utilities.SaveNeuralNetOrInformation(fileName, this, Information);
      }



      ///<summary>Loads a NeuralNet from a file.</summary>
      public static NeuralNet Load(string fileName)
      {
         // The loader's result is cast to NeuralNet; the true argument is passed to both loaders.
         return (NeuralNet)Utilities.LoadNeuralNetOrInformation(fileName, true);
      }



      ///<summary>Loads a NeuralNet from a file, in the original file format, when extensions were .XLNET. No longer supported in NeuralTools.</summary>
      public static NeuralNet LoadOriginalFormat(string fileName)
      {
          // When IamNTDKAssembly is true, the old format is refused before any file access.
          if (Utilities.IamNTDKAssembly())
          {
              throw new Exception("Original neural net file format (used in NeuralTools for Excel 1.0.0) not supported in NTDK");
          }
          return (NeuralNet)Utilities.LoadNeuralNetOrInformationOriginalFormat(fileName, true);
      }

      /// <summary>Checks a file, and returns information about whether it obviously can be loaded.</summary>
      /// <param name="filePath">Path to data file (either neural net/procedure or replicatate data)</param>
      public static CheckFileMessage CheckFile(string filePath)
      { // First overload -- used by outside world to check the file is a neural net file
            // errorReport is filled by the check, but this overload does not return it.
            String errorReport = "";
            return Utilities.CheckFile(filePath, true, ref errorReport);
      }

      #endregion

      #region Predict

      ///<summary>Make a prediction, using this NeuralNet. The input sets both what to use for training (PredictionInput._weights, in case of category predictor), as well as what to predict.</summary>
      ///<param name="input">PredictionInput. Input for training in case of category predictor, and specification of what to predict.</param>
      ///<returns>PredictionOutput. Prediction output.</returns>
      [MethodImplAttribute(MethodImplOptions.Synchronized)]
      public PredictionOutput Predict(PredictionInput input)
      {
          // Permission is checked once here; internal callers use PredictInternal directly.
          NeuralGate.CheckPermission();

          PredictionOutput p = PredictInternal(input);

          // Probabilities are returned only for the CategoryPredictorPnn type; every other type
          // gets null for both, even though PredictInternal computes them for all category
          // predictors.
          if (this.Information.NetType != NetType.CategoryPredictorPnn)
          {
              p._probabilitiesOfCategories = null;
              p._probabilitiesOfPredictedCategories = null;
          }

          return p;
      }
      
      ///<summary>Predict for a custom-runtime user session: the session must hold a licence.</summary>
      public PredictionOutput Predict(PredictionInput input, string customUserSessionID)
      {
          // The session licence is checked first, then the normal path runs, including the
          // permission check.
          CheckUserSessionLicense(customUserSessionID);
          return Predict(input);
      }

      ///<summary>Test for a custom-runtime user session: the session must hold a licence.</summary>
      public TestingOutput Test(TestingInput input, string customUserSessionID)
      {
          CheckUserSessionLicense(customUserSessionID);
          return Test(input);
      }

      /// <summary>
      /// Same licence check as the public overloads, but skips the permission check.
      /// </summary>
      internal TestingOutput TestInternal(TestingInput input, string customUserSessionID)
      {
          CheckUserSessionLicense(customUserSessionID);
          return TestInternal(input);
      }

      internal PredictionOutput PredictInternal(PredictionInput input, string customUserSessionID)
      {
          CheckUserSessionLicense(customUserSessionID);
          return PredictInternal(input);
      }

      // Under the custom runtime each user session must have checked out a licence (RSKLIB8).
      private static void CheckUserSessionLicense(string customUserSessionID)
      {
          // When GlobalItems._initializedForPCR is false, no session check is made.
          if (!GlobalItems._initializedForPCR)
              return;
          // Utilities.UserSessionID turns the custom id into a session id. A session without a
          // licence throws an exception carrying that id.
          string userSessionID = Utilities.UserSessionID(customUserSessionID);
          if (!RskLib.PCR7_SessionHasLicenseWrapper(userSessionID))
              throw new PalNeuralExceptionUserSessionIsNotLicensed(userSessionID);
      }

      /// <summary>
      /// Produces one output value per row of the input's real range: a prediction for each
      /// processed row and a missing value for every other row. Regression nets compute predictions
      /// in managed code from stored coefficients. Other nets send the inputs to the engine, run
      /// NETWORK PREDICT on THE_NETWORK and read the signals back. Category predictors also get a
      /// probability column for each category and the probability of the chosen category.
      /// </summary>
      internal PredictionOutput PredictInternal(PredictionInput input)
      {
         if (_disposedOf)
         {
            throw new Exception("NeuralNet object disposed of");
         }

         if (_info._timesTrained == 0)
         {
            throw new Exception("The neural net cannot be tested/used to predict, since it hasn't been trained.");
         }

         // The input is copied and checked with its arrays kept so that _toProcessFlags is
         // available below. CleanUpInfoStoredDuringCheck at the end clears what Check stored.
         PredictionInput inputToPredict = (PredictionInput)input.Copy();

         inputToPredict._keepArraysAfterCheck = true;
         CheckingOutput checkingOutput = inputToPredict.Check(this);
         if (!checkingOutput.Checks)
         {
            throw new Exception(checkingOutput.ErrorReport);

         }
         inputToPredict._keepArraysAfterCheck = false;

         PredictionOutput predictionOutput = null;
             CategoryVariable categories = null;


             

             if (Utilities.IsCategoryPredictor(this.Information.NetType))
             {
                 predictionOutput = new PredictionOutput(TypeOfVariable.CategoryVariable);
                 // Output arrays span RealVariableLength, unprocessed rows included, so output
                 // rows line up with input rows.
                 predictionOutput._dependentVariable._data = new String[inputToPredict.RealVariableLength];
                 // The category list comes from the stored training input and fixes the order of
                 // the probability columns.
                 categories = ((CategoryVariable)this._info._originalTrainingInput._dependentVariable);
             }
             else
             {
                 predictionOutput = new PredictionOutput(TypeOfVariable.NumericVariable);
                 predictionOutput._dependentVariable._data = new double[inputToPredict.RealVariableLength];
             }

             if (Utilities.IsCategoryPredictor(this.Information.NetType))
             {
                 // Initialize newly-created variables:
                 predictionOutput._probabilitiesOfPredictedCategories = new NumericVariable("PROBABILITIES_OF_PREDICTED_CATEGORIES");
                 predictionOutput._probabilitiesOfPredictedCategories.Data = new double[inputToPredict.RealVariableLength];

                 predictionOutput._probabilitiesOfCategories = new NumericVariables();

                 // One probability column per training category, named after that category.
                 for (int i = 0; i < categories.ValidCategories.Count; i++)
                 {
                     NumericVariable numCat = predictionOutput._probabilitiesOfCategories.Add(categories.ValidCategories[i].Name);
                     numCat.Data = new double[inputToPredict.RealVariableLength];
                 }
             }


             // When every tagged case also has missing data, there is nothing to predict. The
             // outputs and category probabilities are set to missing and the engine is not used;
             // for example, 20 tagged cases with 20 of them missing data.
             if (inputToPredict._casesWithProcedureTag == inputToPredict._casesWithProcedureTagAndMissingData)
             {
                 if (((TypeOfVariable)predictionOutput._dependentVariable.GetVariableType() == TypeOfVariable.NumericVariable))
                 {
                     // Then all of the cases in the data are missing data cases, so fill all predictedd values with missing data (just set array to missing data values)
                     for (int i = 0; i < inputToPredict.RealVariableLength; i++)
                     {
                         predictionOutput._dependentVariable._data.SetValue(NumericVariable.MissingDataValue, i);
                     }
                 }
                 else
                 { // Category-type output variable
                     for (int i = 0; i < inputToPredict.RealVariableLength; i++)
                     {
                         predictionOutput._dependentVariable._data.SetValue(CategoryVariable.MissingDataValue, i);
                     }

                     if (Utilities.IsCategoryPredictor(this.Information.NetType))
                     {
                         foreach (NumericVariable var in predictionOutput._probabilitiesOfCategories)
                         {
                             for (int i = 0; i < inputToPredict.RealVariableLength; i++)
                             {
                                 var.Data[i] = NumericVariable.MissingDataValue;
                             }
                         }
                     }
                 }
             }
             else
             {
                 if (this.Information.NetType == NetType.NumericPredictorLinearRegression)
                 {
                     // Regression predictions are computed from the coefficients stored in the
                     // training input copy.
                     MakeLinearPredictions((TrainingInput)this._info._originalTrainingInput,
                                               inputToPredict, predictionOutput.DependentNumericVariable);

                 }
                 else
                 {
                     #region Now fill the output array

                     TrainingInput origTrainInput = (TrainingInput)this.Information._originalTrainingInput;
                     // Inputs are passed along with the stored training input, so the engine
                     // receives them on the same terms as the training data.
                     inputToPredict.PassIndependentVariablesToNeuralEngineUsedAsNumericPredictor(this._nEngine,
                                   (TrainingInput)this.Information._originalTrainingInput);

                     if (Utilities.IsCategoryPredictor(this.Information.NetType))
                     {
                         // Output names are the training categories, and the prediction runs over
                         // the number of processed cases.
                         this._nEngine.ExecuteCommand("NAME = " + Utilities.DependentVariableCategoriesToCommaDelimitedString(categories.ValidCategories));
                         this._nEngine.ExecuteCommand("NETWORK PREDICT = " + inputToPredict._toProcessCount + " " + "THE_NETWORK");

                         NumericVariables numericEquivalentOfDependentVariable = new NumericVariables();
                         // Every category signal gets the length of the first one. One signal is
                         // read per category into a column named after it.
                         int categorySignalLength = this._nEngine.SignalSize(Utilities.DependentVariableCategoryIndexToString(0));
                         double[] categorySignal = null;
                         for (int i = 0; i < categories.ValidCategories.Count; i++)
                         {
                             categorySignal = new double[categorySignalLength];
                             this._nEngine.SignalOut(Utilities.DependentVariableCategoryIndexToString(i), ref categorySignal, 0);
                             numericEquivalentOfDependentVariable.Add(categories.ValidCategories[i].Name).Data = categorySignal;
                         }


                         // Signals hold only processed cases, so origCasesCorrectIndex advances on
                         // processed rows only, while i walks every row. Flags T, F, T map signal
                         // 0 to row 0 and signal 1 to row 2, and row 1 gets missing values.
                         int origCasesCorrectIndex = 0; // Don't count cases with missing data
                         for (int i = 0; i < inputToPredict.RealVariableLength; i++)
                         {
                             if (inputToPredict._toProcessFlags[i])
                             {
                                 // Determine category with highest prob for corresponding case

                                 double maxProbability = Double.MinValue;
                                 // The highest signal wins. Only a strictly greater value replaces
                                 // the current choice, so a tie keeps the category that comes
                                 // first in training order.
                                 String maxProbabilityPredictedCategory = "";
                                 foreach (NumericVariable numCat in numericEquivalentOfDependentVariable)
                                 {
                                     if (numCat.Data[origCasesCorrectIndex] > maxProbability)
                                     {
                                         maxProbability = numCat.Data[origCasesCorrectIndex];
                                         maxProbabilityPredictedCategory = numCat.Name;
                                     }
                                 }

                                 predictionOutput._dependentVariable._data.SetValue(maxProbabilityPredictedCategory, i);

                                 if (Utilities.IsCategoryPredictor(this.Information.NetType))
                                 {
                                     foreach (NumericVariable numCat in predictionOutput._probabilitiesOfCategories)
                                     {
                                         numCat.Data[i] = numericEquivalentOfDependentVariable[numCat.Name].Data[origCasesCorrectIndex];
                                     }

                                     // The chosen category's probability is copied from its column
                                     // for this row.
                                     predictionOutput._probabilitiesOfPredictedCategories.Data[i] =
                                         predictionOutput._probabilitiesOfCategories[maxProbabilityPredictedCategory].Data[i];
                                 }


                                 origCasesCorrectIndex++;
                             }
                             else
                             {
                                 predictionOutput._dependentVariable._data.SetValue(CategoryVariable.MissingDataValue, i);

                                 if (Utilities.IsCategoryPredictor(this.Information.NetType))
                                 {
                                     predictionOutput._probabilitiesOfPredictedCategories.Data[i] = NumericVariable.MissingDataValue;
                                     foreach (NumericVariable numCat in predictionOutput._probabilitiesOfCategories)
                                     {
                                         numCat.Data[i] = NumericVariable.MissingDataValue;
                                     }
                                 }
                             }
                         }
                     }
                     else
                     {

                         // The numeric output is read back from the PREDICTION_OUTPUT signal into
                         // the dependent variable by the input object, which is given the stored
                         // training input as well.
                         this._nEngine.ExecuteCommand("NAME = PREDICTION_OUTPUT");
                         this._nEngine.ExecuteCommand("NETWORK PREDICT = " + inputToPredict._toProcessCount + " " + "THE_NETWORK");
                         inputToPredict.SignalToDependentNumericVariable(this._nEngine, "PREDICTION_OUTPUT",
                              (TrainingInput)origTrainInput, (NumericVariable)predictionOutput._dependentVariable);
                     }

                     // The input list is cleared so that the next call starts empty; THE_NETWORK
                     // is kept.
                     this._nEngine.ExecuteCommand("CLEAR INPUT LIST");
                     #endregion
                 }
             }

            // The case counts come from this call's Check.
            predictionOutput._casesProcessed = inputToPredict._toProcessCount;
            predictionOutput._casesWithMissingData = inputToPredict._casesWithMissingData;
            predictionOutput._casesAll = inputToPredict._casesAll;
            predictionOutput._casesWithProcedureTag = inputToPredict._casesWithProcedureTag;
            predictionOutput._casesWithProcedureTagAndMissingData = inputToPredict._casesWithProcedureTagAndMissingData;
            inputToPredict.CleanUpInfoStoredDuringCheck();

            return predictionOutput;
        }

        /// <summary>
        /// For each processed row this adds the intercept, each numeric coefficient times its
        /// value, and the coefficient of the matching category of each category input; other rows
        /// get the missing value. Coefficients are looked up by variable name in the stored
        /// training input, so they follow the order of the prediction input's variables.
        /// </summary>
        private void MakeLinearPredictions(TrainingInput origTrainInput, PredictionInput predInput, NumericVariable varWithPredictions)
        {
            double answer;
            NumericVariable numVarInPredictionInput = null;
            CategoryVariable catVarInPredictionInput = null;
            CategoryVariable catVarInOriginalTrainingInput = null;
            String curCatName = "";

            double valEncountered = 0.0;

            double[] preCalcCoeffs = null;
            string[] preCalcNames = null;
            int[] catVarLengths = null;

            int preCalcIndex = 0;
            string catVarName = "";

            #region Prepare prediction data


            // Create the array that will hold the coefficient values, for later use
            int totalVars = predInput.IndependentVariables.NumericVariables.Count;
            // Each category input contributes all of its training categories here, not the count
            // minus one used in training. A coefficient that is NaN is skipped when predicting.
            catVarLengths = new int[predInput.IndependentVariables.CategoryVariables.Count];

            // Calculate number of categorical variables we will have after unraveling the catvars in the prediction input
            for (int i = 0; i < predInput.IndependentVariables.CategoryVariables.Count; i++)
            {
                catVarName = predInput.IndependentVariables.CategoryVariables[i].Name;
                catVarInOriginalTrainingInput = origTrainInput.IndependentVariables.CategoryVariables[catVarName];
                totalVars += catVarInOriginalTrainingInput.ValidCategories.Count;
                catVarLengths[i] = catVarInOriginalTrainingInput.ValidCategories.Count;
            }


            preCalcCoeffs = new double[totalVars];
            preCalcNames = new string[totalVars];

            // Numeric coefficients come first with empty names, then one named entry per training
            // category, matching the order the evaluation loop walks.
            for (int i = 0; i < predInput.IndependentVariables.NumericVariables.Count; i++)
            {
                catVarName = predInput.IndependentVariables.NumericVariables[i].Name;
                preCalcCoeffs[preCalcIndex] = origTrainInput.IndependentVariables.NumericVariables[catVarName].LinearRegressionCoefficient;
                preCalcNames[preCalcIndex] = "";
                preCalcIndex++;
            }

            for (int uI = 0; uI < predInput.IndependentVariables.CategoryVariables.Count; uI++)
            {
                catVarInPredictionInput = predInput.IndependentVariables.CategoryVariables[uI];
                catVarName = catVarInPredictionInput.Name;
                catVarInOriginalTrainingInput = origTrainInput.IndependentVariables.CategoryVariables[catVarName];

                for (int cI = 0; cI < catVarLengths[uI]; cI++)
                {
                    curCatName = catVarInOriginalTrainingInput.ValidCategories[cI].Name;

                    preCalcCoeffs[preCalcIndex] = catVarInOriginalTrainingInput.ValidCategories[curCatName].LinearRegressionCoefficient;
                    preCalcNames[preCalcIndex] = curCatName;
                    preCalcIndex++;
                }
            }

            #endregion

            // cI indexes both the flags and the output rows, and input data is read at
            // RealIndexStart + cI. An intercept of 1, a numeric coefficient of 2 with value 3, and
            // a matching category coefficient of 0.5 give 1 + 6 + 0.5 = 7.5.
            for (int cI = 0;  cI <= predInput._toProcessFlags.GetUpperBound(0); cI++)
            {
                if (predInput._toProcessFlags[cI])
                {
                    preCalcIndex = 0;
                    answer = origTrainInput.LinearRegressionIntercept;

                    for (int nI = 0; nI < predInput.IndependentVariables.NumericVariables.Count; nI++)
                    {
                        numVarInPredictionInput = predInput.IndependentVariables.NumericVariables[nI];
                        valEncountered =
                            numVarInPredictionInput.Data[numVarInPredictionInput.RealIndexStart + cI];

                        answer += preCalcCoeffs[preCalcIndex] * valEncountered;
                        preCalcIndex++;
                    }

                    for (int uI = 0; uI < predInput.IndependentVariables.CategoryVariables.Count; uI++)
                    {
                        catVarInPredictionInput = predInput.IndependentVariables.CategoryVariables[uI];
                        catVarName = catVarInPredictionInput.Name;

                        for (int catI = 0; catI < catVarLengths[uI]; catI++)
                        {
                            if (!double.IsNaN(preCalcCoeffs[preCalcIndex]))
                            {
                                // Add value to RHS sum only in case cat is valid
                                curCatName = preCalcNames[preCalcIndex];

                                // The comparison ignores case. Every category entry is tested, so
                                // the coefficient is added for each name that matches the row's
                                // value.
                                if (String.Compare(catVarInPredictionInput.Data[catVarInPredictionInput.RealIndexStart + cI],
                                    curCatName, true, GlobalItems.StringComparisonCulture) == 0)
                                {
                                    answer += preCalcCoeffs[preCalcIndex];  // Add coefficient in case predicted cat equal to curCatname
                                }
                            }
                            preCalcIndex++;
                        }
                    }

                   // Each processed row's result goes to the same index in the output.
                   varWithPredictions.Data[cI] = answer;
                }
                else
                {
                    // An unprocessed row gets the missing-data value, so the output keeps one
                    // entry per input row.
                    varWithPredictions.Data[cI] = NumericVariable.MissingDataValue;
                }
            }
        }
      #endregion
    }
}
