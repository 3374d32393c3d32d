namespace Galvator.Risk.SRA.Controls
{
    /// <summary>
    ///     Event args specifying which Gantt chart dimension was changed and to what value.
    /// </summary>
    public class SettingDimensionEventArgs
    {
        /// <summary>
        /// Only this assembly can create these args, but handlers may still change both values
        /// after that.
        /// </summary>
        internal SettingDimensionEventArgs(GanttChartDimensionType p_DimensionType, int p_Value)
        {
            DimensionType = p_DimensionType;
            DimensionValue = p_Value;
        }

        public GanttChartDimensionType DimensionType { get; set; }

        public int DimensionValue { get; set; }
    }
}
