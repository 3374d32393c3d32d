/*
 * Event data for BetterTimer ticks, pairing the signal time with the delegate assigned when it
 * fired.
 */
using System;

namespace Galvator.Risk.Schedule
{
    internal class BtElapsedEventArgs : EventArgs
    {
        public DateTime SignalTime { get; set; }
        public QuickScreenUpdateDelegate QuickScreenUpdateDelegate { get; set; }
    }
}
