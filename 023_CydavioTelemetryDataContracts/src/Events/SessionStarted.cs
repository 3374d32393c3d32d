using System;
using System.ComponentModel.DataAnnotations;
using Cydavio.Telemetry.DataContracts.Attributes;

namespace Cydavio.Telemetry.DataContracts.Events
{
    /// <summary>
    /// Opens a session; the nested data blocks are optional and may be null.
    /// </summary>
    public class SessionStarted
    {
        /// <summary>
        ///     Required, non empty value.
        /// </summary>
        [Required(AllowEmptyStrings = false)]
        public string SessionId { get; set; }

        /// <summary>
        ///     Required to generate data email sent to a user.
        /// </summary>
        public Consent Consent { get; set; }

        /// <summary>
        ///     Required value that determines lifespan of a session.
        ///     This is the main parameter used to determine how long Usage events are attributed to this session.
        ///     If the time between the new session and the last received event is less than timeout value, all usage events are
        ///     attributed to the last session.
        ///     Otherwise new session will be generated.
        /// </summary>
        [Required]
        public DateTimeOffset StartedAt { get; set; }

        /// <summary>
        /// Its Id carries ConsentRequired(Identity), so it should be sent only when Consent
        /// includes Identity.
        /// </summary>
        public UserData UserData { get; set; }
        /// <summary>
        /// Its Id and Key carry ConsentRequired(Identity) as well.
        /// </summary>
        public LicenseData LicenseData { get; set; }
        public ProductData ProductData { get; set; }
        public EnvironmentData EnvironmentData { get; set; }
    }
}
