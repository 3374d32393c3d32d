/*
 * Stores TaskNode items keyed by UniqueID and also exposes them through ITasks, by position or by
 * unique ID.
 */
using System.Collections.ObjectModel;
using System.Linq;
using Aspose.Tasks;

namespace Galvator.Risk.Schedule
{
	public class TaskNodeList : NumericallyKeyedCollection<TaskNode>, ITasks
	{
		public void Dispose()
		{
		}

		public ITask Item(int p_Index)
		{
			return ((Collection<TaskNode>)this)[p_Index];
		}

		ITask ITasks.this[int p_Index] => Item(p_Index);

		public ITask ItemByUniqueID(int p_UniqueID)
		{
			// Returns null when no node has that ID.
			return this.FirstOrDefault(x => x.UniqueID == p_UniqueID);
		}

		protected override int GetKeyForItem(TaskNode item)
		{
			return item.UniqueID;
		}
	}
}
