/*
 * Adds or overwrites a string key in a dictionary and returns the same dictionary, so several Set
 * calls can be chained.
 */
using System.Collections.Generic;

namespace Cydavio.Telemetry.Client.CSharp.Extensions
{
  public static class DictionaryExtensions
  {
    public static Dictionary<string, string> Set(this Dictionary<string, string> @this, string key, string value)
    {
      if (@this.ContainsKey(key)) @this[key] = value;
      else @this.Add(key, value);
      return @this;
    }
  }
}
