/*
 * Wraps one submitted event, given a fresh GUID id and a submit time when it is constructed.
 */
using System;

namespace Cydavio.Telemetry.Client.CSharp.Models
{
  public class Event
  {
    public string Id { get; set; } = Guid.NewGuid().ToString();
    public DateTimeOffset SubmittedAt { get; set; } = DateTimeOffset.Now;
    public object Data { get; set; }
  }
}
