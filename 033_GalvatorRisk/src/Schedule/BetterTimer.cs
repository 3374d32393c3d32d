/*
 * Wraps System.Timers.Timer: each base tick is re-raised through a new Elapsed event whose
 * arguments carry the signal time and the current QuickScreenUpdateDelegate.
 */
using System;
using Timer = System.Timers.Timer;

namespace Galvator.Risk.Schedule
{
    internal class BetterTimer : Timer
    {
        public new event EventHandler<BtElapsedEventArgs> Elapsed;

        public QuickScreenUpdateDelegate QuickScreenUpdateDelegate { get; set; }

        public BetterTimer()
        {
            base.Elapsed += BetterTimer_Elapsed;

        }

        private void BetterTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            EventHandler<BtElapsedEventArgs> handler = Elapsed;
            // The property is read at each tick, so a later assignment reaches later events.
            handler?.Invoke(sender, new BtElapsedEventArgs { SignalTime = e.SignalTime, QuickScreenUpdateDelegate = QuickScreenUpdateDelegate });
        }
    }
}
