/*
 * Turns a task's raw column value into display text for an SRA schedule, and builds a task's
 * distribution inputs from its template settings. Those inputs are the optimistic, most likely and
 * pessimistic values, the "=" formula strings for param1 to param3, the param4 and param5 values,
 * and the truncation bounds. The formatter fetches the raw value, then picks a path by column:
 * plain string, whole number, date, plain number, duration or work with a unit-specific pattern,
 * currency, percentage, yes/no, or localized enum. Date columns get a range value from
 * GetDistributedRangeByDurationType. The builders share one pattern: reject null settings, then
 * switch on template type or distribution type. The methods here keep no state of their own, so
 * they can be called in any order.
 */
namespace Galvator.Risk.SRA {
  using System;

  using Galvator.DT.Core;
  using Galvator.Risk.Main;
  using Galvator.Risk.Schedule;

  /// <summary>
  /// Implements the utility class
  /// </summary>
  internal static partial class Utility 
  {
    /// <summary>
    /// Gets the task field value.
    /// </summary>
    /// <param name="p_sraSchedule">Sra schedule.</param>
    /// <param name="p_Task">Task value</param>
    /// <param name="p_ColumnName">Column Name.</param>
    /// <returns>
    /// A string of Column Value.
    /// </returns>
    internal static string GetSRATaskFieldValueFormatted(SRASchedule p_sraSchedule, ITask p_Task, ColumnNames p_ColumnName) {
      // The raw value is looked up in the underlying Schedule, while the SRASchedule wrapper
      // supplies the Context used for localized text and the language passed to the formatter.
      object value = Galvator.Risk.SRA.Utility.GetSRATaskFieldValue(p_sraSchedule.Schedule, p_Task, p_ColumnName);
      // A null value returns the localized "no value" text before any cast runs. Because of this,
      // no case below needs its own null check; unboxing null to double or DateTime would
      // otherwise throw.
      if (value == null) {
        return p_sraSchedule.Context.CommonString(CommonString.NoValue);
      }

      switch (p_ColumnName) {
        case ColumnNames.ID:
        case ColumnNames.UniqueID:
        case ColumnNames.OutlineNumber:
        case ColumnNames.OriginalUID:
          // "{0:F0}" prints a numeric value with no decimals, rounding as it goes, so 12.0 gives
          // "12" and 12.6 gives "13". A string value is not IFormattable, so the specifier is
          // ignored and the text passes through unchanged.
          return String.Format("{0:F0}", value);

        case ColumnNames.Name:
        case ColumnNames.DurationEstimate:
        case ColumnNames.ActualDurationEstimate:
        case ColumnNames.RemainingDurationEstimate:
        case ColumnNames.WorkEstimate:
        case ColumnNames.ActualWorkEstimate:
        case ColumnNames.RemainingWorkEstimate:
        case ColumnNames.RegularWorkEstimate:
        case ColumnNames.FreeSlackDurationEstimate:
        case ColumnNames.TotalSlackDurationEstimate:
        case ColumnNames.LatestStatusFormula:
        case ColumnNames.EarliestStatusFormula:
        case ColumnNames.NumericalConstraintDateFormula:
        case ColumnNames.NumericalStatusFormula:
        case ColumnNames.ExecutionDependency:
        case ColumnNames.ReporcalDependency:
        case ColumnNames.AdditionDependency:
        case ColumnNames.SubstractionDependency:
        case ColumnNames.MultiplicationDependency:
        case ColumnNames.DivisionDependency:
        case ColumnNames.LatestStatusDependency:
        case ColumnNames.EarliestStatusDependency:
        case ColumnNames.NumericalConstraintDateDependency:
        case ColumnNames.NumericalStatusDependency:
        case ColumnNames.ExecutionDependencyFormula:
        case ColumnNames.ReporcalDependencyFormula:
        case ColumnNames.AdditionDependencyFormula:
        case ColumnNames.SubstractionDependencyFormula:
        case ColumnNames.MultiplicationDependencyFormula:
        case ColumnNames.DivisionDependencyFormula:
        case ColumnNames.LatestStatusDependencyFormula:
        case ColumnNames.EarliestStatusDependencyFormula:
        case ColumnNames.NumericalConstraintDateDependencyFormula:
        case ColumnNames.NumericalStatusDependencyFormula:
        case ColumnNames.RegularWorkEstimateFormula:
        case ColumnNames.WorkEstimateFormula:
        case ColumnNames.ActualWorkEstimateFormula:
        case ColumnNames.RemainingWorkEstimateFormula:
        case ColumnNames.DurationEstimateFormula:
        case ColumnNames.ActualDurationEstimateFormula:
        case ColumnNames.RemainingDurationEstimateFormula:
        case ColumnNames.FreeSlackDurationEstimateFormula:
        case ColumnNames.TotalSlackDurationEstimateFormula:
        case ColumnNames.NamedCriterion:
        case ColumnNames.BidOutOfBoundsDependency:
        case ColumnNames.BidOutOfBoundsDependencyFormula:
        case ColumnNames.BidOutOfBoundsStatus:
        case ColumnNames.BidOutOfBoundsStatusUsedVariable:
        case ColumnNames.BidOutOfBoundsErrorMessageUsedVariable:
        case ColumnNames.BidOutOfBoundsTranslatedLink:
        case ColumnNames.BidOutOfBoundsErrorMessage:
        case ColumnNames.BidOutOfBoundsUsedVariable:
        case ColumnNames.ExecutionDependencyUsedVariable:
        case ColumnNames.ReporcalDependencyUsedVariable:
        case ColumnNames.AdditionDependencyUsedVariable:
        case ColumnNames.SubstractionDependencyUsedVariable:
        case ColumnNames.MultiplicationDependencyUsedVariable:
        case ColumnNames.DivisionDependencyUsedVariable:
        case ColumnNames.NumericalConstraintErrorMessageUsedVariable:
        case ColumnNames.NumericalConstraintStatusUsedVariable:
        case ColumnNames.EarliestDatesErrorMessageUsedVariable:
        case ColumnNames.EarliestDatesStatusUsedVariable:
        case ColumnNames.LatestDatesErrorMessageUsedVariable:
        case ColumnNames.LatestDatesStatusUsedVariable:
        case ColumnNames.ExecutionDependencyError:
        case ColumnNames.ReporcalDependencyError:
        case ColumnNames.AdditionDependencyError:
        case ColumnNames.SubstractionDependencyError:
        case ColumnNames.MultiplicationDependencyError:
        case ColumnNames.DivisionDependencyError:
          // Name, estimate, formula, dependency, variable and error columns are returned as
          // stored. The direct cast requires the value to be a string and throws for any other
          // type.
          return (string)value;

        case ColumnNames.StartDate:
        case ColumnNames.FinishDate:
        case ColumnNames.Deadline:
        case ColumnNames.ConstraintDate:
        case ColumnNames.Resume:
        case ColumnNames.BilateralDueDate:
        case ColumnNames.BilateralLate:
        case ColumnNames.StartPercentile:
        case ColumnNames.FinishPercentile:
        case ColumnNames.StartConfidence:
        case ColumnNames.FinishConfidence:
        case ColumnNames.StartVariance:
        case ColumnNames.FinishVariance:
        case ColumnNames.StartCov:
        case ColumnNames.FinishCov:
        case ColumnNames.StartSkewness:
        case ColumnNames.FinishSkewness:
        case ColumnNames.StartKurtosis:
        case ColumnNames.FinishKurtosis:
        case ColumnNames.PeakImpactDateSensitivities1:
        case ColumnNames.PeakImpactDateSensitivities2:
        case ColumnNames.PeakImpactDateSensitivities3:
        case ColumnNames.PeakImpactDateSensitivities4:
        case ColumnNames.PeakImpactDateSensitivities5:
        case ColumnNames.PeakImpactDateSensitivities6:
        case ColumnNames.PeakImpactDateSensitivities7:
        case ColumnNames.PeakImpactDateSensitivities8:
        case ColumnNames.PeakImpactDateSensitivities9:
        case ColumnNames.PeakImpactDateSensitivities10: {
          // The value must be a boxed DateTime. It is converted to an OLE Automation date so the
          // formatter receives a number: whole days plus a fraction for the time of day, so noon
          // on a given day ends in .5.
          DateTime dateValue = (DateTime)value;
          // The second formatter argument for dates comes from the task's DurationType via the
          // mapping below. For example, a task measured in hours passes 10, and one measured in
          // days passes 1000.
          int distributedRange = Galvator.Risk.SRA.Utility.GetDistributedRangeByDurationType(p_Task.DurationType);
          // Dates use the DateValue category. The "$" here, as in the other non-currency cases, is
          // a fixed argument; only the cost group passes the schedule's own currency symbol.
          return FormatUtil.FormatDistributedValue(dateValue.ToOADate(), distributedRange, NumberFormatCategory.DateValue, p_sraSchedule.Context.Language, true, "$", false);
        }

        case ColumnNames.StartSensitivities1:
        case ColumnNames.StartSensitivities2:
        case ColumnNames.StartSensitivities3:
        case ColumnNames.StartSensitivities4:
        case ColumnNames.StartSensitivities5:
        case ColumnNames.StartSensitivities6:
        case ColumnNames.StartSensitivities7:
        case ColumnNames.StartSensitivities8:
        case ColumnNames.StartSensitivities9:
        case ColumnNames.StartSensitivities10:
        case ColumnNames.FinishSensitivities1:
        case ColumnNames.FinishSensitivities2:
        case ColumnNames.FinishSensitivities3:
        case ColumnNames.FinishSensitivities4:
        case ColumnNames.FinishSensitivities5:
        case ColumnNames.FinishSensitivities6:
        case ColumnNames.FinishSensitivities7:
        case ColumnNames.FinishSensitivities8:
        case ColumnNames.FinishSensitivities9:
        case ColumnNames.FinishSensitivities10: {
          double doubleValue = Convert.ToDouble(value);
          return FormatUtil.FormatDistributedValue(doubleValue, doubleValue, NumberFormatCategory.Normal, p_sraSchedule.Context.Language, true, "$", false);
        }

        case ColumnNames.Duration:
        case ColumnNames.DurationActual:
        case ColumnNames.RemainingDuration:
        case ColumnNames.BackloggedDuration:
        case ColumnNames.ScheduledRemainingBackloggedDuration:
        case ColumnNames.ScheduledStandardDeviationDuration:
          // The duration pattern is built from the task's elapsed and estimated flags and its
          // DurationUnit. Because it is handed to double.ToString, it acts as a .NET numeric
          // format string that decides the decimals and any literal text shown.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit));

        case ColumnNames.ActualBackloggedDuration:
          // This is the only duration case that takes the Actual-prefixed elapsed and estimated
          // flags together with ActualDurationUnit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.ActualIsElapsed, p_Task.ActualIsEstimated, p_Task.ActualDurationUnit));

        case ColumnNames.RemainingStandardDeviationDuration:
          // Here the scheduled elapsed and estimated flags are combined with the
          // remaining-duration unit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.RemainingDurationUnit));

        case ColumnNames.ScheduledWork:
        case ColumnNames.BackloggedWork:
        case ColumnNames.ScheduledRemainingBackloggedWork:
        case ColumnNames.ScheduledStandardDeviationWork:
          // Work columns reuse GetDurationFormat, with the scheduled flags and the task's
          // WorkUnit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.WorkUnit));

        case ColumnNames.BacklogRegularWork:
          // Regular work uses the scheduled flags and RegularWorkUnit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.RegularWorkUnit));
          
        case ColumnNames.ActualBackloggedWork:
          // Actual backlogged work uses the Actual-prefixed flags and ActualWorkUnit, matching the
          // actual backlogged duration case.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.ActualIsElapsed, p_Task.ActualIsEstimated, p_Task.ActualWorkUnit));
          
        case ColumnNames.RemainingStandardDeviationWork:
          // Remaining standard deviation of work uses the scheduled flags and RemainingWorkUnit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.RemainingWorkUnit));
          
        case ColumnNames.FreeSlack:
          // Free slack is formatted with its own unit, FreeSlackDurationUnit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.FreeSlackDurationUnit));

        case ColumnNames.TotalSlack:
          // Total slack is formatted with TotalSlackDurationUnit.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.TotalSlackDurationUnit));

        case ColumnNames.DurationEstimate1:
          // DurationEstimate1 to DurationEstimate10 each pair with the DurationUnit of the same
          // index. A further estimate column would need its own case and unit here, or it falls
          // through to the default throw.
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit1));

        case ColumnNames.DurationEstimate2:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit2));

        case ColumnNames.DurationEstimate3:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit3));

        case ColumnNames.DurationEstimate4:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit4));

        case ColumnNames.DurationEstimate5:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit5));

        case ColumnNames.DurationEstimate6:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit6));

        case ColumnNames.DurationEstimate7:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit7));

        case ColumnNames.DurationEstimate8:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit8));

        case ColumnNames.DurationEstimate9:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit9));

        case ColumnNames.DurationEstimate10:
          return ((double)value).ToString(Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit10));

        case ColumnNames.ScheduledCost:
        case ColumnNames.ActualScheduledCost:
        case ColumnNames.RemainingScheduledCost:
        case ColumnNames.ActualSpentWork:
        case ColumnNames.BackloggedCost:
        case ColumnNames.ScheduledRemainingBackloggedCost:
        case ColumnNames.ScheduledStandardDeviationCost:
        case ColumnNames.RegularCost:
        case ColumnNames.OvertimeCost:
        case ColumnNames.TotalCost:
        case ColumnNames.ExpectedCost:
        case ColumnNames.ExpectedActualCost:
        case ColumnNames.ExpectedRemainingCost:
        case ColumnNames.ExpectedActualBackloggedCost:
        case ColumnNames.ExpectedScheduledBackloggedCost:
        case ColumnNames.ExpectedRemainingBackloggedCost:
        case ColumnNames.OvertimeCost1:
        case ColumnNames.OvertimeCost2:
        case ColumnNames.OvertimeCost3:
        case ColumnNames.OvertimeCost4:
        case ColumnNames.OvertimeCost5:
        case ColumnNames.OvertimeCost6:
        case ColumnNames.OvertimeCost7:
        case ColumnNames.OvertimeCost8:
        case ColumnNames.OvertimeCost9:
        case ColumnNames.OvertimeCost10: {
          // Cost columns use the Currency category with the schedule's CurrencySymbol. As with
          // sensitivities, the converted value is passed twice.
          double costValue = Convert.ToDouble(value);
          return FormatUtil.FormatDistributedValue(costValue, costValue, NumberFormatCategory.Currency, p_sraSchedule.Context.Language, true, p_sraSchedule.Schedule.CurrencySymbol, false);
        }

        case ColumnNames.ExpectedImpactLevel:
        case ColumnNames.ExpectedImpactLevelExplanation:
        case ColumnNames.ExpectedImpactAreaIds:
        case ColumnNames.ExpectedImpactAreaExplanation:
          // These columns are unboxed with a direct cast, so their stored value must be a double.
          // They are formatted as Percentage with 0 as the second argument.
          return FormatUtil.FormatDistributedValue((double)value, 0d, NumberFormatCategory.Percentage, p_sraSchedule.Context.Language, true, "$", false);

        case ColumnNames.Milestone:
        case ColumnNames.Critical:
        case ColumnNames.Summary:
        case ColumnNames.OriginalSummary:
        case ColumnNames.PersistFinish:
          // Convert.ToBoolean maps numbers as well as bools, with zero giving false. A stored 0
          // therefore shows the localized "No" and 1 shows "Yes".
          bool booleanValue = Convert.ToBoolean(value);
          return booleanValue
                   ? p_sraSchedule.Context.CommonString(CommonString.Yes)
                   : p_sraSchedule.Context.CommonString(CommonString.No);

        case ColumnNames.UsedInSimulation:
        case ColumnNames.ConstraintType:
        case ColumnNames.DeadlineType:
          // Casting to the base Enum type accepts any boxed enum, so these three columns can hold
          // different enum types and still share one localization call.
          var enumValue = (Enum)value;
          return LocalizeEnumType(p_sraSchedule, enumValue);

        default: 
          // Any column not listed above throws, so a newly added ColumnNames member needs a case
          // here before it can be displayed.
          throw new ArgumentOutOfRangeException("ColumnName");
      }
    }

    /// <summary>
    /// Gets the row range by distributed value  by durationtype.
    /// </summary>
    /// <param name="p_DurationType">The duration type</param>
    /// <returns></returns>
    internal static int GetDistributedRangeByDurationType(TaskTimeUnitType p_DurationType) {
      // Maps a time unit to the range value passed for date columns. Year, month, week and day
      // units give 1000, hour units 10, and minute units 1. For example, ElapsedHours returns 10.
      switch (p_DurationType) {
        case TaskTimeUnitType.Years:
        case TaskTimeUnitType.AppxYears:
        case TaskTimeUnitType.ElapsedYears:
        case TaskTimeUnitType.ElapsedAppxYears:
        case TaskTimeUnitType.Eyears:
          return 1000;

        case TaskTimeUnitType.Mons:
        case TaskTimeUnitType.Weeks:
        case TaskTimeUnitType.ElapsedMonths:
        case TaskTimeUnitType.ElapsedWeeks:
          return 1000;

        case TaskTimeUnitType.Ndays:
        case TaskTimeUnitType.Edays:
        case TaskTimeUnitType.ElapsedDays:
        case TaskTimeUnitType.ElapsedNonWorkingDays:
          return 1000;

        case TaskTimeUnitType.Hours:
        case TaskTimeUnitType.Ehours:
        case TaskTimeUnitType.ElapsedHours:
        case TaskTimeUnitType.ElapsedNonWorkingHours:
          return 10;

        case TaskTimeUnitType.Mins:
        case TaskTimeUnitType.Emins:
        case TaskTimeUnitType.ElapsedMinutes:
        case TaskTimeUnitType.ElapsedNonWorkingMinutes:
          return 1;

        default:
          // Units not listed return 0 instead of throwing, unlike the column switch above.
          return 0;
      }
    }

    /// <summary>
    /// Gets the date format.
    /// </summary>
    /// <param name="p_Context">The context.</param>
    /// <param name="p_useLongYear">if set to <c>true</c> [p_use long year].</param>
    /// <param name="p_prefix">The p_prefix.</param>
    /// <param name="p_suffix">The p_suffix.</param>
    /// <returns>The date format</returns>
    internal static string GetDateFormatString(RiskContext p_Context, bool p_useLongYear, string p_prefix, string p_suffix) {
      // This empty string is what the method returns when DateOrder is not "0", "1" or "2".
      string dateFormat = "";
      // The pattern uses single-letter month and day tokens. The year token is two letters, or
      // four when p_useLongYear is set.
      string monthFormat = "m";
      string dayFormat = "d";
      string yearFormat = "yy";
      if (p_useLongYear) {
        yearFormat = "yyyy";
      }

      // DateOrder is compared as a string code, and DateSeparator is placed between the parts. For
      // example, order "1", separator "/", short year and empty prefix and suffix give "d/m/yy".
      switch (p_Context.ExcelLocalization.DateOrder) {
        case "0": // Month Day Year
          // In every case the placeholders read prefix {0}, first part {2}, separator {1}, second
          // part {3}, separator {1}, third part {4}, then suffix {5}. Only the order of the three
          // part arguments differs between the cases.
          dateFormat = string.Format("{0}{2}{1}{3}{1}{4}{5}", p_prefix, p_Context.ExcelLocalization.DateSeparator, monthFormat, dayFormat, yearFormat, p_suffix);
          break;
        case "1": // Day Month Year
          dateFormat = string.Format("{0}{2}{1}{3}{1}{4}{5}", p_prefix, p_Context.ExcelLocalization.DateSeparator, dayFormat, monthFormat, yearFormat, p_suffix);
          break;
        case "2": // Year Month Day
          dateFormat = string.Format("{0}{2}{1}{3}{1}{4}{5}", p_prefix, p_Context.ExcelLocalization.DateSeparator, yearFormat, monthFormat, dayFormat, p_suffix);
          break;
      }

      return dateFormat;
    }

    /// <summary>
    /// Gets the formula optimistic.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_Duration">Task duration.</param>
    /// <returns>The optimistic formula.</returns>
    internal static object GetFormulaOptimistic(TaskTemplateSettings p_TemplateSettings, double p_Duration = double.NaN) {
      // A null settings object throws at once, as in every builder below.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Optimistic: the formula depends on the template type
      switch (p_TemplateSettings.TemplateType) {
        // For percentage and plus/minus templates the stored value is returned unscaled.
        // GetFormulaParam1 shows how such a value is combined with the duration inside a formula
        // string.
        case TaskTemplateType.PercOfOriginalDuration:
        case TaskTemplateType.PercChangeFromOriginalDuration:
        case TaskTemplateType.PlusMinusExplicitTimeEstimation:
          return p_TemplateSettings.OptimisticValue;

        case TaskTemplateType.ExplicitTimeEstimation:
          // Explicit estimates scale the stored factor by the duration: OptimisticValue 0.8 and
          // duration 10 give 8. If the duration is omitted it defaults to NaN, and the product is
          // NaN.
          return p_TemplateSettings.OptimisticValue * p_Duration;

        default:
          // Template types not handled throw IndexOutOfRangeException. This is a different
          // exception type from the ArgumentOutOfRangeException thrown by the distribution
          // switches below, and callers catching errors from these builders see both.
          throw new IndexOutOfRangeException("TemplateType");
      }
    }

    /// <summary>
    /// Gets the formula most likely.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_Duration">Task duration.</param>
    /// <returns>The most likely formula.</returns>
    internal static object GetFormulaMostLikely(TaskTemplateSettings p_TemplateSettings, double p_Duration = double.NaN) {
      // Same branching as GetFormulaOptimistic, applied to MostLikelyValue.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Most Likely: the formula depends on the template type
      switch (p_TemplateSettings.TemplateType) {
        case TaskTemplateType.PercOfOriginalDuration:
        case TaskTemplateType.PercChangeFromOriginalDuration:
        case TaskTemplateType.PlusMinusExplicitTimeEstimation:
          return p_TemplateSettings.MostLikelyValue;

        case TaskTemplateType.ExplicitTimeEstimation:
          // MostLikelyValue 1.0 with duration 12 gives 12, and NaN when no duration is passed.
          return p_TemplateSettings.MostLikelyValue * p_Duration;

        default:
          throw new IndexOutOfRangeException("TemplateType");
      }
    }

    /// <summary>
    /// Gets the formula pessimistic.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_Duration">Task duration.</param>
    /// <returns>The pessimistic formula.</returns>
    internal static object GetFormulaPessimistic(TaskTemplateSettings p_TemplateSettings, double p_Duration = double.NaN) {
      // Same branching as GetFormulaOptimistic, applied to PessimisticValue.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Pessimistic: the formula depends on the template type
      switch (p_TemplateSettings.TemplateType) {
        case TaskTemplateType.PercOfOriginalDuration:
        case TaskTemplateType.PercChangeFromOriginalDuration:
        case TaskTemplateType.PlusMinusExplicitTimeEstimation:
          return p_TemplateSettings.PessimisticValue;

        case TaskTemplateType.ExplicitTimeEstimation:
          // PessimisticValue 1.5 with duration 10 gives 15, and NaN when no duration is passed.
          return p_TemplateSettings.PessimisticValue * p_Duration;

        default:
          throw new IndexOutOfRangeException("TemplateType");
      }
    }

    /// <summary>
    /// Gets the formula param1.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_Duration">The task duration.</param>
    /// <param name="p_Optimistic">The task optimistic.</param>
    /// <returns>The param1 formula.</returns>
    internal static object GetFormulaParam1(TaskTemplateSettings p_TemplateSettings, string p_Duration, string p_Optimistic) {
      // Builds an "=" formula string from text operands inserted verbatim, so they can be cell
      // references or literal numbers. With duration "B2" and optimistic "C2": a percentage
      // template gives "=B2*C2". A percent-change template gives "=B2*(1+C2)", so C2 = -0.1 yields
      // 90% of B2. Explicit gives "=C2", ignoring the duration, and plus/minus gives "=B2+C2".
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Param1: the formula depends on the template type
      switch (p_TemplateSettings.TemplateType) {
        case TaskTemplateType.PercOfOriginalDuration:
          return string.Format("={0}*{1}", p_Duration, p_Optimistic);

        case TaskTemplateType.PercChangeFromOriginalDuration:
          return string.Format("={0}*(1+{1})", p_Duration, p_Optimistic);

        case TaskTemplateType.ExplicitTimeEstimation:
          return string.Format("={0}", p_Optimistic);

        case TaskTemplateType.PlusMinusExplicitTimeEstimation:
          return string.Format("={0}+{1}", p_Duration, p_Optimistic);

        default:
          throw new IndexOutOfRangeException("TemplateType");
      }
    }

    /// <summary>
    /// Gets the formula param2.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_Duration">The task duration.</param>
    /// <param name="p_MostLikely">The task most likely.</param>
    /// <param name="p_IsLognorm">if set to <c>true</c> if the task is lognormal type.</param>
    /// <returns>The param2 formula.</returns>
    internal static object GetFormulaParam2(TaskTemplateSettings p_TemplateSettings, string p_Duration, string p_MostLikely, bool p_IsLognorm = false) {
      // Without p_IsLognorm this produces the same shapes as GetFormulaParam1, using the most
      // likely operand.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Param2: the formula depends on the template type
      if (p_IsLognorm) {
        // For log-norm distributions, the param2 field is calculated by "Most likely value" x "Standard deviation" x "Duration"
        switch (p_TemplateSettings.TemplateType) {
          // StandardDeviation is formatted into the text by string.Format with the current
          // culture. Its decimal mark therefore follows that culture, for example "0,2" rather
          // than "0.2" under a comma-decimal culture.
          case TaskTemplateType.PercOfOriginalDuration:
            return string.Format("={0}*{1}*{2}", p_Duration, p_MostLikely, p_TemplateSettings.StandardDeviation);

          case TaskTemplateType.PercChangeFromOriginalDuration:
            return string.Format("={0}*(1+{1})*{2}", p_Duration, p_MostLikely, p_TemplateSettings.StandardDeviation);

          case TaskTemplateType.ExplicitTimeEstimation:
            // For explicit estimates the duration is left out. Most likely "C2" with standard
            // deviation 0.2 gives "=C2*0.2".
            return string.Format("={0}*{1}", p_MostLikely, p_TemplateSettings.StandardDeviation);

          case TaskTemplateType.PlusMinusExplicitTimeEstimation:
            // The most likely value is added to the duration first, and the sum is then multiplied
            // by the standard deviation.
            return string.Format("=({0}+{1})*{2}", p_Duration, p_MostLikely, p_TemplateSettings.StandardDeviation);

          default:
            throw new IndexOutOfRangeException("TemplateType");
        }
      } else {
        // The non-lognormal branch mirrors GetFormulaParam1 and GetFormulaParam3 exactly.
        switch (p_TemplateSettings.TemplateType) {
          case TaskTemplateType.PercOfOriginalDuration:
            return string.Format("={0}*{1}", p_Duration, p_MostLikely);
          
          case TaskTemplateType.PercChangeFromOriginalDuration:
            return string.Format("={0}*(1+{1})", p_Duration, p_MostLikely);
          
          case TaskTemplateType.ExplicitTimeEstimation:
            return string.Format("={0}", p_MostLikely);
          
          case TaskTemplateType.PlusMinusExplicitTimeEstimation:
            return string.Format("={0}+{1}", p_Duration, p_MostLikely);
          
          default:
            throw new IndexOutOfRangeException("TemplateType");
        }
      }
    }

    /// <summary>
    /// Gets the formula param3.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_Duration">the task duration.</param>
    /// <param name="p_Pessimistic">The task pessimistic.</param>
    /// <returns>The param3 formula.</returns>
    internal static object GetFormulaParam3(TaskTemplateSettings p_TemplateSettings, string p_Duration, string p_Pessimistic) {
      // Same four formula shapes as GetFormulaParam1, filled with the pessimistic operand.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Param3: the formula depends on the template type
      switch (p_TemplateSettings.TemplateType) {
        case TaskTemplateType.PercOfOriginalDuration:
          return string.Format("={0}*{1}", p_Duration, p_Pessimistic);

        case TaskTemplateType.PercChangeFromOriginalDuration:
          return string.Format("={0}*(1+{1})", p_Duration, p_Pessimistic);

        case TaskTemplateType.ExplicitTimeEstimation:
          return string.Format("={0}", p_Pessimistic);

        case TaskTemplateType.PlusMinusExplicitTimeEstimation:
          return string.Format("={0}+{1}", p_Duration, p_Pessimistic);

        default:
          throw new IndexOutOfRangeException("TemplateType");
      }
    }

    /// <summary>
    /// Gets the formula param4.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_DistributionType">Type of the ristribution.</param>
    /// <param name="p_Duration">The task duration.</param>
    /// <returns>The param4 formula.</returns>
    internal static object GetFormulaParam4(TaskTemplateSettings p_TemplateSettings, TaskTemplateDistributionType p_DistributionType, double p_Duration = double.NaN) {
      // Unlike param1 to param3, the result depends only on the distribution type. General beta
      // returns Alpha1, and the alternative-parameter distributions and Trigen return
      // BottomPercentile. Lognorm and Normal return StandardDeviation times the duration, for
      // example 0.1 × 20 = 2, or NaN when the duration is omitted.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Param4: same for all template types
      switch (p_DistributionType) {
        case TaskTemplateDistributionType.BetaGeneral:
          return p_TemplateSettings.Alpha1;

        case TaskTemplateDistributionType.PertAlt:
        case TaskTemplateDistributionType.TriangAlt:
        case TaskTemplateDistributionType.LognormAlt:
        case TaskTemplateDistributionType.UniformAlt:
        case TaskTemplateDistributionType.NormalAlt:
        case TaskTemplateDistributionType.Trigen:
          return p_TemplateSettings.BottomPercentile;

        case TaskTemplateDistributionType.Lognorm:
        case TaskTemplateDistributionType.Normal:
          return p_TemplateSettings.StandardDeviation * p_Duration;

        case TaskTemplateDistributionType.None:
        case TaskTemplateDistributionType.Pert:
        case TaskTemplateDistributionType.Triang:
        case TaskTemplateDistributionType.Uniform:
        case TaskTemplateDistributionType.Manual:
          // Null signals that these distributions take no fourth parameter.
          return null;

        default:
          // Distribution types not listed throw, so each new TaskTemplateDistributionType must be
          // added to both this switch and the param5 switch.
          throw new ArgumentOutOfRangeException("p_DistributionType");
      }
    }

    /// <summary>
    /// Gets the formula param5.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_DistributionType">Type of the ristribution.</param>
    /// <returns>The param5 formula.</returns>
    internal static object GetFormulaParam5(TaskTemplateSettings p_TemplateSettings, TaskTemplateDistributionType p_DistributionType) {
      // General beta returns Alpha2, and the alternative-parameter distributions and Trigen return
      // TopPercentile. Lognorm and Normal, which have a param4 value, get null here along with the
      // plain distributions.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // Param5: same for all template types
      switch (p_DistributionType) {
        case TaskTemplateDistributionType.BetaGeneral:
          return p_TemplateSettings.Alpha2;
        
        case TaskTemplateDistributionType.PertAlt:
        case TaskTemplateDistributionType.TriangAlt:
        case TaskTemplateDistributionType.LognormAlt:
        case TaskTemplateDistributionType.UniformAlt:
        case TaskTemplateDistributionType.NormalAlt:
        case TaskTemplateDistributionType.Trigen:
          return p_TemplateSettings.TopPercentile;

        case TaskTemplateDistributionType.None:
        case TaskTemplateDistributionType.Pert:
        case TaskTemplateDistributionType.Triang:
        case TaskTemplateDistributionType.Lognorm:
        case TaskTemplateDistributionType.Uniform:
        case TaskTemplateDistributionType.Normal:
        case TaskTemplateDistributionType.Manual:
          return null;

        default:
          throw new ArgumentOutOfRangeException("p_DistributionType");
      }
    }

    /// <summary>
    /// Gets the formula truncation min.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_TimeUnitType">Type of the duration time unit.</param>
    /// <returns>The truncation min value.</returns>
    internal static object GetFormulaTruncationMin(TaskTemplateSettings p_TemplateSettings, TaskTimeUnitType p_TimeUnitType) {
      // Null means truncation is off. When it is on, the minimum comes from the truncation entry
      // selected by the task's time unit, so the bound matches the unit the duration is expressed
      // in.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // truncation configuration
      if (p_TemplateSettings.TruncationEnabled) {
        return p_TemplateSettings.getTruncation(p_TimeUnitType).Minimum;
      } else {
        return null;
      }
    }

    /// <summary>
    /// Gets the formula truncation max.
    /// </summary>
    /// <param name="p_TemplateSettings">The template configuration.</param>
    /// <param name="p_TimeUnitType">Type of the duration time unit.</param>
    /// <returns>The truncation max value.</returns>
    internal static object GetFormulaTruncationMax(TaskTemplateSettings p_TemplateSettings, TaskTimeUnitType p_TimeUnitType) {
      // Mirrors GetFormulaTruncationMin, returning the Maximum of the same unit-selected entry, or
      // null when truncation is disabled.
      if (p_TemplateSettings == null) {
        throw new ArgumentNullException("p_TemplateSettings");
      }

      // truncation configuration
      if (p_TemplateSettings.TruncationEnabled) {
        return p_TemplateSettings.getTruncation(p_TimeUnitType).Maximum;
      } else {
        return null;
      }
    }
  }
}
