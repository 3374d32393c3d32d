/*
 * Abstract base for cell reference function targets; construction only forwards the context and
 * channel.
 */
namespace Galvator.DT.Simulation {
    public abstract class CellRefFuncTarget : InputOrOutput {
        protected CellRefFuncTarget(SimLibContext simLibContext, ChannelType channel) : base(simLibContext, channel) { }
    }
}
