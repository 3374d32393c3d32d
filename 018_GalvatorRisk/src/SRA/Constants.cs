/*
 * Holds the string keys, sheet names, formula names and templates, column prefixes and enum
 * ordinals shared across the SRA code, grouped by role: defined-name prefixes, serialization keys,
 * sixteen numbered input and output calculation slots, the model sheet's task formulas, statistics
 * sheet headers, and calculation result keys. Several values repeat another constant's text
 * literally instead of building on it, so changing one of those strings means finding and editing
 * every copy by hand.
 */
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Every member is const, so the compiler copies each value into the code that uses it; callers
    /// see a change only after they are rebuilt.
    /// </summary>
    internal static class Constants
    {
        /// <summary>
        /// SRA_SHEET, SRA_COLUMN, SRA_INPUT_COLUMN and SRA_OUTPUT_COLUMN all begin with this same
        /// text, written out in full rather than built from this constant.
        /// </summary>
        public const string SRA_PREFIX_NAME = "__SRA_";
        /// <summary>
        /// SERIALIZATION_WORKSHEET_NAME, PERSISTED_DATA_NAME_TEMPLATE, TASK_SHEET_INTERNAL and
        /// STATISTICS_TASK_SHEET begin with this text, and the sheet reference inside
        /// STATISTICS_RISKMEAN_TEMPLATE contains it too.
        /// </summary>
        public const string SRA_PREFIX_INTERNAL_SHEET = "ro_SRA_";
        public const string SRA_SHEET = "__SRA_Sheet";
        /// <summary>
        /// These three prefixes end in an underscore, which keeps them apart from any text appended
        /// after them.
        /// </summary>
        public const string SRA_COLUMN = "__SRA_Col_";
        public const string SRA_INPUT_COLUMN = "__SRA_InputCol_";
        public const string SRA_OUTPUT_COLUMN = "__SRA_OutputCol_";
        public const string SRA_SCHEDULE_FILENAME = "ScheduleFileName";
        public const string SETUP_AFTER_ITER_MACRO_NAME = "SetupSRACalculatorMacroName";
        public const string REMOVE_AFTER_ITER_MACRO_NAME = "RemoveSRACalculatorMacroName";
        public const string RECENT_FILE_NAME_REGISTRY_KEY = "SRA0";
        /// <summary>
        /// Both extensions include the leading dot and are upper case.
        /// </summary>
        public const string FILE_FORMAT_XER = ".XER";
        public const string FILE_FORMAT_MPP = ".MPP";
        public const string SERIALIZATION_WORKSHEET_NAME = "ro_SRA_Main";
        public const string SERIALIZATION_UNIQUE_KEY = "UniqueKey";
        /// <summary>
        /// The {0} slot takes the sheet-specific part: string.Format with "Main" gives
        /// "ro_SRA_Main", the same text as SERIALIZATION_WORKSHEET_NAME.
        /// </summary>
        public const string PERSISTED_DATA_NAME_TEMPLATE = "ro_SRA_{0}";
        /// <summary>
        /// The SRA Serialization Header defined name.
        /// </summary>
        public const string SERIALIZATION_HEADER_DEFINED_NAME="SRASerializationHeader";
        public const string DURATION_DISTRIBUTIONS = "DurationDistributions";
        public const string CALC_RESULTS = "CalcResults";
        /// <summary>
        /// Inputs have sixteen numbered keys, starting at 1 rather than 0, plus a separate count
        /// key; the outputs below follow the same layout.
        /// </summary>
        public const string CALC_INPUT_COUNT="CalcInputCount";
        public const string CALC_INPUT_FIELD1="CalcInput1";
        public const string CALC_INPUT_FIELD2="CalcInput2";
        public const string CALC_INPUT_FIELD3="CalcInput3";
        public const string CALC_INPUT_FIELD4="CalcInput4";
        public const string CALC_INPUT_FIELD5="CalcInput5";
        public const string CALC_INPUT_FIELD6="CalcInput6";
        public const string CALC_INPUT_FIELD7="CalcInput7";
        public const string CALC_INPUT_FIELD8="CalcInput8";
        public const string CALC_INPUT_FIELD9="CalcInput9";
        public const string CALC_INPUT_FIELD10="CalcInput10";
        public const string CALC_INPUT_FIELD11="CalcInput11";
        public const string CALC_INPUT_FIELD12="CalcInput12";
        public const string CALC_INPUT_FIELD13="CalcInput13";
        public const string CALC_INPUT_FIELD14="CalcInput14";
        public const string CALC_INPUT_FIELD15="CalcInput15";
        public const string CALC_INPUT_FIELD16="CalcInput16";

        public const string CALC_OUTPUT_COUNT="CalcOutputCount";
        public const string CALC_OUTPUT_FIELD1="CalcOutput1";
        public const string CALC_OUTPUT_FIELD2="CalcOutput2";
        public const string CALC_OUTPUT_FIELD3="CalcOutput3";
        public const string CALC_OUTPUT_FIELD4="CalcOutput4";
        public const string CALC_OUTPUT_FIELD5="CalcOutput5";
        public const string CALC_OUTPUT_FIELD6="CalcOutput6";
        public const string CALC_OUTPUT_FIELD7="CalcOutput7";
        public const string CALC_OUTPUT_FIELD8="CalcOutput8";
        public const string CALC_OUTPUT_FIELD9="CalcOutput9";
        public const string CALC_OUTPUT_FIELD10="CalcOutput10";
        public const string CALC_OUTPUT_FIELD11="CalcOutput11";
        public const string CALC_OUTPUT_FIELD12="CalcOutput12";
        public const string CALC_OUTPUT_FIELD13="CalcOutput13";
        public const string CALC_OUTPUT_FIELD14="CalcOutput14";
        public const string CALC_OUTPUT_FIELD15="CalcOutput15";
        public const string CALC_OUTPUT_FIELD16="CalcOutput16";

        /// <summary>
        /// Each of the sixteen output type constants, and each of the sixteen input type constants
        /// below, is ScheduleSource.Unknown.
        /// </summary>
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE1=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE2=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE3=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE4=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE5=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE6=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE7=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE8=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE9=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE10=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE11=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE12=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE13=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE14=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE15=ScheduleSource.Unknown;
        public const ScheduleSource CALC_OUTPUT_FIELD_TYPE16=ScheduleSource.Unknown;

        public const ScheduleSource CALC_INPUT_FIELD_TYPE1=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE2=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE3=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE4=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE5=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE6=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE7=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE8=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE9=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE10=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE11=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE12=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE13=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE14=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE15=ScheduleSource.Unknown;
        public const ScheduleSource CALC_INPUT_FIELD_TYPE16=ScheduleSource.Unknown;

        /************ SRA worksheet task columns ***********/
        public const string TASK_SHEET_TEMPLATE = "Model";
        /// <summary>
        /// This value is SRA_PREFIX_INTERNAL_SHEET followed by TASK_SHEET_TEMPLATE, written as a
        /// literal; STATISTICS_RISKMEAN_TEMPLATE also names this sheet literally, so renaming it
        /// means editing both places.
        /// </summary>
        public const string TASK_SHEET_INTERNAL = "ro_SRA_Model";
        public const string CALC_COLUMN_PREFIX = "Simulated";
        /// <summary>
        /// Gives the number of header rows, two, at the top of the model sheet.
        /// </summary>
        public const int TASK_SHEET_TEMPLATE_HEADER_ROWS = 2;

        /// <summary>
        /// Each formula name here has a counterpart made by adding "Original" to the end, for
        /// example RiskCostPerUse and RiskCostPerUseOriginal.
        /// </summary>
        public const string FORMULA_COSTPERUSE_ORIGINAL = "RiskCostPerUseOriginal";
        public const string FORMULA_STDRATE_ORIGINAL = "RiskStdRateOriginal";
        public const string FORMULA_OVTRATE_ORIGINAL = "RiskOvtRateOriginal";
        public const string FORMULA_COSTPERUSE = "RiskCostPerUse";
        public const string FORMULA_STDRATE = "RiskStdRate";
        public const string FORMULA_OVTRATE = "RiskOvtRate";
        
        /// <summary>
        /// The duration, date, cost and critical path names follow the same "Original" pairing;
        /// RiskDelay and RiskAdditionalCost have no "Original" counterpart.
        /// </summary>
        public const string FORMULA_DURATION_ORIGINAL = "RiskDurationOriginal";
        public const string FORMULA_STARTDATE_ORIGINAL = "RiskStartDateOriginal";
        public const string FORMULA_FINISHDATE_ORIGINAL = "RiskFinishDateOriginal";
        public const string FORMULA_COST_ORIGINAL = "RiskCostOriginal";
        public const string FORMULA_CRITICALPATH_ORIGINAL = "RiskCriticalPathOriginal";
        public const string FORMULA_DURATION = "RiskDuration";
        public const string FORMULA_STARTDATE = "RiskStartDate";
        public const string FORMULA_FINISHDATE = "RiskFinishDate";
        public const string FORMULA_COST = "RiskCost";
        public const string FORMULA_CRITICALPATH = "RiskCriticalPath";
        public const string FORMULA_DELAY = "RiskDelay";
        public const string FORMULA_ADDITIONALCOST = "RiskAdditionalCost";

        /********** SRA worksheet statistics columns ***********/
        public const string STATISTICS_TASK_SHEET = "ro_SRA_Statistics";
        /// <summary>
        /// The header texts contain spaces; the matching names below drop the spaces and add the
        /// prefix "Statistics", so "Start Date" pairs with StatisticsStartDate.
        /// </summary>
        public const string STATISTICS_STARTDATE_HEADER = "Start Date";
        public const string STATISTICS_FINISHDATE_HEADER = "Finish Date";
        public const string STATISTICS_CRITICALPATH_HEADER = "Critical Path";
        public const string STATISTICS_DURATION_HEADER = "Duration";
        public const string STATISTICS_STARTDATE = "StatisticsStartDate";
        public const string STATISTICS_FINISHDATE = "StatisticsFinishDate";
        public const string STATISTICS_CRITICALPATH = "StatisticsCriticalPath";
        public const string STATISTICS_DURATION = "StatisticsDuration";
        /// <summary>
        /// {0} and {1} together form the cell address after the sheet name: string.Format with "C"
        /// and 3 gives "=RiskMean(ro_SRA_Model!C3)".
        /// </summary>
        public const string STATISTICS_RISKMEAN_TEMPLATE = @"=RiskMean(ro_SRA_Model!{0}{1})";

        /// <summary>
        /// CALCULATION_KEY_DURATION has the same text as STATISTICS_DURATION_HEADER, "Duration";
        /// the delay key is "TaskDelay", not "Delay".
        /// </summary>
        public const string CALCULATION_KEY_DURATION = "Duration";
        public const string CALCULATION_KEY_STARTDATE = "StartDate";
        public const string CALCULATION_KEY_FINISHDATE = "FinishDate";
        public const string CALCULATION_KEY_COST = "Cost";
        public const string CALCULATION_KEY_CRITICALPATH = "CriticalPath";
        public const string CALCULATION_KEY_CRITICALINDEX = "CriticalIndex";
        public const string CALCULATION_KEY_DELAY = "TaskDelay";
        public const string CALCULATION_KEY_ADDITIONALCOST = "AdditionalCost";
        public const string CALCULATION_KEY_EARLYFINISH = "EarlyFinish";
        public const string CALCULATION_KEY_EARLYSTART = "EarlyStart";
        public const string CALCULATION_KEY_LATEFINISH = "LateFinish";
        public const string CALCULATION_KEY_LATESTART = "LateStart";
    }

    /// <summary>
    /// A delegate to be fired when a file is chosen
    /// </summary>
    /// <param name="p_FileLocation"></param>
    internal delegate void FileSelectedDelegate(string p_FileLocation);

    /// <summary>
    /// Task Columns that are created and populated during the iteration loop
    /// </summary>
    enum CustomTaskColumnNames
    {
        /// <summary>
        /// No member sets a value, so the ordinals run from Optimistic = 0 to TruncationMax = 10,
        /// and the later members continue from Minimum = 11 to Milestone = 21; inserting or
        /// reordering a member shifts the number of every member after it.
        /// </summary>
        Optimistic,
        MostLikely,
        Pessimistic,
        Distribution,
        Param1,
        Param2,
        Param3,
        Param4,
        Param5,
        TruncationMin,
        TruncationMax,
        // Further uncertainty columns of the model sheet.
        Minimum, Maximum, MinimumPercentage, MostLikelyPercentage, MaximumPercentage, DistributionFormula, Truncate, TruncateMinimum, TruncateMaximum, Summary, Milestone
    }
}
