using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.DataContracts.KnownValues;

namespace Cydavio.Telemetry.Client.CSharp.WindowsHelpers.Plugins
{
  /// <summary>
  /// On each session start, reports the Windows Error Reporting crash reports (Report.wer) of this
  /// application written since the previous check as Crash errors. The first check only records
  /// its time, so crashes from before the plugin was used are not sent.
  /// </summary>
  public class WindowsCrashReportingCollectorPlugin : ITelemetryPlugin
  {
    private readonly string _applicationName;
    private readonly string[] _reportFolders;
    private readonly string _stateFile;

    /// <param name="applicationName">Executable name the reports must name; null for this process.</param>
    /// <param name="reportArchiveFolder">WER report archive to scan; null for the machine and user archives.</param>
    public WindowsCrashReportingCollectorPlugin(string applicationName, string reportArchiveFolder)
    {
      _applicationName = applicationName ?? Process.GetCurrentProcess().MainModule.ModuleName;
      const string archive = @"Microsoft\Windows\WER\ReportArchive";
      _reportFolders = reportArchiveFolder != null
        ? new[] { reportArchiveFolder }
        : new[]
        {
          Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), archive),
          Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), archive)
        };
      _stateFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
        "Cydavio", "Telemetry", Path.GetFileNameWithoutExtension(_applicationName) + ".crashcheck");
    }

    public void Initialize(TelemetryClient client)
    {
    }

    public void SessionStarted(TelemetrySession session)
    {
      var checkedAt = DateTime.UtcNow;
      // A missing or unreadable state file counts as a first check.
      DateTime? lastCheck = File.Exists(_stateFile) && long.TryParse(File.ReadAllText(_stateFile).Trim(),
        NumberStyles.None, CultureInfo.InvariantCulture, out var ticks) ? new DateTime(ticks, DateTimeKind.Utc) : (DateTime?)null;
      if (lastCheck != null)
        foreach (var report in _reportFolders.Where(Directory.Exists)
                   .SelectMany(f => Directory.GetFiles(f, "Report.wer", SearchOption.AllDirectories))
                   .Where(f => File.GetLastWriteTimeUtc(f) > lastCheck && File.GetLastWriteTimeUtc(f) <= checkedAt))
          ReportCrash(session, report);
      Directory.CreateDirectory(Path.GetDirectoryName(_stateFile));
      File.WriteAllText(_stateFile, checkedAt.Ticks.ToString(CultureInfo.InvariantCulture));
    }

    private void ReportCrash(TelemetrySession session, string reportFile)
    {
      // Report.wer is a list of Key=Value lines; the Sig[n].Name/Sig[n].Value pairs describe the fault.
      var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
      foreach (var line in File.ReadAllLines(reportFile))
      {
        var eq = line.IndexOf('=');
        if (eq > 0) values[line.Substring(0, eq)] = line.Substring(eq + 1);
      }
      var signature = values.Keys.Where(k => k.StartsWith("Sig[") && k.EndsWith("].Name"))
        .ToDictionary(k => values[k], k => values.TryGetValue(k.Replace(".Name", ".Value"), out var v) ? v : null,
          StringComparer.OrdinalIgnoreCase);
      values.TryGetValue("AppPath", out var appPath);
      signature.TryGetValue("Application Name", out var sigApp);
      if (!string.Equals(sigApp ?? Path.GetFileName(appPath ?? ""), _applicationName, StringComparison.OrdinalIgnoreCase)) return;
      values.TryGetValue("EventType", out var eventType);
      signature.TryGetValue("Exception Code", out var code);
      signature.TryGetValue("Fault Module Name", out var module);
      session.Error(ErrorTypes.Crash, code, $"{eventType ?? "Crash"} in {module ?? _applicationName}",
        string.Join(Environment.NewLine, signature.Select(p => p.Key + "=" + p.Value)));
    }

    public void SessionUpdated(TelemetrySession session)
    {
    }

    public void SessionEnded(TelemetrySession session, EndReason reason)
    {
    }
  }

  public static class WindowsCrashReportingCollectorPluginClientExtensions
  {
    public static TelemetryClient UseWindowsCrashReportingCollectorPlugin(this TelemetryClient @this,
      string applicationName, string reportArchiveFolder)
    {
      @this.Plugins.Add(new WindowsCrashReportingCollectorPlugin(applicationName, reportArchiveFolder));
      return @this;
    }
  }
}
