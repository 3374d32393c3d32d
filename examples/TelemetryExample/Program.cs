using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Cydavio.Telemetry.Client.CSharp;
using Cydavio.Telemetry.Client.CSharp.WindowsHelpers;
using Cydavio.Telemetry.DataContracts;

// Starts a telemetry session, records usage and an error, ends it, and prints what the endpoint received.
// Usage: mono bin/TelemetryExample.exe [serviceUri]   (without a URI a listener on 127.0.0.1 is started)
internal static class Program
{
  private static int Main(string[] args)
  {
    HttpListener listener = null;
    var uri = args.Length > 0 ? args[0] : null;
    if (uri == null)
    {
      var probe = new TcpListener(IPAddress.Loopback, 0);
      probe.Start();
      uri = $"http://127.0.0.1:{((IPEndPoint)probe.LocalEndpoint).Port}/";
      probe.Stop();
      listener = new HttpListener();
      listener.Prefixes.Add(uri);
      listener.Start();
      new Thread(() => Serve(listener)) { IsBackground = true }.Start();
    }
    Console.WriteLine($"Telemetry endpoint: {uri}");

    using (var client = TelemetryClient.CreateDefault(new TelemetryOptions { TelemetryServiceUri = uri, SendInterval = 1 }))
    {
      var session = client.StartSession(config =>
      {
        config.Consent = Consent.Usage | Consent.OptionalExceptions | Consent.OptionalEnvironment;
        config.EnvironmentData = WindowsEnvironmentData.Collect();
        config.ProductData = new ProductData { Id = "example", Version = "1.0", Architecture = WindowsEnvironmentData.CollectProcessArchitecture() };
        // Sent only with Identity consent, so the endpoint does not receive it here.
        config.UserData = new UserData { Id = "user-1", LanguageCode = "en" };
      });
      session.Usage("Example_Start");
      var tracker = session.StartUsage("Example_Work");
      Thread.Sleep(200);
      tracker.End(data => data["items"] = "3");
      try { throw new InvalidOperationException("Example failure"); }
      catch (Exception ex) { session.Error("Generic", ex.HResult.ToString(), ex.Message, ex.StackTrace); }
      client.EndSession();
    } // Dispose flushes the remaining events.

    listener?.Close();
    return 0;
  }

  private static void Serve(HttpListener listener)
  {
    while (listener.IsListening)
    {
      HttpListenerContext ctx;
      try { ctx = listener.GetContext(); } catch (HttpListenerException) { return; } catch (ObjectDisposedException) { return; }
      using (var reader = new StreamReader(ctx.Request.InputStream))
        Console.WriteLine($"{ctx.Request.HttpMethod} {ctx.Request.Url.AbsolutePath}\n{reader.ReadToEnd()}");
      ctx.Response.StatusCode = 202;
      ctx.Response.Close();
    }
  }
}
