using Cydavio.Telemetry.DataContracts.Attributes;

namespace Cydavio.Telemetry.DataContracts
{
    /// <summary>
    ///     License where <see cref="Id"/> determines its uniqueness, and both <see cref="Id"/> and <see cref="Key"/> are required if provided at all.
    ///     <see cref="IsTrial"/> value cannot be false if <see cref="Id"/>is null, empty or whitespace value.
    ///     Similarly, false <see cref="IsTrial"/> value result in an error if <see cref="Id"/> is null, empty or whitespace value.
    /// </summary>
    public class LicenseData
    {
        /// <summary>
        /// Identifies the licence, so it is tied to Identity consent.
        /// </summary>
        [ConsentRequired(Consent.Identity)]
        public string Id { get; set; }

        [ConsentRequired(Consent.Identity)]
        public string Key { get; set; }

        /// <summary>
        /// Nullable, so an unknown trial state is distinct from false.
        /// </summary>
        public bool? IsTrial { get; set; }

        public bool? IsExpiring { get; set; }

        public string Designation { get; set; }

        public string CustomerType { get; set; }
    }
}
