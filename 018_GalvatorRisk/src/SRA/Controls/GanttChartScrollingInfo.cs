/*
 * Captures a Gantt control's view state when constructed (top visible and focused node ids, the
 * visible chart date range, the side panel width and each node's expanded flag) and reapplies it
 * later through RestoreScrolling. The snapshot is fixed once taken, so RestoreScrolling can be
 * called repeatedly against the same control and panel.
 */
using System;
using System.Drawing;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraGantt;
using DevExpress.XtraTreeList.Nodes;

namespace Galvator.Risk.SRA.Controls
{
    /// <summary>
    ///     class to store scrolling state
    /// </summary>
    internal class GanttChartScrollingInfo
    {
        private readonly GanttControl m_GanttControl;
        private readonly bool[] m_ExpandedRows;
        private readonly int m_FocusedRowId;
        private readonly NavigationPane m_StatsGridPanel;
        private readonly int m_StatsGridWidth;
        private readonly int m_TopVisibleRowId;
        private readonly DateTime m_VisibleFinishDate;
        private readonly DateTime m_VisibleStartDate;

        internal GanttChartScrollingInfo(GanttControl p_GanttControl, NavigationPane p_StatsGridPanel)
        {
            m_GanttControl = p_GanttControl;
            m_StatsGridPanel = p_StatsGridPanel;

            TreeListNode l_topVisRow = m_GanttControl.GetNodeByVisibleIndex(m_GanttControl.TopVisibleNodeIndex);
            // Stores -1 when no node sits at the top visible index.
            m_TopVisibleRowId = l_topVisRow?.Id ?? (-1);
            m_FocusedRowId = m_GanttControl.FocusedNode?.Id ?? (-1);
            m_VisibleStartDate = p_GanttControl.GetChartVisibleStartDate();
            m_VisibleFinishDate = p_GanttControl.GetChartVisibleFinishDate();
            m_StatsGridWidth = p_StatsGridPanel.RegularSize.Width;

            // Expanded flags are indexed by node id, read for ids 0 through AllNodesCount-1.
            m_ExpandedRows = new bool[m_GanttControl.AllNodesCount];
            for (int i = 0; i < m_ExpandedRows.Length; i++)
                m_ExpandedRows[i] = m_GanttControl.FindNodeByID(i).Expanded;
        }

        /// <summary>
        /// Expansion is restored before scrolling because expanding or collapsing changes the
        /// visible indexes looked up in step 4; passing false keeps the current expansion.
        /// </summary>
        internal void RestoreScrolling(bool p_RestoreExpandedTasks = true)
        {
            //1. Expanding the tasks
            if (p_RestoreExpandedTasks)
            {
                // Ids at or above the current node count are skipped when the tree has shrunk
                // since the snapshot.
                for (int i = 0; i < m_ExpandedRows.Length; i++)
                    if (i < m_GanttControl.AllNodesCount)
                        m_GanttControl.FindNodeByID(i).Expanded = m_ExpandedRows[i];
            }

            //2. Setting the tasks width
            m_StatsGridPanel.RegularSize = new Size(m_StatsGridWidth, m_StatsGridPanel.RegularSize.Height);

            //3. Scrolling the tasks diagram
            m_GanttControl.SetChartVisibleRange(m_VisibleStartDate, m_VisibleFinishDate);


            //4. Scrolling the tasks area
            TreeListNode focusNode = m_GanttControl.FindNodeByID(m_FocusedRowId);
            int vertScroll = m_GanttControl.GetVisibleIndexByNode(m_GanttControl.FindNodeByID(m_TopVisibleRowId));
            // Focus is set before the top row so that the stored top index is applied last.
            m_GanttControl.FocusedNode = focusNode;
            m_GanttControl.TopVisibleNodeIndex = vertScroll;
        }
    }
}
