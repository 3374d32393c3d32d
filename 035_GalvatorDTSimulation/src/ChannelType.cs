/*
 * Selects the scan or run channel for native calls, marshaled as a 16-bit short.
 */
using System.ComponentModel;

namespace Galvator.DT.Simulation
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public enum ChannelType : short
    {
        Scan = 0,
        Run = 1,
    }
}
