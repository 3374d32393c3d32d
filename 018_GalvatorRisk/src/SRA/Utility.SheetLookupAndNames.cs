/*
 * Finds SRA worksheets and column ranges in an Excel workbook through defined names instead of
 * through tab titles or column letters. A sheet counts as an SRA sheet when its "__SRA_Sheet"
 * defined name holds a non-blank string, and that string is the internal name callers search by. A
 * column's name is built in two steps: an enum value is first mapped to a bare name, and then a
 * prefix chosen by the calculation type is added in front, so that one column can have separate
 * general, input and output ranges. These names are resolved or written through the XLWorksheet
 * helper, and SetReferenceName combines the steps to copy a source sheet's column onto a
 * destination sheet under a plain or "Simulated" reference name.
 */
using System;
using Excel = Microsoft.Office.Interop.Excel;
using ObjXL = Galvator.DT.XLUtil.XLWorksheet;

namespace Galvator.Risk.SRA
{
	internal static partial class Utility
	{
		/// <summary>
		/// Walks the workbook's sheets in collection order and returns the first match, so if two
		/// sheets share an identifier, the later one is never found; it returns null when nothing
		/// matches. By default a sheet matches on its "__SRA_Sheet" value; with p_IgnoreIdentifier
		/// it matches on its visible tab name instead. Both comparisons are exact and
		/// case-sensitive.
		/// </summary>
		internal static Excel.Worksheet GetSRASheetByName(this Excel.Workbook p_Workbook, string p_InternalSheetName, bool p_IgnoreIdentifier = false)
		{
			if (p_Workbook == null)
			{
				throw new ArgumentNullException("p_Workbook");
			}
			if (p_InternalSheetName == null)
			{
				throw new ArgumentNullException("p_InternalSheetName");
			}

			foreach (Excel.Worksheet v_Worksheet in p_Workbook.Worksheets)
			{
				if (p_IgnoreIdentifier)
				{
					if (v_Worksheet.Name == p_InternalSheetName)
					{
						return v_Worksheet;
					}
				}
				else
				{
					string v_InternalSheetName = ObjXL.DefinedNameGetStringValue(v_Worksheet, "__SRA_Sheet");
					// A blank identifier is never a match, so asking for "" or "  " finds no sheet
					// in this branch even when some sheet's identifier is also blank.
					if ((string.IsNullOrWhiteSpace(v_InternalSheetName) == false) && (v_InternalSheetName == p_InternalSheetName))
					{
						return v_Worksheet;
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Uses the same test as the identifier branch of GetSRASheetByName, but on one given
		/// sheet. Equals is ordinal and case-sensitive, and it is safe to call because
		/// p_InternalSheetName was checked for null above.
		/// </summary>
		public static bool IsSRASheetByName(Excel.Worksheet p_Worksheet, string p_InternalSheetName)
		{
			if (p_Worksheet == null)
			{
				throw new ArgumentNullException("p_Worksheet");
			}
			if (p_InternalSheetName == null)
			{
				throw new ArgumentNullException("p_InternalSheetName");
			}

			string v_InternalSheetName = ObjXL.DefinedNameGetStringValue(p_Worksheet, "__SRA_Sheet");

			return ((string.IsNullOrWhiteSpace(v_InternalSheetName) == false) && (p_InternalSheetName.Equals(v_InternalSheetName)));
		}

		/// <summary>
		/// Any sheet with a non-blank "__SRA_Sheet" value counts as an SRA sheet. When
		/// p_CheckIfInternalSheet is set, the value must also start with "ro_SRA_". For example, an
		/// identifier "ro_SRA_X" passes both modes, while "X" passes only when the flag is false.
		/// </summary>
		public static bool IsSRASheet(Excel.Worksheet p_Worksheet, bool p_CheckIfInternalSheet = false)
		{
			if (p_Worksheet == null)
			{
				throw new ArgumentNullException("p_Worksheet");
			}

			string v_InternalSheetName = ObjXL.DefinedNameGetStringValue(p_Worksheet, "__SRA_Sheet");
			if (string.IsNullOrWhiteSpace(v_InternalSheetName))
			{
				return false;
			}

			return (!p_CheckIfInternalSheet || v_InternalSheetName.StartsWith("ro_SRA_"));
		}

		/// <summary>
		/// Builds the prefixed name with GetXLName and looks it up among the worksheet's defined
		/// names. With the default calculation type, Duration resolves "__SRA_Col_Duration".
		/// Exceptions that GetXLName throws for unsupported columns or calculation types pass
		/// straight through to the caller.
		/// </summary>
		internal static Excel.Range GetRangeByColumnName(Excel.Worksheet p_WS, Schedule.ColumnNames p_ColName, Schedule.CalculationType p_CalculationType = Schedule.CalculationType.ImportExceptOutput)
		{
			if (p_WS == null)
			{
				throw new ArgumentNullException("p_WS");
			}

			string v_ColumnName = GetXLName(p_ColName, p_CalculationType);
			return ObjXL.DefinedNameGetRange(p_WS, v_ColumnName);
		}

		/// <summary>
		/// Custom task columns have only one variant, so the "__SRA_Col_" prefix is always used and
		/// no calculation type is taken.
		/// </summary>
		internal static Excel.Range GetRangeByColumnName(Excel.Worksheet p_WS, CustomTaskColumnNames p_ColName)
		{
			if (p_WS == null)
			{
				throw new ArgumentNullException("p_WS");
			}

			string v_ColumnName = GetXLName(p_ColName);
			return ObjXL.DefinedNameGetRange(p_WS, v_ColumnName);
		}

		/// <summary>
		/// Defines the reference name on p_WS, which is the bare column name or "Simulated" plus
		/// the bare name, and carries none of the "__SRA_" prefixes. That keeps it apart from the
		/// internal column names that GetRangeByColumnName reads.
		/// </summary>
		internal static void SetReferenceName(Excel.Worksheet p_WS, Excel.Range p_Range, Schedule.ColumnNames p_ColName, bool p_HasSimulatedData)
		{
			if (p_WS == null)
			{
				throw new ArgumentNullException("p_WS");
			}
			if (p_Range == null)
			{
				throw new ArgumentNullException("p_Range");
			}

			string v_ColumnName = GetReferenceName(p_ColName, p_HasSimulatedData);
			ObjXL.DefinedNameSetRange(p_WS, v_ColumnName, p_Range, true, false, true);
		}

		/// <summary>
		/// When p_HasSimulatedData is set, it reads the source's output column and publishes it on
		/// the destination under a Simulated name; otherwise it uses the general column and the
		/// plain name. For example, Duration with simulated data looks up
		/// "__SRA_OutputCol_Duration" on the source and defines "SimulatedDuration" on the
		/// destination. Without simulated data it goes from "__SRA_Col_Duration" to "Duration".
		/// </summary>
		internal static void SetReferenceName(Excel.Worksheet p_SourceWS, Excel.Worksheet p_DestinationWS, Schedule.ColumnNames p_ColName, bool p_HasSimulatedData)
		{
			if (p_SourceWS == null)
			{
				throw new ArgumentNullException("p_SourceWS");
			}
			if (p_DestinationWS == null)
			{
				throw new ArgumentNullException("p_DestinationWS");
			}

			Excel.Range v_Range = GetRangeByColumnName(p_SourceWS, p_ColName, ((p_HasSimulatedData) ? Schedule.CalculationType.Output : Schedule.CalculationType.ImportExceptOutput));
			// If the source sheet has no range for this column, the method returns without doing
			// anything: no name is created, and no error is raised.
			if (v_Range != null)
			{
				// Binds the name to a single cell rather than to the whole column. That cell lies
				// in the source column (v_Range belongs to the source sheet), at the row number
				// equal to the destination sheet's total row count, which is the last row of the
				// grid.
				SetReferenceName(p_DestinationWS, v_Range.EntireColumn.Rows[p_DestinationWS.Rows.Count], p_ColName, p_HasSimulatedData);
			}
		}

		/// <summary>
		/// Builds the name that SetReferenceName writes. For example, Cost gives "Cost", or
		/// "SimulatedCost" when p_HasSimulatedData is true. Columns that GetXLNameWithoutPrefix
		/// rejects throw here as well.
		/// </summary>
		internal static string GetReferenceName(Schedule.ColumnNames p_ColName, bool p_HasSimulatedData = false)
		{
			string v_ColName = GetXLNameWithoutPrefix(p_ColName);
			if (p_HasSimulatedData)
			{
				v_ColName = "Simulated" + v_ColName;
			}

			return v_ColName;
		}

		/// <summary>
		/// Maps each calculation type to one of three prefixes, "__SRA_Col_", "__SRA_InputCol_" or
		/// "__SRA_OutputCol_", placed before the bare name. For example, Duration with XLFormula
		/// gives "__SRA_InputCol_Duration", and Duration with Statistics gives
		/// "__SRA_OutputCol_Duration".
		/// </summary>
		internal static string GetXLName(Schedule.ColumnNames p_ColName, Schedule.CalculationType p_CalculationType = Schedule.CalculationType.ImportExceptOutput)
		{
			// The bare name is worked out before the switch, so a column with no name throws from
			// here even when the calculation type is valid.
			string v_ColName = GetXLNameWithoutPrefix(p_ColName);

			switch (p_CalculationType)
			{
				case Schedule.CalculationType.ImportExceptOutput:
				// Imported columns (the template's input columns, the original file's columns) carry the general name;
				// the internal model sheet's formula columns the input one, beside its input and output columns.
				case Schedule.CalculationType.Input:
				case Schedule.CalculationType.OriginalFile:
				// The template's own values (its ID column, the deterministic values) carry the general name too.
				case Schedule.CalculationType.Values:
				case Schedule.CalculationType.Deterministic:
					{
						return "__SRA_Col_" + v_ColName;
					}
				// Formula columns are the only case that reads the input-prefixed range.
				case Schedule.CalculationType.XLFormula:
					{
						return "__SRA_InputCol_" + v_ColName;
					}
				case Schedule.CalculationType.Output:
				// Statistics are taken over the simulated output columns.
				case Schedule.CalculationType.Statistics:
					{
						return "__SRA_OutputCol_" + v_ColName;
					}
				// Any calculation type not listed above throws, even for a column that does have a
				// bare name.
				default:
					throw new ArgumentOutOfRangeException("p_ColName " + p_ColName.ToString());
			}
		}

		/// <summary>
		/// Custom task columns always get the general prefix. For example, Param1 becomes
		/// "__SRA_Col_Param1".
		/// </summary>
		internal static string GetXLName(CustomTaskColumnNames p_ColName)
		{
			return "__SRA_Col_" + GetXLNameWithoutPrefix(p_ColName);
		}

		/// <summary>
		/// Turns a schedule column into the bare part of its defined name. Most members map to a
		/// literal string that matches their own name, so renaming one of those members would not
		/// change the names stored in workbooks. The group near the end instead uses ToString,
		/// where a rename would change the name. These bare names are shared by GetXLName and
		/// GetReferenceName, so any change here affects both lookups and written reference names.
		/// </summary>
		internal static string GetXLNameWithoutPrefix(Schedule.ColumnNames p_ColName)
		{
			switch (p_ColName)
			{
				case Schedule.ColumnNames.ID:
					return "ID";
				case Schedule.ColumnNames.Index:
					return "Index";
				case Schedule.ColumnNames.UniqueID:
					return "UniqueID";
				case Schedule.ColumnNames.OutlineLevel:
					return "OutlineLevel";
				case Schedule.ColumnNames.Mode:
					return "Mode";
				case Schedule.ColumnNames.Name:
					return "Name";
				case Schedule.ColumnNames.Duration:
					return "Duration";
				case Schedule.ColumnNames.DurationOriginal:
					return "DurationOriginal";
				case Schedule.ColumnNames.StartDate:
					return "StartDate";
				case Schedule.ColumnNames.StartDateOriginal:
					return "StartDateOriginal";
				case Schedule.ColumnNames.FinishDate:
					return "FinishDate";
				case Schedule.ColumnNames.FinishDateOriginal:
					return "FinishDateOriginal";
				case Schedule.ColumnNames.Predecessors:
					return "Predecessors";
				case Schedule.ColumnNames.ResourceNames:
					return "ResourceNames";
				case Schedule.ColumnNames.Cost:
					return "Cost";
				case Schedule.ColumnNames.CriticalPath:
					return "CriticalPath";
				case Schedule.ColumnNames.Delay:
					return "Delay";
				case Schedule.ColumnNames.AdditionalCost:
					return "AdditionalCost";
				case Schedule.ColumnNames.EarlyFinish:
					return "EarlyFinish";
				case Schedule.ColumnNames.LateFinish:
					return "LateFinish";
				case Schedule.ColumnNames.EarlyStart:
					return "EarlyStart";
				case Schedule.ColumnNames.LateStart:
					return "LateStart";
				case Schedule.ColumnNames.ActualDuration:
					return "ActualDuration";
				case Schedule.ColumnNames.PercentComplete:
					return "PercentComplete";
				case Schedule.ColumnNames.IsActive:
					return "IsActive";
				case Schedule.ColumnNames.ActualCost:
					return "ActualCost";
				case Schedule.ColumnNames.FixedCost:
					return "FixedCost";
				case Schedule.ColumnNames.ActualFinish:
					return "ActualFinish";
				case Schedule.ColumnNames.ActualStart:
					return "ActualStart";
				case Schedule.ColumnNames.ActualWork:
					return "ActualWork";
				case Schedule.ColumnNames.Work:
					return "Work";
				case Schedule.ColumnNames.ConstraintDate:
					return "ConstraintDate";
				case Schedule.ColumnNames.ConstraintType:
					return "ConstraintType";
				case Schedule.ColumnNames.Created:
					return "Created";
				case Schedule.ColumnNames.CV:
					return "CV";
				case Schedule.ColumnNames.IsExternal:
					return "IsExternal";
				case Schedule.ColumnNames.IgnoreResourceCalendar:
					return "IgnoreResourceCalendar";
				case Schedule.ColumnNames.LevelAssignments:
					return "LevelAssignments";
				case Schedule.ColumnNames.LevelingCanSplit:
					return "LevelingCanSplit";
				case Schedule.ColumnNames.IsMilestone:
					return "IsMilestone";
				case Schedule.ColumnNames.OutlineNumber:
					return "OutlineNumber";
				case Schedule.ColumnNames.IsOverallocated:
					return "IsOverallocated";
				case Schedule.ColumnNames.PercentWorkComplete:
					return "PercentWorkComplete";
				case Schedule.ColumnNames.PhysicalPercentComplete:
					return "PhysicalPercentComplete";
				case Schedule.ColumnNames.CriticalIndex:
					return "CriticalIndex";
				case Schedule.ColumnNames.Priority:
					return "Priority";
				case Schedule.ColumnNames.IsRecurring:
					return "IsRecurring";
				case Schedule.ColumnNames.RemainingCost:
					return "RemainingCost";
				case Schedule.ColumnNames.PredecessorUids:
					return "PredecessorUids";
				case Schedule.ColumnNames.SuccessorUids:
					return "SuccessorUids";
				case Schedule.ColumnNames.Successors:
					return "Successors";
				case Schedule.ColumnNames.Type:
					return "Type";
				case Schedule.ColumnNames.Guid:
					return "Guid";
				case Schedule.ColumnNames.Calendar:
					return "Calendar";
				case Schedule.ColumnNames.IsSummary:
					return "IsSummary";
				case Schedule.ColumnNames.IsSubprojectReadOnly:
					return "IsSubprojectReadOnly";
				case Schedule.ColumnNames.IsRollup:
					return "IsRollup";
				case Schedule.ColumnNames.EarnedValueMethod:
					return "EarnedValueMethod";
				case Schedule.ColumnNames.FixedCostAccrual:
					return "FixedCostAccrual";
				case Schedule.ColumnNames.FreeSlack:
					return "FreeSlack";
				case Schedule.ColumnNames.TotalSlack:
					return "TotalSlack";
				case Schedule.ColumnNames.RegularWork:
					return "RegularWork";
				case Schedule.ColumnNames.RemainingDuration:
					return "RemainingDuration";
				case Schedule.ColumnNames.RemainingWork:
					return "RemainingWork";
				case Schedule.ColumnNames.Resume:
					return "Resume";
				case Schedule.ColumnNames.SummaryName:
					return "SummaryName";
				case Schedule.ColumnNames.ActivityId:
					return "ActivityId";
				case Schedule.ColumnNames.ProjectId:
					return "ProjectId";
				case Schedule.ColumnNames.Custom:
					return "Custom";
				case Schedule.ColumnNames.Cost1:
					return "Cost1";
				case Schedule.ColumnNames.Cost2:
					return "Cost2";
				case Schedule.ColumnNames.Cost3:
					return "Cost3";
				case Schedule.ColumnNames.Cost4:
					return "Cost4";
				case Schedule.ColumnNames.Cost5:
					return "Cost5";
				case Schedule.ColumnNames.Cost6:
					return "Cost6";
				case Schedule.ColumnNames.Cost7:
					return "Cost7";
				case Schedule.ColumnNames.Cost8:
					return "Cost8";
				case Schedule.ColumnNames.Cost9:
					return "Cost9";
				case Schedule.ColumnNames.Cost10:
					return "Cost10";
				case Schedule.ColumnNames.Start1:
					return "Start1";
				case Schedule.ColumnNames.Start2:
					return "Start2";
				case Schedule.ColumnNames.Start3:
					return "Start3";
				case Schedule.ColumnNames.Start4:
					return "Start4";
				case Schedule.ColumnNames.Start5:
					return "Start5";
				case Schedule.ColumnNames.Start6:
					return "Start6";
				case Schedule.ColumnNames.Start7:
					return "Start7";
				case Schedule.ColumnNames.Start8:
					return "Start8";
				case Schedule.ColumnNames.Start9:
					return "Start9";
				case Schedule.ColumnNames.Start10:
					return "Start10";
				case Schedule.ColumnNames.Date1:
					return "Date1";
				case Schedule.ColumnNames.Date2:
					return "Date2";
				case Schedule.ColumnNames.Date3:
					return "Date3";
				case Schedule.ColumnNames.Date4:
					return "Date4";
				case Schedule.ColumnNames.Date5:
					return "Date5";
				case Schedule.ColumnNames.Date6:
					return "Date6";
				case Schedule.ColumnNames.Date7:
					return "Date7";
				case Schedule.ColumnNames.Date8:
					return "Date8";
				case Schedule.ColumnNames.Date9:
					return "Date9";
				case Schedule.ColumnNames.Date10:
					return "Date10";
				case Schedule.ColumnNames.Duration1:
					return "Duration1";
				case Schedule.ColumnNames.Duration2:
					return "Duration2";
				case Schedule.ColumnNames.Duration3:
					return "Duration3";
				case Schedule.ColumnNames.Duration4:
					return "Duration4";
				case Schedule.ColumnNames.Duration5:
					return "Duration5";
				case Schedule.ColumnNames.Duration6:
					return "Duration6";
				case Schedule.ColumnNames.Duration7:
					return "Duration7";
				case Schedule.ColumnNames.Duration8:
					return "Duration8";
				case Schedule.ColumnNames.Duration9:
					return "Duration9";
				case Schedule.ColumnNames.Duration10:
					return "Duration10";
				case Schedule.ColumnNames.Finish1:
					return "Finish1";
				case Schedule.ColumnNames.Finish2:
					return "Finish2";
				case Schedule.ColumnNames.Finish3:
					return "Finish3";
				case Schedule.ColumnNames.Finish4:
					return "Finish4";
				case Schedule.ColumnNames.Finish5:
					return "Finish5";
				case Schedule.ColumnNames.Finish6:
					return "Finish6";
				case Schedule.ColumnNames.Finish7:
					return "Finish7";
				case Schedule.ColumnNames.Finish8:
					return "Finish8";
				case Schedule.ColumnNames.Finish9:
					return "Finish9";
				case Schedule.ColumnNames.Finish10:
					return "Finish10";
				case Schedule.ColumnNames.Number1:
					return "Number1";
				case Schedule.ColumnNames.Number2:
					return "Number2";
				case Schedule.ColumnNames.Number3:
					return "Number3";
				case Schedule.ColumnNames.Number4:
					return "Number4";
				case Schedule.ColumnNames.Number5:
					return "Number5";
				case Schedule.ColumnNames.Number6:
					return "Number6";
				case Schedule.ColumnNames.Number7:
					return "Number7";
				case Schedule.ColumnNames.Number8:
					return "Number8";
				case Schedule.ColumnNames.Number9:
					return "Number9";
				case Schedule.ColumnNames.Number10:
					return "Number10";
				case Schedule.ColumnNames.Number11:
					return "Number11";
				case Schedule.ColumnNames.Number12:
					return "Number12";
				case Schedule.ColumnNames.Number13:
					return "Number13";
				case Schedule.ColumnNames.Number14:
					return "Number14";
				case Schedule.ColumnNames.Number15:
					return "Number15";
				case Schedule.ColumnNames.Number16:
					return "Number16";
				case Schedule.ColumnNames.Number17:
					return "Number17";
				case Schedule.ColumnNames.Number18:
					return "Number18";
				case Schedule.ColumnNames.Number19:
					return "Number19";
				case Schedule.ColumnNames.Number20:
					return "Number20";
				case Schedule.ColumnNames.Flag1:
					return "Flag1";
				case Schedule.ColumnNames.Flag2:
					return "Flag2";
				case Schedule.ColumnNames.Flag3:
					return "Flag3";
				case Schedule.ColumnNames.Flag4:
					return "Flag4";
				case Schedule.ColumnNames.Flag5:
					return "Flag5";
				case Schedule.ColumnNames.Flag6:
					return "Flag6";
				case Schedule.ColumnNames.Flag7:
					return "Flag7";
				case Schedule.ColumnNames.Flag8:
					return "Flag8";
				case Schedule.ColumnNames.Flag9:
					return "Flag9";
				case Schedule.ColumnNames.Flag10:
					return "Flag10";
				case Schedule.ColumnNames.Flag11:
					return "Flag11";
				case Schedule.ColumnNames.Flag12:
					return "Flag12";
				case Schedule.ColumnNames.Flag13:
					return "Flag13";
				case Schedule.ColumnNames.Flag14:
					return "Flag14";
				case Schedule.ColumnNames.Flag15:
					return "Flag15";
				case Schedule.ColumnNames.Flag16:
					return "Flag16";
				case Schedule.ColumnNames.Flag17:
					return "Flag17";
				case Schedule.ColumnNames.Flag18:
					return "Flag18";
				case Schedule.ColumnNames.Flag19:
					return "Flag19";
				case Schedule.ColumnNames.Flag20:
					return "Flag20";
				case Schedule.ColumnNames.Text1:
					return "Text1";
				case Schedule.ColumnNames.Text2:
					return "Text2";
				case Schedule.ColumnNames.Text3:
					return "Text3";
				case Schedule.ColumnNames.Text4:
					return "Text4";
				case Schedule.ColumnNames.Text5:
					return "Text5";
				case Schedule.ColumnNames.Text6:
					return "Text6";
				case Schedule.ColumnNames.Text7:
					return "Text7";
				case Schedule.ColumnNames.Text8:
					return "Text8";
				case Schedule.ColumnNames.Text9:
					return "Text9";
				case Schedule.ColumnNames.Text10:
					return "Text10";
				case Schedule.ColumnNames.Text11:
					return "Text11";
				case Schedule.ColumnNames.Text12:
					return "Text12";
				case Schedule.ColumnNames.Text13:
					return "Text13";
				case Schedule.ColumnNames.Text14:
					return "Text14";
				case Schedule.ColumnNames.Text15:
					return "Text15";
				case Schedule.ColumnNames.Text16:
					return "Text16";
				case Schedule.ColumnNames.Text17:
					return "Text17";
				case Schedule.ColumnNames.Text18:
					return "Text18";
				case Schedule.ColumnNames.Text19:
					return "Text19";
				case Schedule.ColumnNames.Text20:
					return "Text20";
				case Schedule.ColumnNames.Text21:
					return "Text21";
				case Schedule.ColumnNames.Text22:
					return "Text22";
				case Schedule.ColumnNames.Text23:
					return "Text23";
				case Schedule.ColumnNames.Text24:
					return "Text24";
				case Schedule.ColumnNames.Text25:
					return "Text25";
				case Schedule.ColumnNames.Text26:
					return "Text26";
				case Schedule.ColumnNames.Text27:
					return "Text27";
				case Schedule.ColumnNames.Text28:
					return "Text28";
				case Schedule.ColumnNames.Text29:
					return "Text29";
				case Schedule.ColumnNames.Text30:
					return "Text30";
				// These members have no workbook name. Asking for one throws
				// NotImplementedException, which reaches callers of GetXLName, GetReferenceName
				// and GetRangeByColumnName.
				case Schedule.ColumnNames.StartColumns:
				case Schedule.ColumnNames.Column41:
				case Schedule.ColumnNames.Column42:
				case Schedule.ColumnNames.Column43:
				case Schedule.ColumnNames.Column44:
				case Schedule.ColumnNames.Column45:
				case Schedule.ColumnNames.Column46:
				case Schedule.ColumnNames.Column47:
				case Schedule.ColumnNames.Column48:
				case Schedule.ColumnNames.Column49:
				case Schedule.ColumnNames.Column50:
				case Schedule.ColumnNames.Column51:
				case Schedule.ColumnNames.Column52:
				case Schedule.ColumnNames.Column53:
					throw new NotImplementedException("p_ColName " + p_ColName.ToString());
				// Columns of the model sheet that keep their member name.
				case Schedule.ColumnNames.TaskDelay:
				case Schedule.ColumnNames.TaskAdditionalCost:
				case Schedule.ColumnNames.TaskBaselineStart:
				case Schedule.ColumnNames.TaskBaselineFinish:
				case Schedule.ColumnNames.ResumeDate:
				case Schedule.ColumnNames.DeadlineDate:
				case Schedule.ColumnNames.TaskName:
				case Schedule.ColumnNames.TaskType:
				case Schedule.ColumnNames.WBSElement:
				case Schedule.ColumnNames.OBSElement:
				case Schedule.ColumnNames.Resource:
				case Schedule.ColumnNames.Resource2:
				case Schedule.ColumnNames.Resource3:
				case Schedule.ColumnNames.Title:
				case Schedule.ColumnNames.CreatedBy:
				case Schedule.ColumnNames.Description:
				case Schedule.ColumnNames.TaskUniqueID:
				case Schedule.ColumnNames.TaskID:
				case Schedule.ColumnNames.TaskMode:
				case Schedule.ColumnNames.TaskCalendar:
				case Schedule.ColumnNames.TaskAddedCost:
				case Schedule.ColumnNames.TaskBaselineDuration:
				case Schedule.ColumnNames.TaskCriticality:
				case Schedule.ColumnNames.TaskCriticalityWeighted:
				case Schedule.ColumnNames.Statistic:
				case Schedule.ColumnNames.TargetDate:
					// Here the name is the enum member's own identifier. For example, TaskDelay
					// gives "TaskDelay", so renaming any of these members changes which defined
					// name is read or written.
					return p_ColName.ToString();
				// Members not listed in any case throw ArgumentOutOfRangeException, so adding a
				// ColumnNames member also needs a case here before it can be used to name a range.
				default:
					throw new ArgumentOutOfRangeException("p_ColName " + p_ColName.ToString());
			}
		}

		/// <summary>
		/// Maps the per-task distribution columns to their bare names. Unlisted members throw
		/// ArgumentOutOfRangeException, just as they do for schedule columns.
		/// </summary>
		internal static string GetXLNameWithoutPrefix(CustomTaskColumnNames p_ColName)
		{
			switch (p_ColName)
			{
				case CustomTaskColumnNames.Optimistic:
					return "Optimistic";
				case CustomTaskColumnNames.MostLikely:
					return "MostLikely";
				case CustomTaskColumnNames.Pessimistic:
					return "Pessimistic";
				case CustomTaskColumnNames.Distribution:
					return "Distribution";
				case CustomTaskColumnNames.Param1:
					return "Param1";
				case CustomTaskColumnNames.Param2:
					return "Param2";
				case CustomTaskColumnNames.Param3:
					return "Param3";
				case CustomTaskColumnNames.Param4:
					return "Param4";
				case CustomTaskColumnNames.Param5:
					return "Param5";
				case CustomTaskColumnNames.TruncationMin:
					return "TruncationMin";
				case CustomTaskColumnNames.TruncationMax:
					return "TruncationMax";
				default:
					throw new ArgumentOutOfRangeException("p_ColName " + p_ColName.ToString());
			}
		}

		/// <summary>
		/// Dispatches on the column's runtime type: a CustomTaskColumn is named by its
		/// CustomTaskColumnName, and any other TaskColumn by its ColumnName. A null argument is not
		/// checked here and fails when ColumnName is accessed.
		/// </summary>
		internal static string GetXLNameWithoutPrefix(TaskColumn p_TaskCol)
		{
			CustomTaskColumn v_TaskCol = p_TaskCol as CustomTaskColumn;
			if (v_TaskCol != null)
			{
				return GetXLNameWithoutPrefix(v_TaskCol.CustomTaskColumnName);
			}

			return GetXLNameWithoutPrefix(p_TaskCol.ColumnName);
		}
	}
}
