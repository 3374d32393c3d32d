/*
 * Read-only channel, index, name and context that identify one item.
 */
namespace Galvator.DT.Simulation
{
    using System;

    public interface IIndexedNamedChannelData
    {
        ChannelType Channel { get; }
        int Index { get; }
        string Name { get; }
        SimLibContext SimLibContext { get; }
    }
}
