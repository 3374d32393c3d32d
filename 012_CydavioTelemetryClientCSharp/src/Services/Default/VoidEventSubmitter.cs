/*
 * Submitter that discards every event, used by the client's void factory.
 */
using Cydavio.Telemetry.Client.CSharp.Models;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default
{
  public class VoidEventSubmitter : IEventSubmitter
  {
    public void Submit(Event @event)
    {
    }
  }
}
