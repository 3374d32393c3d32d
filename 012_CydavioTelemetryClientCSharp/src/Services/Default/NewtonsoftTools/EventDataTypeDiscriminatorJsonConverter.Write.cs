using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default.NewtonsoftTools
{
  public partial class EventDataTypeDiscriminatorJsonConverter
  {
    /// <summary>
    /// Name of the property that tells the ingestion API which event type the payload holds.
    /// </summary>
    public const string TypePropertyName = "$type";

    /// <summary>
    /// Writes the payload with its own settings and puts the event type name first, e.g.
    /// {"$type":"Usage","sessionId":...}.
    /// </summary>
    public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
    {
      var json = JObject.FromObject(value, JsonSerializer.Create(_settings));
      json.AddFirst(new JProperty(TypePropertyName, value.GetType().Name));
      json.WriteTo(writer);
    }
  }
}
