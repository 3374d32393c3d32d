using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Resources;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.CSharp.RuntimeBinder;
using BindingFlags = System.Reflection.BindingFlags;
using Excel = Microsoft.Office.Interop.Excel;
using GanttTimescaleUnit = DevExpress.XtraGantt.GanttTimescaleUnit;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using Settings = Galvator.Risk.SRA.SRASettings;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using DevExpress.Utils;

namespace Galvator.Risk.SRA
{
    static partial class Utility
    {
        /// <summary>
        /// Check if a column name corresponds to a custom duration column
        /// </summary>
        /// <returns></returns>
        internal static bool IsDurationTaskColumn(ColumnNames p_ColName)
        {
            // Lists built-in and user-defined duration columns. Duration1 to Duration10 are the
            // only user-defined ones included.
            switch (p_ColName)
            {
                //Pure durations
                case ColumnNames.Duration:
                    case ColumnNames.ActualDuration:
                    case ColumnNames.DelayedStart:
                    case ColumnNames.BaselineDuration:
                    case ColumnNames.BaselineCalendarDuration:
                    case ColumnNames.RemainingDuration:
                    case ColumnNames.FreeSlack:
                    case ColumnNames.TotalSlack:
                    case ColumnNames.StartSlack:
                    case ColumnNames.FinishSlack:
                    case ColumnNames.Lag:
                    //User-defined durations
                    case ColumnNames.Duration1:
                        case ColumnNames.Duration2:
                        case ColumnNames.Duration3:
                        case ColumnNames.Duration4:
                        case ColumnNames.Duration5:
                        case ColumnNames.Duration6:
                        case ColumnNames.Duration7:
                        case ColumnNames.Duration8:
                        case ColumnNames.Duration9:
                        case ColumnNames.Duration10:
                        return true;
                    default:
                        return false;
                }
            }

        /// <summary>
        /// Check if a column name corresponds to a custom multiple-valued string list column
        /// </summary>
        /// <returns></returns>
        internal static bool IsListTaskColumn(ColumnNames p_ColName)
            {
            // These columns hold several values in one cell.
            switch (p_ColName)
            {
                //Multiple-valued string lists
                case ColumnNames.Predecessors:
                case ColumnNames.ExternalFeedRisks:
                    case ColumnNames.ResponsiblePersons:
                    case ColumnNames.ResourceNames:
                    case ColumnNames.Successors:
                    return true;

                default:
                    return false;
            }
            }

        /// <summary>
        /// Check if a column name corresponds to a Yes/No custom boolean column
        /// </summary>
        /// <returns></returns>
        internal static bool IsYesNoTaskColumn(ColumnNames p_ColName)
        {
            // Flag1 to Flag20 are the user-defined flag columns included here.
            switch (p_ColName)
            {
                //Yes/No flags
                case ColumnNames.Active:
                    case ColumnNames.Critical:
                    case ColumnNames.Estimated:
                    case ColumnNames.External:
                    case ColumnNames.HideBar:
                    case ColumnNames.IgnoreResourceCalendar:
                    case ColumnNames.Marked:
                    case ColumnNames.Milestone:
                    case ColumnNames.Recurring:
                    case ColumnNames.Rollup:
                    case ColumnNames.Summary:
                    //User-defined flags
                    case ColumnNames.Flag1:
                        case ColumnNames.Flag2:
                        case ColumnNames.Flag3:
                        case ColumnNames.Flag4:
                        case ColumnNames.Flag5:
                        case ColumnNames.Flag6:
                        case ColumnNames.Flag7:
                        case ColumnNames.Flag8:
                        case ColumnNames.Flag9:
                        case ColumnNames.Flag10:
                        case ColumnNames.Flag11:
                        case ColumnNames.Flag12:
                        case ColumnNames.Flag13:
                        case ColumnNames.Flag14:
                        case ColumnNames.Flag15:
                        case ColumnNames.Flag16:
                        case ColumnNames.Flag17:
                        case ColumnNames.Flag18:
                        case ColumnNames.Flag19:
                        case ColumnNames.Flag20:
                        return true;
                    default:
                        return false;
                }
            }

        /// <summary>
        /// Check if a column name corresponds to a custom currency column
        /// </summary>
        /// <returns></returns>
        internal static bool IsCurrencyTaskColumn(ColumnNames p_ColName)
        {
            // Only Cost7 to Cost16 are included among the user-defined costs.
            switch (p_ColName)
            {
                //Actual costs
                case ColumnNames.ActualCost:
                    case ColumnNames.AddedCost:
                    case ColumnNames.BaselineCalendarCost:
                    case ColumnNames.BaselineCost:
                    case ColumnNames.RegularCost:
                    case ColumnNames.RemainingCost:
                    //User-defined costs
                    case ColumnNames.Cost7:
                        case ColumnNames.Cost8:
                        case ColumnNames.Cost9:
                        case ColumnNames.Cost10:
                        case ColumnNames.Cost11:
                        case ColumnNames.Cost12:
                        case ColumnNames.Cost13:
                        case ColumnNames.Cost14:
                        case ColumnNames.Cost15:
                        case ColumnNames.Cost16:
                        return true;
                    default:
                        return false;
                }
            }

        /// <summary>
        /// Check if a column name corresponds to a custom number column
        /// </summary>
        /// <returns></returns>
        internal static bool IsNumberTaskColumn(ColumnNames p_ColName)
        {
            // Only Number11 to Number30 are included.
            switch (p_ColName)
            {
                //User-defined numbers
                case ColumnNames.Number11:
                    case ColumnNames.Number12:
                    case ColumnNames.Number13:
                    case ColumnNames.Number14:
                    case ColumnNames.Number15:
                    case ColumnNames.Number16:
                    case ColumnNames.Number17:
                    case ColumnNames.Number18:
                    case ColumnNames.Number19:
                    case ColumnNames.Number20:
                    case ColumnNames.Number21:
                    case ColumnNames.Number22:
                    case ColumnNames.Number23:
                    case ColumnNames.Number24:
                    case ColumnNames.Number25:
                    case ColumnNames.Number26:
                    case ColumnNames.Number27:
                    case ColumnNames.Number28:
                    case ColumnNames.Number29:
                    case ColumnNames.Number30:
                        return true;
                    default:
                        return false;
                }
            }

        /// <summary>
        /// Check if a column name corresponds to a custom percent column
        /// </summary>
        /// <returns></returns>
        internal static bool IsPercentTaskColumn(ColumnNames p_ColName)
        {
            // SimulationSensitivityIndex is treated as a percentage here.
            switch (p_ColName)
            {
                //Percentages
                case ColumnNames.OtherPercentComplete:
                    case ColumnNames.PercentComplete:
                    case ColumnNames.PercentWork:
                    case ColumnNames.SimulationSensitivityIndex:
                return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Gets the column category for the specified task column name.
        /// </summary>
        /// <param name="p_ColName">The ColumnName enumeration value whose category is to be returned.</param>
        /// <returns>The TaskColumnCategory value corresponding the category to which the task column specified by p_ColName belongs.</returns>
        internal static TaskColumnCategory GetTaskColumnCategory(ColumnNames p_ColName)
            {
            #region User Defined
                //Special case to support all the possible user-defined enumeration value names
            if (IsCustomTaskColumn(p_ColName))
            {
                // Custom columns are tested first, so a name that also appears in another set
                // below is always reported as UserDefined. After that the first matching test
                // decides, in the order Costs, Dates, Durations, Flags, Percentages. Anything
                // unmatched falls back to General.
                return TaskColumnCategory.UserDefined;
            }
                #endregion
                if (IsCurrencyTaskColumn(p_ColName))
                {
                    return TaskColumnCategory.Costs;
                }
                else 
                {
                    if (IsDateTaskColumn(p_ColName))
                {
                    return TaskColumnCategory.Dates;
                }
                else 
                {
                    if (IsDurationTaskColumn(p_ColName))
                    {
                        return TaskColumnCategory.Durations;
                    }
                    else {
                    if (IsYesNoTaskColumn(p_ColName))
                    {
                        return TaskColumnCategory.Flags;
                    }
                    else 
                    {
                    if (IsPercentTaskColumn(p_ColName))
                    {
                        return TaskColumnCategory.Percentages;
                    }
                    else {
                    return TaskColumnCategory.General;
                        }
                       }
                      }
                     }
                   }
            }
    

        /// <summary>
        /// Returns the contiguous run of columns that follow p_ParentCol and have GroupLevel &gt;
        /// 0. The scan stops at the first column with level 0 or below. Example: levels [0,1,1,0,1]
        /// with the parent at index 0 give the columns at indices 1 and 2.
        /// </summary>
        internal static IEnumerable<TaskColumn> GetChildrenColumns(IEnumerable<TaskColumn> p_TaskCols, TaskColumn p_ParentCol)
        {
            var list = new List<TaskColumn>();
            var taskColList = p_TaskCols.ToArray();
            // If p_ParentCol is not in the sequence, IndexOf returns -1 and the scan starts at
            // index 0. The result is then the leading run of grouped columns, which is empty if
            // the first column has level 0 or below.
            for (int i = Array.IndexOf(taskColList, p_ParentCol) + 1; i < p_TaskCols.Count(); i++)
            {
                TaskColumn taskCol = taskColList[i];
                // Reaching a column at level 0 or below ends the group. Later grouped columns
                // belong to another parent and are never included.
                if (taskCol.GroupLevel <= 0)
                {
                    break;
                }

                list.Add(taskCol);
            }

            return list;
        }

        /// <summary>
        /// Checks if the specified SRA column name corresponds to a built-in grouping column that is the parent column of the specified task field.
        /// </summary>
        /// <param name="p_GroupColumn">The SRA column name to test whether it is the group column.</param>
        /// <param name="p_TaskCol">The task field whose parent group column is to be determined.</param>
        /// <returns></returns>
        internal static bool IsGroupColumn(ColumnNames p_GroupColumn, TaskColumn p_TaskCol)
        {
            // A null column throws instead of answering false.
            if (p_TaskCol == null)
            {
                throw new ArgumentNullException(nameof(p_TaskCol));
            }

            // Custom columns are classified by their CustomTaskColumnName, not by ColumnName. The
            // ColumnNames switch below is reached only for non-custom columns.
            if (p_TaskCol is CustomTaskColumn customTaskCol)
            {
                switch (customTaskCol.CustomTaskColumnName)
                {
                    case CustomTaskColumnNames.Distribution:
                    case CustomTaskColumnNames.Minimum:
                    case CustomTaskColumnNames.MostLikely:
                    case CustomTaskColumnNames.Maximum:
                    case CustomTaskColumnNames.MinimumPercentage:
                    case CustomTaskColumnNames.MostLikelyPercentage:
                    case CustomTaskColumnNames.MaximumPercentage:
                    case CustomTaskColumnNames.DistributionFormula:
                    case CustomTaskColumnNames.Truncate:
                    case CustomTaskColumnNames.TruncateMinimum:
                    case CustomTaskColumnNames.TruncateMaximum:
                        // All distribution and truncation parameters sit under the Duration
                        // column, so they match only that group.
                        return p_GroupColumn == ColumnNames.Duration;
                    default:
                        return false;
                }
            }

            switch (p_TaskCol.ColumnName)
            {
                case ColumnNames.DelayedStart:
                case ColumnNames.AddedCost:
                    // DelayedStart and AddedCost are grouped under ActualCost, not under Duration
                    // or Costs. Every other built-in column has no group parent.
                    return p_GroupColumn == ColumnNames.ActualCost;
                default:
                    return false;
            }
        }


        internal static string LocalizeMessage(RiskContext p_Context, string p_PartialResourceKey, string p_SubstitutionArg0 = null, string p_SubstitutionArg1 = null, string p_SubstitutionArg2 = null, string p_SubstitutionArg3 = null)
        {
            // All message lookups share the InfoMessage category and differ only by key prefix.
            // Here the key is "SRA_Message_" followed by p_PartialResourceKey.
            return p_Context.ResourceString(LocalizedStringCategory.InfoMessage, $"SRA_Message_{p_PartialResourceKey}", p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3);
        }
        internal static string LocalizeExcelStatus(RiskContext p_Context, string p_PartialResourceKey, string p_SubstitutionArg0 = null, string p_SubstitutionArg1 = null, string p_SubstitutionArg2 = null, string p_SubstitutionArg3 = null)
        {
            // The key is "SRA_ExcelStatus_" followed by p_PartialResourceKey.
            return p_Context.ResourceString(LocalizedStringCategory.InfoMessage, $"SRA_ExcelStatus_{p_PartialResourceKey}", p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3);
        }
        internal static string LocalizeMiscTex(RiskContext p_Context, string p_PartialResourceKey, string p_SubstitutionArg0 = null, string p_SubstitutionArg1 = null, string p_SubstitutionArg2 = null, string p_SubstitutionArg3 = null)
        {
            // The key is "SRA_MiscText_" followed by p_PartialResourceKey, resolved in the
            // context's culture.
            return p_Context.ResourceString(LocalizedStringCategory.InfoMessage, $"SRA_MiscText_{p_PartialResourceKey}", p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3);
        }
        internal static string LocalizeMiscTex(SRASchedule p_sraSchedule, string p_PartialResourceKey, string p_SubstitutionArg0 = null, string p_SubstitutionArg1 = null, string p_SubstitutionArg2 = null, string p_SubstitutionArg3 = null)
        {
            // Uses the schedule's import language instead of the context culture, so text written
            // to the model follows the imported schedule's language.
            return p_sraSchedule.Context.ResourceStringEx(p_sraSchedule.ImportSettings.Language, LocalizedStringCategory.InfoMessage, $"SRA_MiscText_{p_PartialResourceKey}", p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3);
        }
        internal static string LocalizeColumnNameDescription(WinFormsProductContext p_Context, ColumnNames p_ColName)
        {
            if (p_Context == null)
            {
                throw new ArgumentNullException(nameof(p_Context));
            }
            
            if (IsCustomTaskColumn(p_ColName))
            {
                // Splits a custom name into its letters and its trailing digits, for example
                // "Cost7" into "Cost" and "7". The description key uses only the letter part, so
                // Cost7 and Cost16 share "Risk.Schedule.ColumnNames_CostX_Description".
                var r = new Regex(@"([a-zA-Z]+)(\d+)");
                string strBase = r.Match(p_ColName.ToString()).Groups[1].Value;

                return p_Context.ResourceString(LocalizedStringCategory.EnumDescription, $"Risk.Schedule.ColumnNames_{strBase}X_Description");

               
            }
            else {
          
            // Non-custom columns take their description from the enum's "Description" entry.
            return p_Context.EnumString(p_ColName, false, "Description");
            }
        }
        internal static string LocalizeTaskTemplateDistributionType(RiskContext p_Context, TaskTemplateDistributionType p_DistributionType)
        {
            if (p_Context == null)
            {
                throw new ArgumentNullException(nameof(p_Context));
            }
         

            // Only None and Manual have localized text. Every other distribution type is shown by
            // its enum name in every language.
            if (p_DistributionType == TaskTemplateDistributionType.None || p_DistributionType == TaskTemplateDistributionType.Manual)
            {
                return p_Context.EnumString(p_DistributionType);
            }


            else return p_DistributionType.ToString();
        }
        internal static string LocalizeTaskTemplateDistributionType(SRASchedule p_sraSchedule, TaskTemplateDistributionType p_DistributionType)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }
            // This check mirrors the RiskContext overload, but the text is in the schedule's
            // import language rather than the context's current culture.
            if (p_DistributionType == TaskTemplateDistributionType.None || p_DistributionType == TaskTemplateDistributionType.Manual)
            {
                return p_sraSchedule.Context.EnumStringEx(p_sraSchedule.ImportSettings.Language, p_DistributionType, false);
            }
            else return p_DistributionType.ToString();
        }
        internal static string LocalizeAuditIssueType_GeneralDescription(RiskContext p_Context, AuditIssueType p_IssueType)
        {
            if (p_Context == null)
            {
                throw new ArgumentNullException(nameof(p_Context));
            }
            return p_Context.EnumString(p_IssueType, false, "GeneralDescription");
        }
        internal static string LocalizeAuditIssueType_SpecificDescription(RiskContext p_Context, AuditIssueType p_IssueType, string p_Value = "", string p_RelatedTaskID = "", string p_RelatedTaskName = "")
        {
            if (p_Context == null)
            {
                throw new ArgumentNullException(nameof(p_Context));
            }
            // The format string is looked up before the switch, so it is resolved even for issue
            // types that return null.
            string retVal = p_Context.EnumString(p_IssueType, false, "SpecificDescription");
            // The specific text is a composite format string, and each case supplies the arguments
            // its resource expects. Issue types listed under the null returns have no specific
            // description. Any type not listed throws, so a new AuditIssueType needs a case here.
            switch (p_IssueType)
            {
                //Regular audit types
                case AuditIssueType.LinkBetweenSummaryTasks:
                    // Placeholder {0} is the related task ID and {1} is its name.
                    return string.Format(retVal, p_RelatedTaskID, p_RelatedTaskName);
                case AuditIssueType.UnusedHammocks:
                    // Placeholder {2} carries p_Value after the related task ID and name.
                    return string.Format(retVal, p_RelatedTaskID, p_RelatedTaskName, p_Value);
                case AuditIssueType.MilestoneTaskWithDuration:
                    return string.Format(retVal, p_RelatedTaskID, p_RelatedTaskName, p_Value);
                case AuditIssueType.OutMostMilestone:
                case AuditIssueType.DateNotAMilestone:
                    return null;
                #region EVMaudit
                case AuditIssueType.TaskResourceFactorPlanned:
                    // These issue types format p_Value alone into {0}.
                    return string.Format(retVal, p_Value);
                #endregion
                case AuditIssueType.TaskResourceFactorCompleted:
                    return string.Format(retVal, p_Value);
                case AuditIssueType.TaskResourceFactorCost:
                    return string.Format(retVal, p_Value);
                case AuditIssueType.NoPredecessor:
                    return string.Format(retVal, p_Value);
                case AuditIssueType.NoSuccessor:
                    return string.Format(retVal, p_Value);
                case AuditIssueType.NoSummaryTaskTasks:
                    return string.Format(retVal, p_Value);
                case AuditIssueType.NoPredecessorSummaryTask:
                case AuditIssueType.NoSuccessorSummaryTask:
                case AuditIssueType.FinishWorkBeforeDataDate:
                case AuditIssueType.ActualCostNotFinishEndDataDateTasks:
                    return null;
                // The findings the schedule engine reports: the lag, constraint date or task value is placeholder {0}.
                case AuditIssueType.StartToFinish:
                case AuditIssueType.NegativeLags:
                case AuditIssueType.PositiveLags:
                case AuditIssueType.StartNoEarlierThan:
                case AuditIssueType.MustStartOn:
                case AuditIssueType.StartNoLaterThan:
                case AuditIssueType.FinishNoEarlierThan:
                case AuditIssueType.FinishNoLaterThan:
                case AuditIssueType.MustFinishOn:
                case AuditIssueType.OutOfSequence:
                case AuditIssueType.InProgressNonFlat:
                case AuditIssueType.ContainsSubProject:
                case AuditIssueType.ContainsManualTask:
                    return string.Format(retVal, p_Value);
                default:
                    throw new ArgumentOutOfRangeException(nameof(p_IssueType));
            }
        }

        /// <summary>
        /// Localizes the specified predecessor display string and returns the result.  The library can store the IDs of tasks, which are independent of localization.
        /// </summary>
        /// <param name="p_Context">The RiskContext object with which the localization is performed, providing access to culture information.</param>
        /// <param name="p_PredecessorDisplay">The non-empty untrimmed predecessor display item to display.</param>
        /// <returns></returns>
        internal static string LocalizePredecessorDisplay(RiskContext p_Context, string p_PredecessorDisplay)
        {
            // Null and empty input both return "" without a resource lookup. Otherwise the key is
            // "SRA_MiscText_PrecedenceRelation_" followed by the display text.
            return !string.IsNullOrEmpty(p_PredecessorDisplay)
                ? LocalizeMiscTex(p_Context, $"PrecedenceRelation_{p_PredecessorDisplay}")
                : "";
        }

        /// <summary>
        /// Localizes the specified duration display string and returns the result.  The library can store the generic forms of duration display strings, which are independent of localization.
        /// </summary>
        /// <param name="p_Context">The RiskContext object with which the localization is performed, providing access to culture information.</param>
        /// <param name="p_DurationDisplay">The non-empty duration display item to display.</param>
        /// <returns></returns>
        internal static string LocalizeDurationDisplay(RiskContext p_Context, string p_DurationDisplay)
        {
            // The key is "SRA_MiscText_TimeUnit_" followed by the display text, so every display
            // value needs a matching resource entry.
            return LocalizeMiscTex(p_Context, $"TimeUnit_{p_DurationDisplay}");
        }

        /// <summary>
        /// Provides a general wrapper for the TimeUnitLocalizer delegate using the LocalizeDurationDisplay function.
        /// </summary>
        /// <param name="p_Context">The RiskContext object with which the localization is performed, providing access to culture information.</param>
        /// <param name="p_TimeUnitText">The TimeUnitText value to localize.</param>
        /// <returns></returns>
        internal static string TimeUnitLocalizerWrapper(object p_Context, TimeUnitText p_TimeUnitText)
        {
            // p_Context is typed as object to fit the delegate signature. The cast throws
            // InvalidCastException if it is not a RiskContext.
            return LocalizeDurationDisplay((RiskContext)p_Context, p_TimeUnitText.ToString());
        }

        /// <summary>
        /// Provides a general wrapper for the PredecessorDisplayLocalizer delegate using the LocalizePredecessorDisplay function.
        /// </summary>
        /// <param name="p_Context">The RiskContext object with which the localization is performed, providing access to culture information.</param>
        /// <param name="p_PredecessorDisplay"></param>
        /// <returns></returns>
        internal static string LocalizePredecessorDisplayWrapper(object p_Context, string p_PredecessorDisplay)
        {
            // Same cast rule as TimeUnitLocalizerWrapper: p_Context must be a RiskContext.
            return LocalizePredecessorDisplay((RiskContext)p_Context, p_PredecessorDisplay);
        }

        /// <summary>
        /// Produces a localized string for the specified enumeration value, optionally concatenating any provided extra text.
        /// </summary>
        /// <typeparam name="T">The type of enumeration that includes the specified p_Type value.</typeparam>
        /// <param name="p_Context">The WinFormsProductContext object with which localization is to be performed.  This is required even if the provided p_Type or p_ExtraContent is not localized, because the product name is localized.</param>
        /// <param name="p_Type">The value for which to produce a localized string.  Normally this will be an enumeration value that represents a fixed set of possibilities within the SRA software.</param>
        /// <param name="p_IncludeAcceleratorKeysIfAvailable">A value indicating whether to include any specified accelerator which can then be used to indicate the appropriate character in the localized string.</param>
        /// <param name="p_ExtraContent">Extra, fixed content that may need to be concatenated with the localized p_Type value.  For example: "Task 1, Task 2, and Task 3".  If this is null, zero-length, or whitespace only, it will be ignored.</param>
        /// <returns>The localized string for the specified p_Type value, including accelerator keys if requested and available, and any provided p_ExtraContent.</returns>
        internal static string LocalizeEnumType<T>(WinFormsProductContext p_Context, T p_Type, bool p_IncludeAcceleratorKeysIfAvailable = false, string p_ExtraContent = null) where T : Enum
            {
            if (p_Context == null)
            {
                throw new ArgumentNullException(nameof(p_Context));
            }

            // p_Context is required even when p_ExtraContent is the only text needed.
            return p_Context.EnumString(p_Type, p_IncludeAcceleratorKeysIfAvailable, p_ExtraContent);

        }

        /// <summary>
        /// Produces a localized string for the specified enumeration value, optionally concatenating any provided extra text.
        /// </summary>
        /// <typeparam name="T">The type of enumeration that includes the specified p_Type value.</typeparam>
        /// <param name="p_sraSchedule">The SRAschedule object with which localization is to be performed.</param>
        /// <param name="p_Type">The value for which to produce a localized string.  Normally this will be an enumeration value that represents a fixed set of possibilities within the SRA software.</param>
        /// <param name="p_IncludeAcceleratorKeysIfAvailable">A value indicating whether to include any specified accelerator which can then be used to indicate the appropriate character in the localized string.</param>
        /// <param name="p_ExtraContent">Extra, fixed content that may need to be concatenated with the localized p_Type value.  For example: "Task 1, Task 2, and Task 3".  If this is null, zero-length, or whitespace only, it will be ignored.</param>
        /// <returns>The localized string for the specified p_Type value, including accelerator keys if requested and available, and any provided p_ExtraContent.</returns>
        internal static string LocalizeEnumType<T>(SRASchedule p_sraSchedule, T p_Type, bool p_IncludeAcceleratorKeysIfAvailable = false, string p_ExtraContent = null) where T : Enum
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }
            // Resolved in the schedule's import language rather than the context culture.
            return p_sraSchedule.Context.EnumStringEx(p_sraSchedule.ImportSettings.Language, p_Type, p_IncludeAcceleratorKeysIfAvailable, p_ExtraContent);
        }
        /// <summary>
        /// Produces a localized string for the specified common string value.
        /// </summary>
        /// <param name="p_sraSchedule">The SRAschedule object with which localization is to be performed.</param>
        /// <param name="p_Type">The common string value for which to produce a localized string.</param>
        /// <returns>The localized string for the specified p_Type value.</returns>
        internal static string LocalizeEnumType(SRASchedule p_sraSchedule, CommonString p_Type)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }
            // Resolved in the schedule's import language rather than the context culture.
            return p_sraSchedule.Context.CommonStringEx(p_sraSchedule.ImportSettings.Language, p_Type);
        }
        /// <summary>
        /// This function does some munging of column names to ensure that their enumeration descriptions are looked up properly.
        /// This is necessary because of the naming convention chosen to encode the actual task field name index within the enumeration name.
        /// </summary>
        /// <param name="p_Context"></param>
        /// <param name="p_ColName"></param>
        /// <returns></returns>
        internal static string LocalizeEnumType(WinFormsProductContext p_Context, ColumnNames p_ColName)
        {
            if (p_Context == null)
            {
                throw new ArgumentNullException(nameof(p_Context));
            }



            if (IsCustomTaskColumn(p_ColName))
            {
                var r = new Regex(@"([a-zA-Z]+)(\d+)");
                Match match = r.Match(p_ColName.ToString());
                string strBase = match.Groups[1].Value;
                string num = match.Groups[2].Value;

                // The digits are passed as the substitution argument, so "Cost7" looks up
                // "Risk.Schedule.ColumnNames_CostX" with "7" filled in. One resource entry then
                // serves every numbered field of a kind.
                return p_Context.ResourceString(LocalizedStringCategory.EnumDescription, $"Risk.Schedule.ColumnNames_{strBase}X", num);
            }
            else
            {
                // Non-custom columns map one-to-one to an enum resource entry.
                return p_Context.EnumString(p_ColName);
            }
        }


        /// <summary>
        /// This function does some munging of column names to ensure that their enumeration descriptions are looked up properly.
        /// This is necessary because of the naming convention chosen to encode the actual task field name index within the enumeration name.
        /// </summary>
        /// <param name="p_sraSchedule"></param>
        /// <param name="p_ColName"></param>
        /// <returns></returns>
        internal static string LocalizeEnumType(SRASchedule p_sraSchedule, ColumnNames p_ColName)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }
            if (IsCustomTaskColumn(p_ColName))
            {
                //Distinguish the base column name (e.g. Cost or Date) from the integer that follows it.
                CustomField customField = p_sraSchedule.Schedule.AvailableCustomFields.CustomFields.SingleOrDefault(x => x.FieldName == GetReferenceName(p_ColName, false));
                if (customField != null)
                {
                    return customField.Alias;
                }
                else
                {
                    // Used only when the schedule defines no alias for this field. It builds the
                    // same base-name and number key as the context overload, but in the schedule's
                    // import language.
                    var r = new Regex(@"([a-zA-Z]+)(\d+)");
                    Match match = r.Match(p_ColName.ToString());
                    string strBase = match.Groups[1].Value;
                    string num = match.Groups[2].Value;


                    return p_sraSchedule.Context.ResourceStringEx(p_sraSchedule.ImportSettings.Language, LocalizedStringCategory.EnumDescription, $"Risk.Schedule.ColumnNames_{strBase}X", num);
                }
            }
            else
            {
                // Non-custom columns are resolved in the schedule's import language.
                return p_sraSchedule.Context.EnumStringEx(p_sraSchedule.ImportSettings.Language, p_ColName, false);
            }
        }



        internal static string LocalizeEnumType(RiskContext p_Context, GanttTimescaleUnit p_GanttTimescaleUnit)
        {
            // Enum.GetName returns null for a value outside the enum, and the key then ends at
            // "SRA_GanttTimescaleUnit_".
            return p_Context.ResourceString(LocalizedStringCategory.InfoMessage, $"SRA_GanttTimescaleUnit_{Enum.GetName(typeof(GanttTimescaleUnit), p_GanttTimescaleUnit)}");
        }
        /// <summary>
        /// Returns the number of exported tasks that are marked as summary, non-summary, and milestones.
        /// </summary>
        /// <param name="p_sraSchedule">The SRASchedule object that contains the schedule.</param>
        /// <param name="p_SummaryTasks">Returns the number of exported summary tasks.</param>
        /// <param name="p_SubTasks">Returns the number of exported non-summary tasks.</param>
        /// <param name="p_MilestoneTasks">Returns the number of exported milestone tasks.</param>
        /// <returns></returns>
        internal static int CountTasksInSRAModel(SRASchedule p_sraSchedule, ref int p_SummaryTasks, ref int p_SubTasks, ref int p_MilestoneTasks)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }

            foreach (ITask task in p_sraSchedule.Schedule.Tasks)
            {
                // A task that is both summary and milestone is counted as summary, because
                // IsSummary is tested first. Each task lands in exactly one of the three counters.
                if (task.IsSummary)
                {
                    // The counters are incremented, not assigned, so the caller must pass them in
                    // as zero to get counts for this schedule alone.
                    p_SummaryTasks++;
                }
                else if (task.IsMilestone)
                {
                    p_MilestoneTasks++;
                }
                else
                {
                    p_SubTasks++;
                }
            }
            // The return value is the total task count, which equals the sum of the three
            // increments made by this call.
            return p_sraSchedule.Schedule.Tasks.Count;
        }

        /// <summary>
        /// Returns the number of exported tasks that have the specified SRA template distribution type.
        /// </summary>
        /// <param name="p_sraSchedule">The SRASchedule object that contains the schedule.</param>
        /// <param name="p_DistributionType">SRA template distribution type.</param>
        /// <returns></returns>
        internal static int CountTasksWithDistributionTypeInSRAModel(SRASchedule p_sraSchedule, TaskTemplateDistributionType p_DistributionType)
            {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }

            RiskContext context = p_sraSchedule.Context;
            // Reads the Distribution column of the task template sheet. Its values are used as
            // text, as the comparison below shows.
            Excel.Range range = GetRangeByColumnName(p_sraSchedule.Settings.TaskTemplateWS.ws, CustomTaskColumnNames.Distribution);
            var fv = (Array)XLRange.GetFormulaXObjectLocal(context, range);
           

            // Computed once outside the loop, because every row is compared with the same text.
            string strTaskTemplateDistributionType = LocalizeTaskTemplateDistributionType(p_sraSchedule, p_DistributionType);

            int total = 0;
            // Excel returns range values as a 1-based two-dimensional array, so rows run from 1 to
            // GetLength(0) and the single column is index 1.
            for (int lI = 1; lI <= fv.GetLength(0); lI++)
            {
                var value = fv.GetValue(lI, 1);
                // The cells hold display text, so the match is against the distribution name in
                // the schedule's import language. None and Manual are localized, and every other
                // type is compared by its enum name. The comparison is exact and case-sensitive.
                if (value != null && ((dynamic)value).Equals(strTaskTemplateDistributionType))
                {
                    total++;
                }
            }

            return total;
            }


        /// <summary>
        /// Returns the number of exported tasks that have a truncated duration.  A task has a truncated duration when the column is of the form: "=RiskTruncate(_xllpiduration_,_xllpiduration_,lower_value,upper_value)"
        /// </summary>
        /// <param name="p_sraSchedule">The SRASchedule object that contains the schedule.</param>
        /// <returns></returns>
        internal static int CountTasksWithTruncatedDurationsInSRAModel(SRASchedule p_sraSchedule)
            {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }

            RiskContext context = p_sraSchedule.Context;
            // XlCalculationNone is passed so the range is read as it stands in the sheet.
            Excel.Range range = GetRangeByColumnName(p_sraSchedule.Settings.TaskTemplateWS.ws, ColumnNames.Duration, CalculationType.XlCalculationNone);
            var fv = (Array)XLRange.GetFormulaXObjectLocal(context, range);

            int total = 0;
            for (int lI = 1; lI <= fv.GetLength(0); lI++)
            {
                var value = fv.GetValue(lI, 1);
                // Counts any formula that contains "RiskTruncate" anywhere, with case-sensitive
                // matching. The full form shown in the summary is not checked.
                if (value != null && ((dynamic)value).ToString().Contains("RiskTruncate"))
                {
                    total++;
                }
            }

            return total;
            }


        /// <summary>
        /// Returns the number of exported tasks that have a delayed start.  A task has a delayed start when the column is not an empty string or "0."
        /// </summary>
        /// <param name="p_sraSchedule">The SRASchedule object that contains the schedule.</param>
        /// <returns></returns>
            internal static int CountTasksWithDelayedStartInSRAModel(SRASchedule p_sraSchedule)
            {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }

            RiskContext context = p_sraSchedule.Context;
            Excel.Range range = GetRangeByColumnName(p_sraSchedule.Settings.TaskTemplateWS.ws, ColumnNames.DelayedStart, CalculationType.XlCalculationNone);
            var fv = (Array)XLRange.GetFormulaXObjectLocal(context, range);

            int total = 0;
            for (int lI = 1; lI <= fv.GetLength(0); lI++)
            {
                var value = fv.GetValue(lI, 1);
                // Only cell values that equal exactly the strings "" or "0" are treated as having
                // no delay. Any other value is counted, including other text such as "0.0" and
                // values that are not strings.
                if (value != null && !((dynamic)value).Equals("") && !((dynamic)value).Equals("0"))
                {
                    total++;
                }
            }

            return total;
            }


        /// <summary>
        /// Returns the number of exported tasks that have added costs.  A task has an added cost when the column is not an empty string or "0."
        /// </summary>
        /// <param name="p_sraSchedule">The SRASchedule object that contains the schedule.</param>
        /// <returns></returns>
        internal static int CountTasksWithAddedCostInSRAModel(SRASchedule p_sraSchedule)
            {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }

            RiskContext context = p_sraSchedule.Context;
            Excel.Range range = GetRangeByColumnName(p_sraSchedule.Settings.TaskTemplateWS.ws, ColumnNames.AddedCost, CalculationType.XlCalculationNone);
            var fv = (Array)XLRange.GetFormulaXObjectLocal(context, range);

            int total = 0;
            for (int lI = 1; lI <= fv.GetLength(0); lI++)
            {
                var value = fv.GetValue(lI, 1);
                // Same rule as for delayed start: only the exact strings "" and "0" mean no added
                // cost.
                if (value != null && !((dynamic)value).Equals("") && !((dynamic)value).Equals("0"))
                {
                    total++;
                }
            }

            return total;
            } 

        /// <summary>
        /// Checks whether there is any selected task that is effective (not deleted) and active.
        /// </summary>
        /// <param name="p_sraSchedule">The SRASchedule object that contains the schedule.</param>
        /// <param name="p_TaskIndices">The indices of the tasks to check.  The method defaults to checking all tasks if this is not specified.</param>
        /// <returns>Whether there is any effective and active selected task.</returns>
        internal static bool AnyActiveTask(SRASchedule p_sraSchedule, IEnumerable<int> p_TaskIndices = null)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException(nameof(p_sraSchedule));
            }
            // A null p_TaskIndices means all tasks are checked. An empty sequence is different: no
            // task is checked and the result is false.
            if (p_TaskIndices is null)
            {
                foreach (ITask task in p_sraSchedule.Schedule.Tasks)
                {
                    if (task.IsActive)
                    {
                        // Returns on the first active task found, so the remaining tasks are not
                        // inspected.
                        return true;
                    }
                }
            }
            else
            {
                foreach (int index in p_TaskIndices)
                {
                    // Each index is passed straight to Item, so it must follow that collection's
                    // indexing convention.
                    if (p_sraSchedule.Schedule.Tasks.Item(index).IsActive)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        public static string GetSelectKeys<ColumnNames>(
            this IDictionary<ColumnNames, bool> dictionary)
        {
            // The type parameter named ColumnNames hides the enum of the same name, so this works
            // for any key type. It joins the keys whose value is true, using their ToString text.
            // Example: {A:true, B:false, C:true} gives "A,C", and a dictionary with no true values
            // gives "".
            return string.Join(",", dictionary.Where(v => v.Value).Select(v => v.Key).ToList());
        }
    }
}
