/*
 * Defines a loaded schedule: its tasks, critical tasks and resources, plus recalculation and the
 * calculation mode.
 */
using System;

namespace Galvator.Risk.Schedule8
{
    public interface ISchedule : IDisposable
    {
        #region Tasks
        ITasks Tasks { get; }
        ITasks CriticalTasks { get; }
        #endregion

        #region Resources
        IResources Resources { get; }
        #endregion

        void Recalculate();
        void SetCalculationMode(CalculationMode p_CalculationMode);
        CalculationMode GetCalculationMode();
    }
}
