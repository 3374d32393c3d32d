/*
 * Abstract base for simulation outputs; construction forwards the context and channel unchanged.
 */
namespace Galvator.DT.Simulation {
    public abstract class Output : InputOrOutput {
        protected Output(SimLibContext  simLibContext, ChannelType channel) : base(simLibContext, channel) { }
    }
}
