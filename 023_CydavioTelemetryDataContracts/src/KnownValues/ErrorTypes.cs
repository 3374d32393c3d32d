/*
 * Error.Type values; nameof makes each constant equal its own name, e.g. Crash is "Crash".
 */
namespace Cydavio.Telemetry.DataContracts.KnownValues
{
    public static class ErrorTypes
    {
        public const string Generic = nameof(Generic);
        public const string UnhandledException = nameof(UnhandledException);
        public const string Crash = nameof(Crash);
    }
}
