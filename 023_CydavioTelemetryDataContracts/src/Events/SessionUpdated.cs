/*
 * Session change event carrying the same data blocks as SessionStarted, stamped with UpdatedAt.
 * SessionId must be non-empty under DataAnnotations validation; an unset Consent reads as None
 * (0), not NotYetAsked.
 */
using System;
using System.ComponentModel.DataAnnotations;
using Cydavio.Telemetry.DataContracts.Attributes;

namespace Cydavio.Telemetry.DataContracts.Events
{
    public class SessionUpdated
    {
        [Required(AllowEmptyStrings = false)]
        public string SessionId { get; set; }

        public Consent Consent { get; set; }

        [Required]
        public DateTimeOffset UpdatedAt { get; set; }
        public UserData UserData { get; set; }
        public LicenseData LicenseData { get; set; }
        public ProductData ProductData { get; set; }
        public EnvironmentData EnvironmentData { get; set; }
    }
}
