/*
 * Abstract base for simulation inputs; it adds nothing beyond the context and channel in
 * InputOrOutput.
 */
namespace Galvator.DT.Simulation {
    public abstract class Input : InputOrOutput, IIndexedNamedChannelData {
        protected Input(SimLibContext simLibContext, ChannelType channel) : base(simLibContext, channel) { }
    }
}
