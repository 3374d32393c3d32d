/*
 * Copies predecessor links from summary tasks down to their child tasks in a TaskNodeList. Lag,
 * lag unit and link type come from the original project's matching link. Each copy updates both
 * ends, so the predecessor and successor lists stay in step. Nested summaries are handled by
 * recursion that carries the inherited link down.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Aspose.Tasks;

namespace Galvator.Risk.Schedule
{
	internal static class SetupUtility
	{
		/// <summary>
		/// Both ends are appended to without checking for existing entries, so each call adds one
		/// more link.
		/// </summary>
		internal static void MovePredecessorRelationship(TaskNodeList p_TaskNodeList, int p_TargetSuccUid, int p_OriginalPredUid, int p_LinkLag, TimeUnitType p_LagFormat, TaskLinkType p_LinkType)
		{
			p_TaskNodeList.GetByKey(p_TargetSuccUid).PredecessorUidList.Add(p_OriginalPredUid);
			p_TaskNodeList.GetByKey(p_TargetSuccUid).PredecessorInfoList.Add(new RelationshipInfo { UniqueID = p_OriginalPredUid, Lag = p_LinkLag, LagFormat = p_LagFormat, LinkType = p_LinkType });

			p_TaskNodeList.GetByKey(p_OriginalPredUid).SuccessorUidList.Add(p_TargetSuccUid);
			p_TaskNodeList.GetByKey(p_OriginalPredUid).SuccessorInfoList.Add(new RelationshipInfo { UniqueID = p_TargetSuccUid, Lag = p_LinkLag, LagFormat = p_LagFormat, LinkType = p_LinkType });
		}

		internal static void MoveSummaryPredecessors(Project p_OriginalProject, List<int> p_UniqueIDList, TaskNodeList p_TaskNodeList, int p_PredUid = 0, TaskLink p_TaskLink = null)
		{
			for (var j = 0; j < p_UniqueIDList.Count(); j++)
			{
				var taskNode = p_TaskNodeList.GetByKey(p_UniqueIDList[j]);

				// At top level, nodes that were already processed are skipped. Recursive calls
				// pass a link, so they still push the inherited link to that node's children.
				if (taskNode.PredecessorMoved && p_TaskLink == null)
					continue;

				if (taskNode.IsSummary && !taskNode.PredecessorMoved)
				{
					for (var k = 0; k < taskNode.PredecessorUidList.Count; k++)
					{
						var predUid = taskNode.PredecessorUidList[k];

						foreach (var uid in taskNode.ChildrenUidList)
						{
							// The link is matched on the summary's own predecessor pair. If the
							// project has no such link, the children get nothing for that
							// predecessor.
							var taskLinks = p_OriginalProject.TaskLinks.FirstOrDefault(x => x.SuccTask.Get<Int32>(Tsk.Uid) == taskNode.UniqueID && x.PredTask.Get<Int32>(Tsk.Uid) == predUid);

							if (taskLinks != null)
							{
								MovePredecessorRelationship(p_TaskNodeList, uid, predUid, taskLinks.LinkLag, taskLinks.LagFormat, taskLinks.LinkType);
								if (p_TaskNodeList.GetByKey(uid).IsSummary)
									MoveSummaryPredecessors(p_OriginalProject, new List<int> { uid }, p_TaskNodeList, predUid, taskLinks);
							}
						}
					}
				}

				if (p_TaskLink != null && p_PredUid != 0)
				{
					foreach (var uid in taskNode.ChildrenUidList)
					{
						MovePredecessorRelationship(p_TaskNodeList, uid, p_PredUid, p_TaskLink.LinkLag, p_TaskLink.LagFormat, p_TaskLink.LinkType);
						if (p_TaskNodeList.GetByKey(uid).IsSummary)
							MoveSummaryPredecessors(p_OriginalProject, new List<int> { uid }, p_TaskNodeList, p_PredUid, p_TaskLink);
					}
				}

				// The flag is set after processing, so later passes do not copy the same
				// predecessors again.
				taskNode.PredecessorMoved = true;
			}
		}
	}
}
