/*
 * Captures one task node as a read-only snapshot for a Gantt view, copying its identity, original
 * and iteration dates, criticality flags, duration settings and outline data. When probabilistic
 * data is passed, its dates and critical index are copied too. The three display-duration texts
 * are built on each read by Utility.GetDurationFormat from the stored flags, unit and duration.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Aspose.Tasks;

namespace Galvator.Risk.Schedule
{
    public class GanttTask : IGanttTask
    {
        readonly int m_Id;
        readonly int m_Sequence;
        readonly string m_Name;
        readonly int m_ParentId;
        readonly double m_OriginalProgress;
        readonly DateTime m_OriginalStartDate;
        readonly DateTime m_IterationStartDate;
        readonly DateTime m_OriginalFinishDate;
        readonly DateTime m_IterationFinishDate;
        /// <summary>
        /// A private copy of the node's predecessor IDs, made at construction so later changes to
        /// the node's list do not reach this task.
        /// </summary>
        readonly BindingList<int> m_PredecessorsIds;
        readonly string m_PredecessorDisplay;

        readonly bool m_OriginalCriticalYN;
        readonly bool m_IterationCriticalYN;

        /// <summary>
        /// The Alt dates and the critical index are set only from probabilistic data; without it
        /// the non-nullable dates stay DateTime.MinValue, the nullable ones null and the index 0.
        /// </summary>
        readonly DateTime m_AltStartDate;
        readonly DateTime m_AltFinishDate;
        readonly DateTime m_AltPStartDate;
        readonly DateTime? m_AltPFinishDate;
        readonly DateTime? m_AltStartMid;
        readonly DateTime? m_AltFinishMid;
        readonly double m_CriticalIndex;

        readonly string m_DurationUnit;
        readonly double m_DeterministicDuration;
        readonly double m_Duration;
        readonly bool m_IsEstimated;
        readonly bool m_IsElapsed;

        readonly bool m_IsSummary;
        readonly int m_OutlineLevel;
        readonly bool m_IsActive;

        /// <summary>
        /// p_TaskNode must be non-null because its members are read at once; p_ProbabilisticData is
        /// optional.
        /// </summary>
        public GanttTask(TaskNode p_TaskNode, ProbabilisticData p_ProbabilisticData = null)
        {
            m_Id = p_TaskNode.ID;
            m_Sequence = p_TaskNode.Index;
            m_Name = p_TaskNode.Name;
            m_ParentId = p_TaskNode.ParentID;
            m_OriginalProgress = p_TaskNode.DeterministicProgress;
            m_OriginalStartDate = p_TaskNode.DeterministicStartDate;
            m_IterationStartDate = p_TaskNode.StartDate;
            m_OriginalFinishDate = p_TaskNode.DeterministicFinishDate;
            m_IterationFinishDate = p_TaskNode.FinishDate;
            m_PredecessorsIds = new BindingList<int>(new List<int>(p_TaskNode.PredecessorIDList));
            m_PredecessorDisplay = p_TaskNode.PredecessorDisplay;
            m_OriginalCriticalYN = p_TaskNode.IsCriticalOriginal;
            m_IterationCriticalYN = p_TaskNode.IsCriticalCalculated;
            m_IsEstimated = p_TaskNode.IsEstimated;
            m_IsElapsed = p_TaskNode.IsElapsed;
            m_DurationUnit = p_TaskNode.DurationUnit;
            m_DeterministicDuration = p_TaskNode.DeterministicDuration;
            m_Duration = p_TaskNode.Duration;
            
            m_IsSummary = p_TaskNode.IsSummary;
            m_OutlineLevel = p_TaskNode.OutlineLevel;
            m_IsActive = p_TaskNode.IsActive;

            if (p_ProbabilisticData != null)
            {
                m_AltStartDate = p_ProbabilisticData.StartDateMin;
                m_AltFinishDate = p_ProbabilisticData.FinishDateMax;
                m_AltPStartDate = p_ProbabilisticData.MinPValue;
                m_AltPFinishDate = p_ProbabilisticData.MaxPValue;
                m_AltStartMid = p_ProbabilisticData.StartMid;
                m_AltFinishMid = p_ProbabilisticData.FinishMid;
                m_CriticalIndex = p_ProbabilisticData.CriticalIndex;
            }
        }
        #region IGanttTask Members

        /// <summary>
        /// Joins ID and name with a spaced hyphen, e.g. ID 12 and name Design give "12 - Design".
        /// </summary>
        public string IdName => string.Format("{0} - {1}", m_Id, m_Name);

        public int Id => m_Id;

        public int Sequence => m_Sequence;

        public string Name => m_Name;

        public int ParentId => m_ParentId;

        public double OriginalProgress => m_OriginalProgress;

        public DateTime OriginalStartDate => m_OriginalStartDate;

        public DateTime IterationStartDate => m_IterationStartDate;

        public DateTime OriginalFinishDate => m_OriginalFinishDate;

        public DateTime IterationFinishDate => m_IterationFinishDate;

        /// <summary>
        /// This formats the deterministic duration; IterationDisplayDuration formats the iteration
        /// duration with the same flags and unit.
        /// </summary>
        public string OriginalDisplayDuration => Utility.GetDurationFormat(m_IsElapsed, m_IsEstimated, m_DurationUnit, m_DeterministicDuration);

        public string IterationDisplayDuration => Utility.GetDurationFormat(m_IsElapsed, m_IsEstimated, m_DurationUnit, m_Duration);

        /// <summary>
        /// Returns a fresh copy on each call, so callers can edit or bind the list without changing
        /// this task's IDs.
        /// </summary>
        public BindingList<int> PredecessorsIds => new BindingList<int>(new List<int>(m_PredecessorsIds));

        public string PredecessorDisplay => m_PredecessorDisplay;

        public bool OriginalCriticalYN => m_OriginalCriticalYN;

        public bool IterationCriticalYN => m_IterationCriticalYN;

        public DateTime AltStartDate => m_AltStartDate;

        public DateTime AltFinishDate => m_AltFinishDate;

        /// <summary>
        /// Wraps a non-nullable field, so this never returns null; without probabilistic data it
        /// gives DateTime.MinValue, while AltPFinishDate gives null.
        /// </summary>
        public DateTime? AltPStartDate => m_AltPStartDate;

        public DateTime? AltPFinishDate => m_AltPFinishDate;

        public DateTime? AltStartMid => m_AltStartMid;

        public DateTime? AltFinishMid => m_AltFinishMid;

        /// <summary>
        /// Built from the deterministic duration, the same inputs as OriginalDisplayDuration, so
        /// both give the same text.
        /// </summary>
        public string AltDisplayDuration => Utility.GetDurationFormat(m_IsElapsed, m_IsEstimated, m_DurationUnit, m_DeterministicDuration);

        public double CriticalIndex => m_CriticalIndex;

        public string DurationUnit => m_DurationUnit;

        public double DeterministicDuration => m_DeterministicDuration;

        public double Duration => m_Duration;

        public bool IsEstimated => m_IsEstimated;

        public bool IsElapsed => m_IsElapsed;

        public bool IsSummary => m_IsSummary;

        public int OutlineLevel => m_OutlineLevel;

        public bool IsActive => m_IsActive;

        #endregion
    }
}
