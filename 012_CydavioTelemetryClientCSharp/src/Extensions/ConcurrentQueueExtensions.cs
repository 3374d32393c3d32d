/*
 * Removes up to maxItems items from a concurrent queue and returns them as a list in dequeue
 * order, stopping early when the queue empties.
 */
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Cydavio.Telemetry.Client.CSharp.Extensions
{
  internal static class ConcurrentQueueExtensions
  {
    public static List<TItem> Dequeue<TItem>(this ConcurrentQueue<TItem> @this, int maxItems)
    {
      var result = new List<TItem>();
      // A maxItems of zero or less returns an empty list.
      for (int i = 0; i < maxItems; i++)
        if (!@this.TryDequeue(out var item))
          break;
        else
          result.Add(item);
      return result;
    }
  }
}
