/*
 * Accepts single events for delivery, and implementations decide when or whether to send them.
 */
using System.Collections.Concurrent;
using System.Net.Http;
using Cydavio.Telemetry.Client.CSharp.Models;

namespace Cydavio.Telemetry.Client.CSharp.Services
{
  public interface IEventSubmitter
  {
    void Submit(Event @event);
  }
}
