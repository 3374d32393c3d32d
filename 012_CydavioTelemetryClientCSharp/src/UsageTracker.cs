/*
 * Handle returned by StartUsage. End runs the session's callback and passes an optional updater
 * for the usage's custom data, which is applied before the usage is submitted.
 */
using System;
using System.Collections.Generic;

namespace Cydavio.Telemetry.Client.CSharp
{
  public class UsageTracker
  {
    private Action<Action<Dictionary<string, string>>> _callback;
    internal UsageTracker(Action<Action<Dictionary<string, string>>> callback)
    {
      _callback = callback;
    }

    public void End(Action<Dictionary<string, string>> customDataUpdater = null) => _callback(customDataUpdater);
  }
}
