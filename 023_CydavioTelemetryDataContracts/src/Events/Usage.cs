/*
 * One feature-usage event tied to a session by SessionId. Validation rejects a null or empty
 * SessionId or FeatureName; Duration and CustomData may be left null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using Cydavio.Telemetry.DataContracts.Attributes;

namespace Cydavio.Telemetry.DataContracts.Events
{
    public class Usage
    {
        [Required(AllowEmptyStrings = false)]
        public string SessionId { get; set; }

        [Required(AllowEmptyStrings = false)]
        public string FeatureName { get; set; }

        [Required]
        public DateTimeOffset OccurredAt { get; set; }

        public double? Duration { get; set; }

        public Dictionary<string, string> CustomData { get; set; }
    }
}
