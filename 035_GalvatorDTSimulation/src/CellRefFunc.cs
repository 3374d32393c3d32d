/*
 * Abstract base for cell reference functions, storing context and channel through InputOrOutput.
 */
namespace Galvator.DT.Simulation {
    public abstract class CellRefFunc : InputOrOutput, IIndexedNamedChannelData {
        protected CellRefFunc(SimLibContext simLibContext, ChannelType channel) : base(simLibContext, channel) { }
    }
}
