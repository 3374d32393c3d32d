/*
 * Operating systems for EnvironmentData.OsName; Windows is the zero value.
 */
namespace Cydavio.Telemetry.DataContracts.KnownValues
{
    public enum OsName
    {
        Windows,
        MacOS,
        Linux,
        iOS,
        Android,
        Chromebook,
    }
}
