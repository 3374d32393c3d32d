/*
 * Serializes with Json.NET using the ingestion settings built once per instance, which include the
 * event type discriminator converter.
 */
using Cydavio.Telemetry.Client.CSharp.Services.Default.NewtonsoftTools;
using Newtonsoft.Json;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default
{
  public class NewtonsoftJsonSerializer : IJsonSerializer
  {
    private readonly JsonSerializerSettings _settings;

    public NewtonsoftJsonSerializer()
    {
      _settings = new JsonSerializerSettings().ConfigureForIngestionAPI();
    }
    

    public string Serialize(object obj)
    {
      return JsonConvert.SerializeObject(obj, _settings);
    }
  }
}
