/*
 * User details; Id is marked as needing Identity consent, while IsSignedIn and LanguageCode are
 * unmarked.
 */
using Cydavio.Telemetry.DataContracts.Attributes;

namespace Cydavio.Telemetry.DataContracts
{
    public class UserData
    {
        [ConsentRequired(Consent.Identity)]
        public string Id { get; set; }

        public bool? IsSignedIn { get; set; }
        public string LanguageCode { get; set; }

    }
}
