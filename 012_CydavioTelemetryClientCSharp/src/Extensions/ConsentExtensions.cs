/*
 * Helpers for consent flags: one tests a flag against a session's current configuration, and the
 * others test whether a consent value is non-zero or equals None.
 */
using Cydavio.Telemetry.DataContracts;

namespace Cydavio.Telemetry.Client.CSharp.Extensions
{
  public static class ConsentExtensions
  {
    public static bool HasConsent(this TelemetrySession @this, Consent consent)
      => @this.CurrentConfiguration.Consent.HasFlag(consent);
    public static bool Any(this Consent consent) => (int)consent != 0;
    public static bool None(this Consent consent) => consent == Consent.None;
  }
}
