/*
 * Walks an object's public instance properties by reflection. It clears each property whose
 * ConsentRequired attribute names consent the caller lacks, and recurses into nested class values
 * from Cydavio namespaces so that data inside sub-objects is stripped too. Null properties are
 * skipped.
 */
using System.Linq;
using System.Reflection;
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.DataContracts.Attributes;

namespace Cydavio.Telemetry.Client.CSharp.Extensions
{
  public static class ObjectExtensions
  {
    public static void ApplyConsent(this object @this, Consent consent)
    {
      // get all properties on this data object that are themselves data contract instances and require consent
      var props = @this.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);
      foreach (var prop in props)
      {
        var val = prop.GetValue(@this);
        if (val == null) continue;
        // Only the first ConsentRequired attribute counts, and a property without one is kept.
        var requiredConsent = prop.GetCustomAttributes(false).OfType<ConsentRequiredAttribute>().FirstOrDefault()?.Consent;
        if (requiredConsent != null && !consent.HasFlag(requiredConsent))
          prop.SetValue(@this, null);
        else if (prop.PropertyType.IsClass && prop.PropertyType.Namespace.StartsWith("Cydavio"))
          ApplyConsent(val, consent);
      }
    }
  }
}
