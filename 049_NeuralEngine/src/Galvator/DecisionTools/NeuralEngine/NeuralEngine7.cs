/*
 * Holds the engine's stop-check event, which hands a StopCheckEventArgs carrying Mse and
 * TrialCount to handlers that may set StopTraining. SignalSize reads a signal's size through
 * unmanaged pointers. SessionNameSet stores a static session name, shared by all instances, which
 * CheckPassword compares against the expected value.
 */
using System;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralEngine
{
    /// <summary>
    /// Every handler gets the same instance, so later handlers see flags that earlier ones wrote.
    /// </summary>
    public class StopCheckEventArgs : EventArgs
      {
        private bool _stop;
        private bool _canStopAndGetUsableNet;
        private double _mse;
        private double _trialCount;
        public StopCheckEventArgs()
        {}
        public bool StopTraining
        {
            get { return _stop; }
            set { _stop = value; }
        }
        public bool CanStopAndGetUsableNet
        {
            get { return _canStopAndGetUsableNet; }
            set { _canStopAndGetUsableNet = value; }
        }
        public double Mse
        {
            get { return _mse; }
            set { _mse = value; }
        }
        public double TrialCount
          {
              get { return _trialCount; }
              set { _trialCount = value; }
          }
    }
    public partial class NeuralNetEngine : IDisposable
    {
        private StopCheckCallback _stopCheck;
        private unsafe ControlData* cbuf;
        private unsafe NEngGlobal* nglob;
        private bool DisposeCalled;
        private bool _throwExceptionsOnErrors;
        private StopCheckEventArgs _stopCheckEventArgs;
        private static string _passedPassword;
        private static string _expectedPassword;
        public static void SessionNameSet(string pSessionName)
        { _passedPassword = pSessionName; }
        public void ThrowExceptionsOnErrors()
        { _throwExceptionsOnErrors = true; Module1._fpreset(); }
        /// <summary>
        /// Reads the 32-bit int located 4 bytes past the address SignalNameToPointer returns.
        /// </summary>
        public unsafe int SignalSize(string SigName)
        {
            // A null name throws NullReferenceException here; an empty one throws before any
            // pointer lookup.
            if (SigName.Length == 0)
            {
                new NNDKErrorMessages();
                throw new System.Exception("NeuralNetEngine_SignalOut_BadParams");
            }
            else
                return *(int*)((byte*)SignalNameToPointer(SigName) + 4);
        }
        public void A_reset()
        { Module1._fpreset(); }
        internal static bool CheckPassword()
        {
            // Throws NullReferenceException if SessionNameSet was never called; the comparison is
            // ordinal and case-sensitive.
            return _passedPassword.Equals(_expectedPassword);
        }
        public event StopCheckCallback StopCheck
        { [MethodImplAttribute(MethodImplOptions.Synchronized)]add { _stopCheck += value; } [MethodImplAttribute(MethodImplOptions.Synchronized)]remove { _stopCheck -= value; } }
        [System.Runtime.CompilerServices.SpecialName]
        protected void raise_StopCheck(Object sender, StopCheckEventArgs args)
        { StopCheckCallback temp = _stopCheck; if (temp != null) temp(sender, args); }
        public void bgi()
        {
            // Suppressing finalization first means the finalizer will not run later for this
            // object.
            System.GC.SuppressFinalize(this);
            Dispose(false);
        }
    }
    public delegate void StopCheckCallback(Object sender, StopCheckEventArgs args);
}
