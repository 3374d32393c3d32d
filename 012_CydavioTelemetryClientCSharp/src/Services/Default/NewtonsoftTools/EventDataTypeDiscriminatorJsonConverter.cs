/*
 * Json.NET converter that claims the five event data types listed in EventTypes, for writing only.
 * Because CanRead is false, Json.NET does not call ReadJson.
 */
using System;
using System.Linq;
using Cydavio.Telemetry.DataContracts.Events;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default.NewtonsoftTools
{
  public partial class EventDataTypeDiscriminatorJsonConverter : JsonConverter
  {
    public static readonly Type[] EventTypes = new[]
    {
      typeof(SessionStarted),
      typeof(SessionUpdated),
      typeof(SessionEnded),
      typeof(Usage), 
      typeof(Error)
    };
    
    /// <summary>
    /// Built with isInsideConverter set to true, so these settings lack this converter, and an
    /// event serialized with them is not routed back here.
    /// </summary>
    private static readonly JsonSerializerSettings _settings = new JsonSerializerSettings().ConfigureForIngestionAPI(true); // important - prevents stack overflow!
    
    public override bool CanRead => false;

    public override bool CanConvert(Type objectType)
    {
      return EventTypes.Contains(objectType);
    }

    /// <inheritdoc />
    public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
    {
      throw new NotSupportedException("read action not supported and disabled via CanRead == false");
    }
  }
}
