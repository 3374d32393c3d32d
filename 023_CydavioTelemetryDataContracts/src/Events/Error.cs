using System;
using System.ComponentModel.DataAnnotations;

namespace Cydavio.Telemetry.DataContracts.Events
{
    /// <summary>
    /// Only SessionId is validated here; the other fields may all be null.
    /// </summary>
    public class Error
    {
        /// <summary>
        ///     Required, non empty value.
        /// </summary>
        [Required(AllowEmptyStrings = false)]
        public string SessionId { get; set; }

        /// <summary>
        ///     Allowed values (Generic, UnhandledException, Crash)
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Nullable, so a missing time is distinguishable from a real one.
        /// </summary>
        public DateTimeOffset? OccurredAt { get; set; }

        public string Code { get; set; }

        public string Message { get; set; }

        public string DiagnosticData { get; set; }
    }
}
