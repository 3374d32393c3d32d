/*
 * Defines an indexed, enumerable set of tasks with a count.
 */
using System;
using System.Collections;

namespace Galvator.Risk.Schedule8
{
    public interface ITasks : IEnumerable, IDisposable
    {
        ITask Item(int p_Index);
        int Count { get; }
    }
}
