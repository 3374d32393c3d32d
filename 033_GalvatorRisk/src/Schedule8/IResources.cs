/*
 * Defines an indexed, enumerable set of resources with a count.
 */
using System;
using System.Collections;

namespace Galvator.Risk.Schedule8
{
    public interface IResources : IEnumerable, IDisposable
    {
        IResource Item(int p_Index);
        int Count { get; }
    }
}
