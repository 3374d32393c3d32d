/*
 * Shared state for inputs, outputs and related channel data: a context and channel fixed at
 * construction, plus a name, index and date flag exposed read-only.
 */
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    public abstract class InputOrOutput : IIndexedNamedChannelData, IInputOrOutput {
        private readonly SimLibContext simLibContext;
        private readonly ChannelType channel;
        /// <summary>
        /// Only derived classes can assign these three. Until they do, Name is null, Index is 0 and
        /// DateFlag holds the enum default.
        /// </summary>
        protected string Name_;
        protected int Index_;
        protected Galvator.DT.Native.TriBool DateFlag_;

        protected InputOrOutput(SimLibContext _simLibContext, ChannelType _channel) {
            this.simLibContext = _simLibContext;
            this.channel = _channel;
        }

        public SimLibContext SimLibContext => simLibContext;

        public ChannelType Channel => channel;

        public string Name => Name_;

        public int Index => Index_;

        public TriBool DateFlag => DateFlag_;
    }
}
