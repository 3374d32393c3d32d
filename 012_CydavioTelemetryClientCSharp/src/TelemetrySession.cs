/*
 * Tracks one telemetry session and turns its calls into events for the submitter. Each call is
 * gated by consent and by whether the session has ended. SessionStarted is submitted at
 * construction when consent is non-zero, or otherwise on the first update whose consent is
 * non-zero. Later updates send SessionUpdated, and End sends SessionEnded only if SessionStarted
 * went out. Start and update events carry configuration copies with unconsented data stripped, and
 * plugins are notified after each start, update and end.
 */
using System;
using System.Collections.Generic;
using Cydavio.Telemetry.Client.CSharp.Extensions;
using Cydavio.Telemetry.Client.CSharp.Models;
using Cydavio.Telemetry.Client.CSharp.Services;
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.DataContracts.Events;
using Cydavio.Telemetry.DataContracts.KnownValues;

namespace Cydavio.Telemetry.Client.CSharp
{
  public class TelemetrySession
  {
    public TelemetrySession(IEventSubmitter submitter, TelemetrySessionConfiguration config, IEnumerable<ITelemetryPlugin> plugins = null)
    {
      _submitter = submitter;
      Plugins = plugins ?? Array.Empty<ITelemetryPlugin>();
      SessionId = Guid.NewGuid().ToString();
      StartedAt = DateTimeOffset.Now;
      CurrentConfiguration = config;
      if (CurrentConfiguration.Consent.Any()) SubmitSessionStarted();
      foreach(var p in Plugins) p.SessionStarted(this);
    }


    public string SessionId { get; }
    public DateTimeOffset StartedAt { get; }
    public TelemetrySessionConfiguration CurrentConfiguration { get; private set; }
    public IEnumerable<ITelemetryPlugin> Plugins { get; set; }

    /// <summary>
    /// Set by SubmitSessionStarted, this flag decides whether updates and End submit events.
    /// </summary>
    private bool _sessionStartedSubmitted;
    private bool _sessionEnded;
    private IEventSubmitter _submitter;

    public void Usage(string featureName, Dictionary<string, string> customData = null)
    {
      if (_sessionEnded || CurrentConfiguration.Consent.None()) return;
      _submitter.Submit(
        new Event
        {
          Data = new Usage
          {
            SessionId = SessionId,
            FeatureName = featureName,
            CustomData = customData,
            OccurredAt = DateTimeOffset.Now
          }
        });
    }

    public UsageTracker StartUsage(string featureName, Dictionary<string, string> customData = null)
    {
      // no-op tracker when session ended or consent is None
      if (_sessionEnded || CurrentConfiguration.Consent.None())
        return new UsageTracker(_ => { });

      var startedAt = DateTimeOffset.Now;
      // The closure keeps startedAt and customData. An updater passed to End creates the
      // dictionary if needed and edits it in place, which also changes a dictionary the caller
      // supplied. Duration is the number of seconds between start and End, for example 2.5.
      return new UsageTracker(customDataUpdater =>
      {
        // Consent and end state are checked again when the tracker ends, so a session that has
        // ended in the meantime sends nothing.
        if (_sessionEnded || CurrentConfiguration.Consent.None()) return;
        if (customDataUpdater != null)
        {
          if (customData == null) customData = new Dictionary<string, string>();
          customDataUpdater(customData);
        }

        var endedAt = DateTimeOffset.Now;
        _submitter.Submit(
          new Event
          {
            Data = new Usage
            {
              SessionId = SessionId,
              FeatureName = featureName,
              CustomData = customData,
              OccurredAt = DateTimeOffset.Now,
              Duration = (endedAt - startedAt).TotalSeconds
            }
          });
      });
    }

    public void Error(string type, string code = null, string message = null, string stackTrace = null)
    {
      if (_sessionEnded || CurrentConfiguration.Consent.None()) return;
      _submitter.Submit(
        new Event
        {
          Data = new DataContracts.Events.Error
          {
            SessionId = SessionId,
            OccurredAt = DateTimeOffset.Now,
            Type = string.IsNullOrEmpty(type) ? ErrorTypes.Generic : type,
            Code = code,
            Message = message,
            DiagnosticData = stackTrace
          }
        });
    }

    public void UpdateSession(Action<TelemetrySessionConfiguration> updateCallback)
    {
      if (_sessionEnded) return;
      // The callback edits a copy, so the live configuration stays untouched if the callback
      // throws.
      var updatedConfig = new TelemetrySessionConfiguration(CurrentConfiguration);
      updateCallback(updatedConfig);
      // if SessionStarted has not been sent, send it now if new configuration has consent
      if (!_sessionStartedSubmitted && updatedConfig.Consent.Any() || _sessionStartedSubmitted)
      {
        // Reached when SessionStarted was already sent or the new consent is non-zero. When
        // consent is still empty and nothing has been sent, the update only replaces the
        // configuration and notifies plugins.
        if (!_sessionStartedSubmitted) SubmitSessionStarted();
        // ApplyConsent strips this second copy, which leaves updatedConfig intact before it
        // becomes the current configuration.
        var finalConfig = new TelemetrySessionConfiguration(updatedConfig);
        var updatedSessionData = new SessionUpdated
        {
          SessionId = SessionId,
          Consent = finalConfig.Consent,
          UserData = finalConfig.UserData,
          LicenseData = finalConfig.LicenseData,
          ProductData = finalConfig.ProductData,
          EnvironmentData = finalConfig.EnvironmentData,
          UpdatedAt = DateTimeOffset.Now
        };
        updatedSessionData.ApplyConsent(finalConfig.Consent);
        _submitter.Submit(
          new Event
          {
            Data = updatedSessionData
          });
      }
      CurrentConfiguration = updatedConfig;
      foreach(var p in Plugins) p.SessionUpdated(this);
    }

    public void End(EndReason reason = EndReason.Unspecified)
    {
      if (_sessionEnded) return;
      // Setting the flag first makes repeated End calls, including calls from plugins during
      // SessionEnded, do nothing more.
      _sessionEnded = true;
      // if SessionStarted has been submitted then submit SessionEnded
      if(_sessionStartedSubmitted)
        _submitter.Submit(
          new Event
          {
            Data = new SessionEnded
            {
              SessionId = SessionId,
              EndedAt = DateTimeOffset.Now,
              Reason = reason
            }
          });

      // Plugins are notified even when no SessionEnded event was submitted.
      foreach(var p in Plugins) p.SessionEnded(this, reason);
    }


    /// <summary>
    /// Copies the current configuration so that ApplyConsent can null fields lacking consent
    /// without altering the session's own data, then marks the start as sent.
    /// </summary>
    private void SubmitSessionStarted()
    {
      var config = new TelemetrySessionConfiguration(CurrentConfiguration);
      var sessionStartedEvent = new SessionStarted
      {
        SessionId = SessionId,
        Consent = config.Consent,
        UserData = config.UserData,
        LicenseData = config.LicenseData,
        ProductData = config.ProductData,
        EnvironmentData = config.EnvironmentData,
        StartedAt = StartedAt
      };
      sessionStartedEvent.ApplyConsent(config.Consent);
      _submitter.Submit(new Event {Data = sessionStartedEvent});
      _sessionStartedSubmitted = true;
    }
  }
}
