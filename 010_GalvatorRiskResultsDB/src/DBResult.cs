/*
 * Declares the kinds of stored variable, the export destination and a progress callback.
 */
namespace Galvator.Risk.ResultsDB
{
    public enum DBDataType
    {
        Input,
        Output,
        StatFunction,
        Cell,
    }

    public enum DestinationType
    {
        SQLite,
    }

    public delegate void ProgressUpdateHandler(string p_Message, int p_PercentComplete);
}
