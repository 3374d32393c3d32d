/*
 * Hands out numbered slots from a fixed pool. GetQueue blocks until it claims a free slot, and
 * ReleaseQueue returns that slot, so each GetQueue needs a matching ReleaseQueue.
 */
using System.Threading;

namespace Galvator.Risk.Schedule
{
	internal class QueueController
	{
		/// <summary>
		/// True marks a free slot; the constructor sets every slot free through ResetQueue.
		/// </summary>
		private readonly bool[] m_QueueController;

		private readonly int m_QueueSize;

		public QueueController(int p_QueueSize)
		{
			System.Array.Resize(ref m_QueueController, p_QueueSize);
			m_QueueSize = p_QueueSize;
			ResetQueue();
		}

		public void ResetQueue()
		{
			for (var i = 0; i < m_QueueSize; i++)
				m_QueueController[i] = true;
		}

		public void GetQueue(out int i)
		{
			var foundOne = false;

			do
			{
				lock (m_QueueController)
				{
					for (i = 0; i < m_QueueController.Length; i++)
					{
						if (m_QueueController[i])
						{
							foundOne = true;
							m_QueueController[i] = false;
							break;
						}
					}
				}

				// When no slot is free, it waits one millisecond before scanning again.
				if (!foundOne)
					Thread.Sleep(1);
			}
			while (!foundOne);
		}

		public void ReleaseQueue(int i)
		{
			m_QueueController[i] = true;
		}
	}
}
