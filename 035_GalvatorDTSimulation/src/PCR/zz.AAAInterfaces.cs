using Galvator.DT.Native;

namespace Galvator.DT.Simulation.PCR
{
    /// <inheritdoc />
    /// <summary>
    /// PCR Simulation specific input/output interface.
    /// </summary>
    public interface IPcrInputOrOutput : IInputOrOutput
    {
        /// <summary>
        /// Binding for this structure.
        /// </summary>
        PCRSimLibContext PCRSimLibContext { get; }
    }
}
