/*
 * Sends an event batch by serializing it to JSON and posting it to the events endpoint under the
 * configured service URI. A non-success status throws, and the background submitter counts that as
 * a failed send that it may retry.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Cydavio.Telemetry.Client.CSharp.Models;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default
{
  public class HttpJsonEventSender : IEventSender
  {
    private readonly TelemetryOptions _options;
    private readonly HttpClient _client;

    public HttpJsonEventSender(HttpClient client, IJsonSerializer serializer, TelemetryOptions options)
    {
      _client = client;
      _options = options;
      Serializer = serializer;
    }

    public IJsonSerializer Serializer { get; }

    public async Task SendAsync(ICollection<Event> events, CancellationToken cancellation = default)
    {
      var json = Serializer.Serialize(events);
      var response = await _client.PostAsync(GetUrl("/api/events"),
        new StringContent(json, Encoding.UTF8, "application/json"), cancellation);
      response.EnsureSuccessStatusCode();
    }

    /// <summary>
    /// Joins the base and endpoint with exactly one slash. Base "svc" with "/api/events" gives
    /// "svc/api/events", and so does base "svc/", whose duplicate slash is dropped. Throws when the
    /// URI is null or empty.
    /// </summary>
    private string GetUrl(string endpoint)
    {
      if (string.IsNullOrEmpty(_options.TelemetryServiceUri))
        throw new ArgumentNullException(nameof(_options.TelemetryServiceUri));
      var url = _options.TelemetryServiceUri;
      if (!url.EndsWith("/") && !endpoint.StartsWith("/")) url += "/";
      else if (url.EndsWith("/") && endpoint.StartsWith("/")) endpoint = endpoint.Substring(1);
      return url + endpoint;
    }
  }
}
