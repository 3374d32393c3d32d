using DevExpress.XtraGrid.Views.Grid;

namespace Galvator.Risk.SRA.Controls
{
    /// <summary>
    ///     Event args used with the Gantt control and the statistics grid
    /// </summary>
    public class PopulateStatGridEventArgs
    {
        /// <summary>
        /// A null task id is passed through as is, so handlers must allow for no task being
        /// selected.
        /// </summary>
        public PopulateStatGridEventArgs(int? p_TaskId, GridView p_DXGridViewStats)
        {
            TaskId = p_TaskId;
            DXGridViewStats = p_DXGridViewStats;
        }

        public int? TaskId { get; }
        public GridView DXGridViewStats { get; }
    }
}
