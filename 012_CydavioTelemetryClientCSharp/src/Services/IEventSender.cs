/*
 * Delivers a batch of events. A thrown exception counts as a failed send for the background
 * submitter.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Cydavio.Telemetry.Client.CSharp.Models;

namespace Cydavio.Telemetry.Client.CSharp.Services
{
  public interface IEventSender
  {
    Task SendAsync(ICollection<Event> events, CancellationToken cancellation = default);
  }
}
