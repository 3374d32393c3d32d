/*
 * Checks the telemetry client from four sides: events posted over HTTP to a local listener,
 * consent filtering seen through a submitter that only records, a separate process that must exit
 * without disposing the background submitter, and a JSON round trip of every event contract. The
 * first test needs a free loopback port and a listener thread; the third needs the `mcs` and
 * `mono` tools on the path.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Cydavio.Telemetry.Client.CSharp;
using Cydavio.Telemetry.Client.CSharp.Models;
using Cydavio.Telemetry.Client.CSharp.Services;
using Cydavio.Telemetry.Client.CSharp.Services.Default;
using Cydavio.Telemetry.Client.CSharp.Services.Default.NewtonsoftTools;
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.DataContracts.Events;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using Xunit;

public class TelemetryTests
{
  /// <summary>
  /// Keeps only each event's `Data` payload, so tests can check what was submitted without any
  /// sending or serialization.
  /// </summary>
  private class RecordingSubmitter : IEventSubmitter
  {
    public readonly List<object> Data = new List<object>();
    public void Submit(Event @event) => Data.Add(@event.Data);
  }

  [Fact]
  public void SessionEventsReachTheEndpointAsContractJson()
  {
    // Binding to port 0 makes the OS pick a free port, which is read back and released so the
    // `HttpListener` can claim it.
    var probe = new TcpListener(IPAddress.Loopback, 0);
    probe.Start();
    var uri = $"http://127.0.0.1:{((IPEndPoint)probe.LocalEndpoint).Port}/";
    probe.Stop();
    var requests = new ConcurrentQueue<(string Path, string Body)>();
    var listener = new HttpListener();
    listener.Prefixes.Add(uri);
    listener.Start();
    new Thread(() =>
    {
      try
      {
        while (true)
        {
          // `GetContext` blocks until a request arrives and throws once `listener.Close` runs,
          // which is what ends this loop.
          var ctx = listener.GetContext();
          using (var reader = new StreamReader(ctx.Request.InputStream)) requests.Enqueue((ctx.Request.Url.AbsolutePath, reader.ReadToEnd()));
          // The loop answers 202 for each request, so the client sees every post as accepted.
          ctx.Response.StatusCode = 202;
          ctx.Response.Close();
        }
      }
      catch (Exception) { } // listener closed
    }) { IsBackground = true }.Start();

    // The assertions run after this block, so they depend on all four events having been posted by
    // the time the client is disposed.
    using (var client = TelemetryClient.CreateDefault(new TelemetryOptions { TelemetryServiceUri = uri, SendInterval = 30 }))
    {
      var session = client.StartSession(c =>
      {
        c.Consent = Consent.Usage | Consent.OptionalExceptions;
        c.UserData = new UserData { Id = "u1", LanguageCode = "en" };
        c.LicenseData = new LicenseData { Id = "L1", Key = "K1", IsTrial = true };
      });
      session.Usage("Feature_Run", new Dictionary<string, string> { ["k"] = "v" });
      session.Error("Generic", "42", "boom");
      client.EndSession();
    }
    listener.Close();

    Assert.All(requests, r => Assert.Equal("/api/events", r.Path));
    // Each body is a JSON array of event wrappers, so the bodies are flattened into one list of
    // their `data` objects, in the order the posts arrived.
    var data = requests.SelectMany(r => JArray.Parse(r.Body)).Select(e => (JObject)e["data"]).ToList();
    Assert.Equal(new[] { "SessionStarted", "Usage", "Error", "SessionEnded" }, data.Select(d => (string)d["$type"]));
    Assert.Single(data.Select(d => (string)d["sessionId"]).Distinct());
    // Only `Usage` and `OptionalExceptions` were set, yet the test expects `Product` in the
    // serialized consent as well.
    Assert.Equal("Product, OptionalExceptions, Usage", (string)data[0]["consent"]);
    // Identity fields are dropped without Identity consent, the rest is kept.
    Assert.Equal("{\"languageCode\":\"en\"}", data[0]["userData"].ToString(Formatting.None));
    Assert.Equal("{\"isTrial\":true}", data[0]["licenseData"].ToString(Formatting.None));
    Assert.Equal("v", (string)data[1]["customData"]["k"]);
    Assert.Equal(new[] { "Generic", "42", "boom" }, new[] { "type", "code", "message" }.Select(p => (string)data[2][p]));
    Assert.Equal("Unspecified", (string)data[3]["reason"]);
  }

  [Fact]
  public void EventsWaitForConsentAndCarryOnlyConsentedFields()
  {
    var submitter = new RecordingSubmitter();
    // Each pass starts and ends a whole session, so any start, usage, error or end event at all
    // would show up in `submitter.Data`.
    var client = new TelemetryClient(submitter);
    // Unanswered and refused consent send nothing, not even the session start or end.
    foreach (var consent in new[] { Consent.NotYetAsked, Consent.None })
    {
      var s = client.StartSession(c => c.Consent = consent);
      s.Usage("x");
      s.Error("Generic");
      s.StartUsage("y").End();
      client.EndSession();
    }
    Assert.Empty(submitter.Data);

    var user = new UserData { Id = "u1" };
    // The session starts with refused consent, so the test expects nothing to be sent until an
    // update grants it.
    var session = client.StartSession(c => { c.Consent = Consent.None; c.UserData = user; });
    session.UpdateSession(c => c.Consent = Consent.Basic);
    session.UpdateSession(c => c.Consent = Consent.Basic | Consent.Identity);
    var updates = submitter.Data.OfType<SessionUpdated>().ToList();
    // The first recorded item is expected to be the session start, sent once `Basic` consent
    // arrives.
    Assert.IsType<SessionStarted>(submitter.Data[0]);
    // `Basic` is expected to come back with `Product` added, and the user Id only once `Identity`
    // is part of the consent.
    Assert.Equal("Basic, Product;Basic, Identity, Product", string.Join(";", updates.Select(u => u.Consent)));
    Assert.Equal(new[] { null, "u1" }, updates.Select(u => u.UserData.Id));
    Assert.Equal("u1", user.Id); // scrubbing works on copies only
    session.UpdateSession(c => c.Consent = Consent.None);
    session.Usage("after refusal");
    Assert.DoesNotContain(submitter.Data, d => d is Usage);
  }

  [Fact]
  public void AProgramThatSubmitsAndEndsWithoutDisposingExits()
  {
    // A program of its own (compiled here by Mono's mcs), since only a process shows whether its end waits on the worker.
    var dir = Path.Combine(Path.GetTempPath(), "telemetry-exit-" + Guid.NewGuid().ToString("N"));
    Directory.CreateDirectory(dir);
    var bin = AppDomain.CurrentDomain.BaseDirectory;
    var client = Path.Combine(bin, "Cydavio.Telemetry.Client.CSharp.dll");
    // The program submits one event with a 120 second interval and returns from `Main` without
    // disposing anything, so the 20 second wait below only passes if the worker does not hold the
    // process open.
    File.WriteAllText(Path.Combine(dir, "P.cs"), "class P { static void Main() { new Cydavio.Telemetry.Client.CSharp.Services.Default.InMemoryBackgroundEventSubmitter(null, " +
      "new Cydavio.Telemetry.Client.CSharp.TelemetryOptions { SendInterval = 120 }).Submit(new Cydavio.Telemetry.Client.CSharp.Models.Event { Data = 1 }); } }");
    using (var mcs = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("mcs", $"-out:\"{dir}/P.exe\" -r:\"{client}\" \"{dir}/P.cs\"") { UseShellExecute = false }))
      Assert.True(mcs.WaitForExit(60000) && mcs.ExitCode == 0);
    var run = new System.Diagnostics.ProcessStartInfo("mono", $"\"{dir}/P.exe\"") { UseShellExecute = false };
    // `MONO_PATH` lets the compiled program find the client assembly in the test's own output
    // folder.
    run.EnvironmentVariables["MONO_PATH"] = bin;

    using (var program = System.Diagnostics.Process.Start(run))
    {
      bool exited = program.WaitForExit(20000);
      // The process is killed before the assertion fails, so a hung run does not outlive the test.
      if (!exited) program.Kill();
      Assert.True(exited);
      Assert.Equal(0, program.ExitCode);
    }
    Directory.Delete(dir, true);
  }

  [Fact]
  public void DiscriminatorNamesTheEventTypeAndPayloadReadsBack()
  {
    var now = new DateTimeOffset(2024, 5, 6, 7, 8, 9, TimeSpan.FromHours(2));
    var events = new object[]
    {
      new SessionStarted { SessionId = "s", Consent = Consent.Usage | Consent.Product, StartedAt = now, ProductData = new ProductData { Id = "p" } },
      new SessionUpdated { SessionId = "s", Consent = Consent.Basic, UpdatedAt = now, EnvironmentData = new EnvironmentData { CpuCores = 4 } },
      new SessionEnded { SessionId = "s", EndedAt = now, Reason = EndReason.SessionTerminated },
      new Usage { SessionId = "s", FeatureName = "f", OccurredAt = now, Duration = 1.5, CustomData = new Dictionary<string, string> { ["a"] = "b" } },
      new Error { SessionId = "s", Type = "Crash", Code = "c", OccurredAt = now }
    };
    var serializer = new NewtonsoftJsonSerializer();
    // String enum names and offset-aware dates let this reader turn the payload back into the
    // original typed object.
    var reader = JsonSerializer.Create(new JsonSerializerSettings { Converters = { new StringEnumConverter() }, DateParseHandling = DateParseHandling.DateTimeOffset });
    foreach (var e in events)
    {
      var json = serializer.Serialize(new Event { Data = e });
      // With the default `DateTime` parsing the +02:00 offset would be lost and the reserialized
      // JSON would differ; `DateTimeOffset` keeps it.
      var wrapper = JsonConvert.DeserializeObject<JObject>(json, new JsonSerializerSettings { DateParseHandling = DateParseHandling.DateTimeOffset });
      var data = (JObject)wrapper["data"];
      // The discriminator value is matched against the simple `Name` of each known event type;
      // `Single` fails if none or several match.
      var type = EventDataTypeDiscriminatorJsonConverter.EventTypes.Single(t => t.Name == (string)data[EventDataTypeDiscriminatorJsonConverter.TypePropertyName]);
      Assert.Equal(e.GetType(), type);
      // The discriminator is removed before `ToObject`, so only the contract's own properties are
      // read.
      data.Remove(EventDataTypeDiscriminatorJsonConverter.TypePropertyName);
      // Reusing the original id and submission time means that equal strings prove the
      // discriminator and every payload field survive the round trip.
      Assert.Equal(json, serializer.Serialize(new Event { Id = (string)wrapper["id"], SubmittedAt = (DateTimeOffset)wrapper["submittedAt"], Data = data.ToObject(type, reader) }));
    }
  }
}
