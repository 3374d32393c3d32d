/*
 * Known vendor strings for EnvironmentData.CpuVendor; that property is a plain string, so other
 * values still fit.
 */
namespace Cydavio.Telemetry.DataContracts.KnownValues
{
    public static class CpuVendor
    {
        public const string Intel = "Intel";
        public const string AMD = "AMD";
        public const string Apple = "Apple";
        public const string Qualcomm = "Qualcomm";
        public const string Samsung = "Samsung";
        public const string BroadcomInc = "BroadcomInc";
    }
}
