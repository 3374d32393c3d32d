/*
 * CPU or build architectures; x86 is zero, hence nullable where optional.
 */
namespace Cydavio.Telemetry.DataContracts.KnownValues
{
    public enum Architecture
    {
        x86,
        x86_64,
        ARM32,
        ARM64,
    }
}
