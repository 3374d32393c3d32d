using System;

namespace Galvator.Risk.Schedule
{
    enum ResourceColumnNames
    {
        ID,
        Name, 
        Type,
        MaterialLabel,
        Initials,
        Group,
        MaxUnits,
        StandardRate,
        OvertimeRate,
        CostPerUse,
        AccrueAt,
        Calendar,
        Code
    }

    enum SchedulePlacement
    {
        /// <summary>
        /// Adds the new sheets to the workbook that is active.
        /// </summary>
        ActiveWorkbook, // Will create new worksheets in the Active Workbook
        /// <summary>
        /// Creates a new workbook for the imported schedule.
        /// </summary>
        NewWorkbook // Will create a new isolated workbook and populate it
    }
}
