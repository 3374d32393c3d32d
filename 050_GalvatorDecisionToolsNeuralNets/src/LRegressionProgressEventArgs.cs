using System;
using System.Runtime.InteropServices ;


namespace Galvator.DecisionTools.NeuralNets
{
  /// <summary>
  /// LRegressionProgressEventHandler object <see cref="LRegressionProgressEventArgs"/> values.
  /// A delegate variable of this type can be passed to the logistic regression model training
  /// method through the trainingInput object.
  /// </summary>
  [ClassInterface( ClassInterfaceType.None )]
  public sealed class LRegressionProgressEventArgs : EventArgs, ILRegressionProgressEventArgs
  {

    /// <summary>
    /// Only the callback sets this field, through the write-only StopTraining property.
    /// </summary>
    internal bool _stopTraining ;
    internal double _percentDone;
    internal TimeSpan _elapsedTime;

    /// <summary>
    /// constructor
    /// internal class
    /// </summary>
    internal LRegressionProgressEventArgs()
    {
      _stopTraining = false;
      _percentDone=0.0;
      _elapsedTime = new TimeSpan( 0,0,0 );
    }

    /// <summary>
    /// Property of <see cref="LRegressionProgressEventArgs"/> object.  Accessible in LRegressionProgressEventHandler delegate (callback).
    /// </summary>
    public bool StopTraining
    {
      set{_stopTraining = value; }
    }

    /// <summary>
    /// Property of <see cref="LRegressionProgressEventArgs"/> object.  Accessible in LRegressionProgressEventHandler delegate (callback).
    /// </summary>
    public double PercentDone
    {
      get{return _percentDone;}
    }

    /// <summary>
    /// Property of <see cref="LRegressionProgressEventArgs"/> object.  Accessible in LRegressionProgressEventHandler delegate (callback).
    /// </summary>
    public TimeSpan ElapsedTime
    {
      get{return _elapsedTime;}
    }

    /// <summary>
    /// Method of <see cref="LRegressionProgressEventArgs"/> object.  Accessible in LRegressionProgressEventHandler delegate (callback).
    /// </summary>
    public void COM_GetElapsedTime(
      ref int hours, ref int minutes, ref int seconds )
    {
      // Whole days are folded into the hours. For example, 1 day and 2 hours gives hours = 26.
      hours = _elapsedTime.Days * 24 + _elapsedTime.Hours;
      minutes = _elapsedTime.Minutes;
      seconds = _elapsedTime.Seconds;
    }

      

  }
}
