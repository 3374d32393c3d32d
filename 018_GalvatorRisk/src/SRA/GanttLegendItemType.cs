namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Specifies the types of legend items contained in the LegendStatusStrip.
    /// </summary>
    internal enum GanttLegendItemType
    {
        /// <summary>
        /// None is the default value 0 and marks no legend item.
        /// </summary>
        None,
        Task,
        IterationTask,
        OriginalTask,
        SummaryTask,
        Milestone,
        CriticalTask,
        ProbabilisticTask,
        ProbabilisticTails,
        ProbabilisticMarkers,
    }
}
