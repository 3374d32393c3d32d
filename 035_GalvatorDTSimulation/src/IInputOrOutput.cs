/*
 * Read-only channel, index, name and context of a simulation input or output, plus a TriBool
 * DateFlag.
 */
namespace Galvator.DT.Simulation
{
    using Galvator.DT.Native;
    using System;

    public interface IInputOrOutput
    {
        ChannelType Channel { get; }
        TriBool DateFlag { get; }
        int Index { get; }
        string Name { get; }
        SimLibContext SimLibContext { get; }
    }
}
