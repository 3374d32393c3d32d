/*
 * Plugin hooks: Initialize runs before each new session is created, and then the session reports
 * its start, its updates and its end.
 */
using Cydavio.Telemetry.DataContracts;

namespace Cydavio.Telemetry.Client.CSharp
{
  public interface ITelemetryPlugin
  {
    void Initialize(TelemetryClient client);
    void SessionStarted(TelemetrySession session);
    void SessionUpdated(TelemetrySession session);
    void SessionEnded(TelemetrySession session, EndReason reason);
  }
}
