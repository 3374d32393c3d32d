/*
 * Compares this schedule with a reimported one and returns change-log records describing how they
 * differ. Project-level settings are checked first and yield at most one Update record keyed by
 * placeholder index and ID. Tasks are then matched by UniqueID: an old task with no match yields a
 * Delete record, while a matched task can yield a Reindex record followed by an Update record
 * listing its changed columns. A final pass over the new tasks yields an Add record for each
 * UniqueID absent from the old schedule, so additions always come after all records for old tasks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA {

    /// <summary>
    /// Instance of the schedule for adding the tasks definition to the model
    /// </summary>
    internal partial class SRASchedule
    {

		/// <summary>
		///	This function initialize change log details when schedule schedule
		/// get reimported with new settings
		/// </summary>
		/// <param name="p_SRAScheduleNew"></param>
		/// <returns>List of reimport change log</returns>
		internal List<ReimportChangeLog> GetChangeLogDetails(SRASchedule p_SRAScheduleNew)
		{
			List<ReimportChangeLog> l_ReimportChangeLog = new List<ReimportChangeLog>();
			// The variable is reused, but each record gets a fresh instance before it is filled,
			// so records already added to the list are never altered afterwards.
			ReimportChangeLog l_ChangeLog = null;

			#region 1 Update Project Properties
			l_ChangeLog = new ReimportChangeLog();
			l_ChangeLog.Source = ReimportSource.None;
			l_ChangeLog.Action = ReimportAction.Update;
			// Project settings belong to no task, so both sides use the same placeholder index and
			// unique ID to mark the record as project-wide.
			l_ChangeLog.IndexNew = (int)PlaceHolders.ProjectPropertiesIndex;
			l_ChangeLog.IndexOld = (int)PlaceHolders.ProjectPropertiesIndex;
			l_ChangeLog.UniqueIDNew = (int)PlaceHolders.ProjectPropertiesUniqueID;
			l_ChangeLog.UniqueIDOld = (int)PlaceHolders.ProjectPropertiesUniqueID;
			l_ChangeLog.UpdatedColumns = new List<ColumnNames>();

			if (!this.Schedule.ShowProjectSummaryTask.Equals(p_SRAScheduleNew.Schedule.ShowProjectSummaryTask))
			{
				l_ChangeLog.UpdatedColumns.Add(ColumnNames.ShowProjectSummaryTask);
			}

			// Equals is called on the old symbol only when it is non-null; a null old symbol adds
			// no CurrencySymbol entry, whatever the new value is.
			if (this.Schedule.CurrencySymbol != null &&
				!this.Schedule.CurrencySymbol.Equals(p_SRAScheduleNew.Schedule.CurrencySymbol))
			{
				l_ChangeLog.UpdatedColumns.Add(ColumnNames.CurrencySymbol);
			}

			if (!this.Schedule.DurationFormat.Equals(p_SRAScheduleNew.Schedule.DurationFormat))
			{
				l_ChangeLog.UpdatedColumns.Add(ColumnNames.DurationFormat);
			}

			//Add details to change log only if any property updated
			if (l_ChangeLog.UpdatedColumns.Count > 0)
			{
				l_ReimportChangeLog.Add(l_ChangeLog);
			}
			#endregion

			#region 2 Update Tasks Details
			foreach (ITask oldTask in this.Schedule.Tasks)
			{
				// SingleOrDefault throws if the new schedule holds two tasks with this UniqueID,
				// so UniqueIDs must be unique within the new schedule.
				var newTask = p_SRAScheduleNew.Schedule.Tasks.Cast<ITask>().SingleOrDefault(x => x.UniqueID == oldTask.UniqueID);

				if (newTask == null)
				{
					l_ChangeLog = new ReimportChangeLog();
					l_ChangeLog.Action = ReimportAction.Delete;
					l_ChangeLog.Source = ReimportSource.None;
					// No new task exists, so the new-side index and ID are set to the placeholder.
					l_ChangeLog.IndexNew = (int)PlaceHolders.NoIndexUniqueID;
					l_ChangeLog.IndexOld = oldTask.Index;
					l_ChangeLog.UniqueIDNew = (int)PlaceHolders.NoIndexUniqueID;
					l_ChangeLog.UniqueIDOld = oldTask.UniqueID;
					l_ChangeLog.UpdatedColumns = new List<ColumnNames>
					{
						ColumnNames.Default
					};
					l_ReimportChangeLog.Add(l_ChangeLog);
				}
				else if (newTask != null)
				{
					//Check if Index has changed and insert a new record 
					//with updated index in to change log.
					if (!newTask.Index.Equals(oldTask.Index))
					{
						l_ChangeLog = new ReimportChangeLog();
						l_ChangeLog.Action = ReimportAction.Reindex;
						l_ChangeLog.Source = ReimportSource.None;
						l_ChangeLog.IndexNew = newTask.Index;
						l_ChangeLog.IndexOld = oldTask.Index;
						l_ChangeLog.UniqueIDNew = newTask.UniqueID;
						l_ChangeLog.UniqueIDOld = oldTask.UniqueID;
						l_ChangeLog.UpdatedColumns = new List<ColumnNames>()
						{
							ColumnNames.IndexInternalTask //Index
						};
						l_ReimportChangeLog.Add(l_ChangeLog);
					}

					#region 2.2 Check if the properties are updated along with the index. In that case, update the same record with updated index.
					// This record holds both the old and new index, so column changes can be
					// applied to a task that was also reindexed in the record above.
					l_ChangeLog = new ReimportChangeLog();
					l_ChangeLog.Action = ReimportAction.Update;
					l_ChangeLog.Source = ReimportSource.None;
					l_ChangeLog.IndexNew = newTask.Index;
					l_ChangeLog.IndexOld = oldTask.Index;
					l_ChangeLog.UniqueIDNew = newTask.UniqueID;
					l_ChangeLog.UniqueIDOld = oldTask.UniqueID;
					l_ChangeLog.UpdatedColumns = new List<ColumnNames>();

					//ColumnNames.IndexInternalTask can be ignored here, since if 
					//there are any other updated columns along with the index then
					//same task record can be used with updated index.

					if (!newTask.Name.Equals(oldTask.Name))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Name);
					}

					// Duration value, unit and the estimated flag all map to the single Duration
					// column, which is added once even if all three changed.
					if (!newTask.DurationOriginal.Equals(oldTask.DurationOriginal)
						|| !newTask.DurationUnit.Equals(oldTask.DurationUnit)
						|| !newTask.IsEstimated.Equals(oldTask.IsEstimated))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Duration);
					}

					if (!newTask.StartDateOriginal.Equals(oldTask.StartDateOriginal))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.StartDate);
					}

					if (!newTask.FinishDateOriginal.Equals(oldTask.FinishDateOriginal))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.FinishDate);
					}

					if (!newTask.Cost.Equals(oldTask.Cost))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Cost);
					}

					if (!newTask.IsCriticalOriginal.Equals(oldTask.IsCriticalOriginal))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.IsCriticalOriginal);
					}

					if (!newTask.PercentComplete.Equals(oldTask.PercentComplete))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.PercentComplete);
					}

					if (!newTask.DurationActual.Equals(oldTask.DurationActual))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.DurationActual);
					}

					if (!newTask.PredecessorDisplay.Equals(oldTask.PredecessorDisplay))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Predecessors);
					}

					if (!newTask.Work.Equals(oldTask.Work))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Work);
					}

					if (!newTask.FixedCost.Equals(oldTask.FixedCost))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.FixedCost);
					}

					if (!newTask.ActualStartDate.Equals(oldTask.ActualStartDate))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.ActualStartDate);
					}

					if (!newTask.IsSummary.Equals(oldTask.IsSummary))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.IsSummary);
					}

					if (!newTask.IsMilestone.Equals(oldTask.IsMilestone))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.IsMilestone);
					}

					if (!newTask.ConstraintType.Equals(oldTask.ConstraintType))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.ConstraintType);
					}

					if (!newTask.ConstraintDate.Equals(oldTask.ConstraintDate))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.ConstraintDate);
					}

					if (!newTask.SuccessorDisplay.Equals(oldTask.SuccessorDisplay))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Successors);
					}

					if (!newTask.Calendar.Equals(oldTask.Calendar))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.Calendar);
					}

					if (!newTask.OutlineLevel.Equals(oldTask.OutlineLevel))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.OutlineLevel);
					}

					if (!newTask.OutlineNumber.Equals(oldTask.OutlineNumber))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.OutlineNumber);
					}

					if (!newTask.TaskType.Equals(oldTask.TaskType))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.TaskType);
					}

					if (!newTask.IsActive.Equals(oldTask.IsActive))
					{
						l_ChangeLog.UpdatedColumns.Add(ColumnNames.IsActive);
					}

					// Only visible non-main columns are passed on, each with the current record,
					// before the count check below decides whether the record is kept.
					foreach (TaskColumn l_Column in Settings.TaskTableSettings.Columns)
					{
						//Include only Selected and Extra Columns
						if (l_Column.Visible && !l_Column.IsMainColumn)
						{
							this.GetChangeLogDetailsForExtraColumns(newTask, oldTask, l_Column.ColumnName, l_ChangeLog);
						}
					}

					// An unchanged task yields no Update record, and a task that only moved yields
					// just the Reindex record.
					if (l_ChangeLog.UpdatedColumns.Count > 0)
					{
						l_ReimportChangeLog.Add(l_ChangeLog);
					}
					#endregion
				}
			}

			// The second pass finds additions; its SingleOrDefault likewise throws if the old
			// schedule holds duplicate UniqueIDs.
			foreach (ITask newTask in p_SRAScheduleNew.Schedule.Tasks)
			{
				// Check if any new task is added
				if (this.Schedule.Tasks.Cast<ITask>().SingleOrDefault(x => x.UniqueID == newTask.UniqueID) == null)
				{
					l_ChangeLog = new ReimportChangeLog();
					l_ChangeLog.Action = ReimportAction.Add;
					l_ChangeLog.Source = ReimportSource.None;
					l_ChangeLog.IndexNew = newTask.Index;
					// No old task exists, so the old-side index and ID take the placeholder,
					// mirroring the Delete record.
					l_ChangeLog.IndexOld = (int)PlaceHolders.NoIndexUniqueID;
					l_ChangeLog.UniqueIDNew = newTask.UniqueID;
					l_ChangeLog.UniqueIDOld = (int)PlaceHolders.NoIndexUniqueID;
					l_ChangeLog.UpdatedColumns = new List<ColumnNames>
					{
						ColumnNames.Default
					};
					l_ReimportChangeLog.Add(l_ChangeLog);
				}
			}
			#endregion

			// The list is empty when neither project settings nor any task differ.
			return l_ReimportChangeLog;
		}
	}
}
