using System;
using System.ComponentModel.DataAnnotations;

namespace Cydavio.Telemetry.DataContracts.Events
{
    /// <summary>
    /// Closes a session opened by a SessionStarted with the same SessionId.
    /// </summary>
    public class SessionEnded
    {
        /// <summary>
        ///     Required session ID corresponding to a registered session.
        /// </summary>
        [Required(AllowEmptyStrings = false)]
        public string SessionId { get; set; }

        /// <summary>
        ///     Optional end date/time.
        ///     If not specified, server date/time will be used
        /// </summary>
        public DateTimeOffset? EndedAt { get; set; }

        /// <summary>
        /// Not nullable, so an omitted value reads as Closed, the first member.
        /// </summary>
        public EndReason Reason { get; set; }
    }
}
