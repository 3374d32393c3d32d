/*
 * Why a session ended; an unset Reason defaults to Closed, the zero value.
 */
namespace Cydavio.Telemetry.DataContracts
{
    public enum EndReason
    {
        Closed,
        Unknown,
        UnhandledException,
        Crash,
        Error,
        Unspecified,
        SessionTerminated,
        Normal,
    }
}
