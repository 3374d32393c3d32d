/*
 * Holds the enums that the schedule interfaces use in place of library types, so callers need no
 * Aspose reference.
 */
namespace Galvator.Risk.Schedule8
{
    #region General Enums

    public enum CalculationMode
    {
        Automatic = 0,
        Manual,
        None
    }

    #endregion

    #region Resource Enums

    public enum ResourceAccrualType
    {
        /// <summary>
        /// Starts at -1 so each member has the same integer as the library accrual value that
        /// AsposeResource.AccrueAt maps to it.
        /// </summary>
        Undefined = -1,
        Start = 0,
        Prorated,
        End,
        Invalid
    }

    public enum ResourceType
    {
        Material = 0,
        Work,
        Cost
    }

    #endregion

    #region Task Enums

    public enum TaskCalcMode
    {
        Manual = 0,
        Automatic
    }

    public enum TaskTimeUnitType
    {
        Undefined = -1,
        Minute = 0,
        Hour,
        Day,
        Week,
        Month,
        Year
    }

    #endregion
}
