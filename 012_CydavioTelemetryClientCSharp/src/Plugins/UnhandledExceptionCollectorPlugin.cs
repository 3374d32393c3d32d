/*
 * Reports unhandled exceptions in the current AppDomain as errors on the session. It subscribes
 * when a session starts and unsubscribes when the session ends. An exception that terminates the
 * process also ends the session as terminated. The extension method registers the plugin on a
 * client and returns the client for chaining.
 */
using System;
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.DataContracts.KnownValues;

namespace Cydavio.Telemetry.Client.CSharp.Plugins
{
  public class UnhandledExceptionCollectorPlugin : ITelemetryPlugin
  {
    private UnhandledExceptionEventHandler _handler;

    public void Initialize(TelemetryClient client)
    {
    }

    public void SessionStarted(TelemetrySession session)
    {
      // The lambda captures this session. An ExceptionObject that is not an Exception yields a
      // null code, message and stack trace.
      _handler = (sender, args) =>
      {
        session.Error(ErrorTypes.UnhandledException, (args.ExceptionObject as Exception)?.HResult.ToString(),
          (args.ExceptionObject as Exception)?.Message, (args.ExceptionObject as Exception)?.StackTrace);
        if(args.IsTerminating)
          session.End(EndReason.SessionTerminated);
      };
      AppDomain.CurrentDomain.UnhandledException += _handler;
    }

    public void SessionUpdated(TelemetrySession session)
    {
    }

    public void SessionEnded(TelemetrySession session, EndReason reason)
    {
      if (_handler != null)
        AppDomain.CurrentDomain.UnhandledException -= _handler;
    }
  }

  public static class UnhandledExceptionCollectorPluginClientExtensions
  {
    public static TelemetryClient UseUnhandledExceptionCollectorPlugin(this TelemetryClient @this)
    {
      @this.Plugins.Add(new UnhandledExceptionCollectorPlugin());
      return @this;
    }
  }
}
