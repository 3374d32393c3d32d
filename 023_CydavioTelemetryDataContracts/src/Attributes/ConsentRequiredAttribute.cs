/*
 * Marks a property with the Consent flags it needs before it may be sent; only properties accept
 * it.
 */
using System;

namespace Cydavio.Telemetry.DataContracts.Attributes
{
    [AttributeUsage(AttributeTargets.Property)]
    public class ConsentRequiredAttribute : Attribute
    {
        public ConsentRequiredAttribute(Consent consent)
        {
            Consent = consent;
        }

        public Consent Consent { get; set; }
    }
}
