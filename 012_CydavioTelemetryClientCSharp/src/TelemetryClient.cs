/*
 * Owns an event submitter, a plugin list and at most one ongoing session. Starting a session while
 * one is ongoing returns the existing session. Otherwise the plugins are initialized and a new
 * session is created with them. Dispose ends the session, disposes any disposable plugins and then
 * the submitter, which for the default background submitter flushes queued events.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using Cydavio.Telemetry.Client.CSharp.Models;
using Cydavio.Telemetry.Client.CSharp.Services;
using Cydavio.Telemetry.Client.CSharp.Services.Default;
using Cydavio.Telemetry.DataContracts;

namespace Cydavio.Telemetry.Client.CSharp
{
  public class TelemetryClient : IDisposable
  {
    /// <summary>
    /// Wires the default pipeline of background queue, HTTP JSON sender and Json.NET serializer,
    /// all sharing the same options.
    /// </summary>
    public static TelemetryClient CreateDefault(TelemetryOptions options)
      => new TelemetryClient(
        new InMemoryBackgroundEventSubmitter(
          new HttpJsonEventSender(
            new HttpClient(), new NewtonsoftJsonSerializer(), options), options));

    public static TelemetryClient CreateVoid()
      => new TelemetryClient(new VoidEventSubmitter());

    public TelemetryClient(IEventSubmitter submitter)
    {
      EventSubmitter = submitter;
      Plugins = new List<ITelemetryPlugin>();
    }

    private bool _disposed;

    public IEventSubmitter EventSubmitter { get; }
    public TelemetrySession OngoingSession { get; private set; }
    public List<ITelemetryPlugin> Plugins { get; private set; }

    public TelemetrySession StartSession(Action<TelemetrySessionConfiguration> configCallback)
    {
      // The check runs before configCallback, so the callback is skipped when a session already
      // exists.
      if (OngoingSession != null) return OngoingSession;
      var config = new TelemetrySessionConfiguration();
      configCallback(config);
      return StartSession(config);
    }

    public TelemetrySession StartSession(TelemetrySessionConfiguration config)
    {
      if (OngoingSession != null) return OngoingSession;
      foreach (var p in Plugins) p.Initialize(this);
      OngoingSession = new TelemetrySession(EventSubmitter, config, Plugins);
      return OngoingSession;
    }

    public void EndSession()
    {
      if (OngoingSession == null) return;
      OngoingSession.End();
      // Clearing the session lets a later StartSession create a new one.
      OngoingSession = null;
    }

    public void Dispose()
    {
      if (_disposed) return;
      EndSession();
      foreach(var p in Plugins.Select(p => p as IDisposable).Where(p => p != null)) p.Dispose();
      Plugins.Clear();
      (EventSubmitter as IDisposable)?.Dispose();
      _disposed = true;
    }
  }
}
