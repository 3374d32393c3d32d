using Galvator.Risk.Schedule;
using System;
namespace Galvator.Risk.SRA;

    /// <summary>
    /// The handler answers by setting Value; the four inputs are read-only so they stay as the
    /// sender built them.
    /// </summary>
    public class GetTaskFieldValueEventArgs : EventArgs
    {
        #region Public Properties

        /// <summary>
        /// Source of the event.
        /// </summary>
        public ReimportSource Source { get; }

        /// <summary>
        /// The unique identifier for the task.
        /// </summary>
        public int UniqueID { get; }

        /// <summary>
        /// The name of the column.
        /// </summary>
        public ColumnNames ColumnName { get; }

        /// <summary>
        /// True to return the formatted result, false to return the result as it was stored
        /// </summary>
        public bool Formatted { get; }

        /// <summary>
        /// The value of the cell.
        /// </summary>
        public object Value { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        /// Formatted defaults to false, so callers get the stored value unless they ask for the
        /// formatted one.
        /// </summary>
        public GetTaskFieldValueEventArgs(ReimportSource p_Source, int p_UniqueID, ColumnNames p_ColumnNames, bool p_Formatted = false)
        {
            UniqueID = p_UniqueID;
            ColumnName = p_ColumnNames;
            Formatted = p_Formatted;
            Source = p_Source;
        }
        #endregion
    }
