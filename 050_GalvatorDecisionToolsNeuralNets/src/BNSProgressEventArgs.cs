/*
 * Carries one progress report from a best-net search to its handler, and carries the handler's
 * stop requests back. BestNetFinder copies the net's own training-progress values into the
 * internal fields, raises its event, then reads _stopTraining and _stopSearch. Either one is
 * passed back as the net's StopTraining request, and _stopSearch also flags the net so the search
 * loop breaks before the next MLF net. The write-only setters hold what a handler may request, and
 * the read-only getters hold what it may only read.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
[ClassInterface(ClassInterfaceType.None)]
public sealed class BNSProgressEventArgs : EventArgs
	,IBNSProgressEventArgs
   {
   internal bool _stopTraining;
   internal bool _canStopAndGetUsableNet;
   internal double _rootMeanSquareError;
   internal double _bestRootMeanSquareError;
   internal double _trialCount;
   internal TimeSpan _trainingTime;
   
   internal bool _stopSearch;
   internal NeuralNet _netBeingTrained;
   internal int _netNumber;

   // properties and methods for setting in event handler
   internal BNSProgressEventArgs()
      {
      this._stopTraining=false;
      this._canStopAndGetUsableNet=false;
      this._rootMeanSquareError=Double.NaN;
      this._bestRootMeanSquareError=Double.NaN;
      this._trialCount=(double)0;
      this._trainingTime=new TimeSpan(0,0,0);

      this._stopSearch=false;
      this._netBeingTrained=null;
      this._netNumber=1;
      }
   public bool StopTraining
      {
      set
         {this._stopTraining=value;}
      }

   // members that have to be gotten
   public bool CanStopAndGetUsableNet
      {
      get
         {return this._canStopAndGetUsableNet;}
      }
   public double RootMeanSquareError
      {
      get
         {
         return this._rootMeanSquareError;
         }
      }
   public double BestRootMeanSquareError
      {
      get
         {return this._bestRootMeanSquareError;}
      }
   public double TrialCount
      {
      get
         {return this._trialCount;}
      }
   public TimeSpan TrainingTime
      {
      get
         {return this._trainingTime;}
      }
   public void COM_GetTrainingTime
     (
      ref int hours
     ,ref int minutes
     ,ref int seconds
     )
      {
      // Whole days fold into hours and fractions of a second are dropped, e.g. 1 day 03:05:09.7
      // gives 27, 5 and 9.
      hours=24*this._trainingTime.Days+this._trainingTime.Hours;
      minutes=this._trainingTime.Minutes;
      seconds=this._trainingTime.Seconds;
      }

   public bool StopSearch
      {
      set
         {this._stopSearch=value;}
      }

   // members gotten or set by event handler
   public NeuralNet NetBeingTrained
      {
      get
         {return this._netBeingTrained;}
      }
   public int NetNumber
      {
      get
         {
         return this._netNumber;
         }
      }
   }
}
