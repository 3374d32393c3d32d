/*
 * Each object is a settable record for one schedule column. It holds where the column sits in the
 * workbook (worksheet, header, named range), its calculation role and key, input and output slot
 * numbers, formatting, and whether it belongs to tasks or resources. InputName and OutputName turn
 * the slot numbers into fixed slot names on every read, so they always reflect the current index
 * values. A small struct alongside pairs a list of Gantt tasks with a simulation-data flag.
 */
using Galvator.Core.ScheduleRisk;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// No property is validated on assignment, so any range checking is left to code that consumes
    /// these values.
    /// </summary>
    public class ColumnAttribute
    {
        public ColumnNames       ColumnName        { get; set; }
        public string            HeaderName        { get; set; }
        public string            WorksheetName     { get; set; }
        public string            NamedRange        { get; set; }
        public CalculationType   CalculationType   { get; set; }
        public string            CalculationKey    { get; set; }
        public int               OutputIndex       { get; set; }
        public int               InputIndex        { get; set; }
        public int               InputSourceIndex  { get; set; }
        public int               OutputSourceIndex { get; set; }
        public int               RecordCount       { get; set; }
        public ColumnFormat      ColumnNumberFormat { get; set; }
        public ColumnStyle       Style             { get; set; }
        public bool              SuppressData      { get; set; }
        public string            ReferenceName     { get; set; }
        public ScheduleSource    Source            { get; set; }

        /// <summary>
        /// Uses the enum's ToString, so the result is the member name, or the number as text if
        /// ColumnName holds an undefined value; virtual so a derived column can report a different
        /// name.
        /// </summary>
        public virtual string Name()
        {
            return this.ColumnName.ToString();
        }

        /// <summary>
        /// Maps OutputIndex 1 to 16 onto CalcOutput1 to CalcOutput16, so an index of 7 gives
        /// CalcOutput7; zero, negatives and anything above 16 fall to the default and return an
        /// empty string instead of throwing.
        /// </summary>
        public string OutputName
        {
            get
            {
                switch (OutputIndex)
                {
                    case 1:
                        return "CalcOutput1";
                    case 2:
                        return "CalcOutput2";
                    case 3:
                        return "CalcOutput3";
                    case 4:
                        return "CalcOutput4";
                    case 5:
                        return "CalcOutput5";
                    case 6:
                        return "CalcOutput6";
                    case 7:
                        return "CalcOutput7";
                    case 8:
                        return "CalcOutput8";
                    case 9:
                        return "CalcOutput9";
                    case 10:
                        return "CalcOutput10";
                    case 11:
                        return "CalcOutput11";
                    case 12:
                        return "CalcOutput12";
                    case 13:
                        return "CalcOutput13";
                    case 14:
                        return "CalcOutput14";
                    case 15:
                        return "CalcOutput15";
                    case 16:
                        return "CalcOutput16";
                    // Empty string rather than null, so callers must test for empty to detect an
                    // unmapped slot.
                    default:
                        return "";
                }
            }
        }


        /// <summary>
        /// Same mapping for InputIndex: 3 gives CalcInput3, while 0 or 17 give an empty string.
        /// </summary>
        public string InputName
        {
            get
            {
                switch (InputIndex)
                {
                    case 1:
                        return "CalcInput1";
                    case 2:
                        return "CalcInput2";
                    case 3:
                        return "CalcInput3";
                    case 4:
                        return "CalcInput4";
                    case 5:
                        return "CalcInput5";
                    case 6:
                        return "CalcInput6";
                    case 7:
                        return "CalcInput7";
                    case 8:
                        return "CalcInput8";
                    case 9:
                        return "CalcInput9";
                    case 10:
                        return "CalcInput10";
                    case 11:
                        return "CalcInput11";
                    case 12:
                        return "CalcInput12";
                    case 13:
                        return "CalcInput13";
                    case 14:
                        return "CalcInput14";
                    case 15:
                        return "CalcInput15";
                    case 16:
                        return "CalcInput16";
                    default:
                        return "";
                }
            }
        }
    }

    /// <summary>
    /// As a value type, a copy shares the same List instance but not the flag, so setting
    /// InvalidSimulationData on a copy leaves the original unchanged.
    /// </summary>
    struct GanttCache
    {
        internal System.Collections.Generic.List<IGanttTask> GanttTasks { get; set; }

        internal bool InvalidSimulationData { get; set; }
    }
}
