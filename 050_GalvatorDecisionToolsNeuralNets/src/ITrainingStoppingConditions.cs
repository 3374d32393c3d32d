/*
 * Stopping rules for training. Each rule is a boolean switch paired with its own number: stop
 * after a count of hours, stop after a count of trials, or stop on an error change measured as a
 * percent over some minutes or some trials.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("CC2ECAB8-E7EC-40F7-8336-643845DB4F63")]
    public interface ITrainingStoppingConditions
    {
		bool DoNotAutoStopBeforeNetUsable { get; set; }
        bool StopAfterHours { get; set; }
        double StopAfterHoursNumber { get; set; }
        bool StopAfterTrials { get; set; }
        double StopAfterTrialsNumber { get; set; }
        bool StopOnErrorChangeAfterMinutes { get; set; }
        double StopOnErrorChangeAfterMinutesNumber { get; set; }
        double StopOnErrorChangeAfterMinutesPercent { get; set; }
        bool StopOnErrorChangeAfterTrials { get; set; }
        int StopOnErrorChangeAfterTrialsNumber { get; set; }
        double StopOnErrorChangeAfterTrialsPercent { get; set; }
    }

}
