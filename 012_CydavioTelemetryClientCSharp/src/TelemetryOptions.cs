/*
 * Settings: service URI, flush interval in seconds, retry cap, and an optional delay in
 * milliseconds for each retry index.
 */
using System;

namespace Cydavio.Telemetry.Client.CSharp
{
  public class TelemetryOptions
  {
    public string TelemetryServiceUri { get; set; }
    public double SendInterval { get; set; } = 60;
    public long MaxSendRetries { get; set; } = 5;
    public Func<int, int> SendRetryDelay { get; set; }
  }
}
