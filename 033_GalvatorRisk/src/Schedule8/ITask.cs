/*
 * Defines the view of one task: identifiers, mode, dates, duration and its unit, criticality,
 * outline position, linked tasks, resource names and cost. Dates, duration and cost can be set,
 * and linked tasks are given as comma-separated text.
 */
using System;

namespace Galvator.Risk.Schedule8
{
    public interface ITask: IDisposable
    {
        #region Task Index
        int ID { get; }
        #endregion

        #region Task UniqueID
        int UniqueID { get; }
        #endregion
        
        #region Task Mode
        TaskCalcMode TaskMode { get; }
        #endregion

        #region Task Name
        string Name { get; }
        #endregion

        #region Task Start Date
        DateTime StartDate { get; set; }
        #endregion

        #region Task End Date
        DateTime EndDate { get; set; }
        #endregion

        #region Critical
        bool IsCritical { get; }
        #endregion

        #region Task Duration
        /// <summary>
        /// A plain number in the unit that DurationType reports.
        /// </summary>
        double Duration { get; set; }
        #endregion

        #region Task Duration Type
        TaskTimeUnitType DurationType { get; }
        #endregion

        #region Successors
        string Successors { get; }
        #endregion

        #region Predecessors
        string Predecessors { get; }
        #endregion

        bool IsSummary { get; }
        
        int OutlineLevel { get; }

        string OutlineNumber { get; }

        string ResourceNames { get; }

        decimal Cost { get; set; }
    }
}
