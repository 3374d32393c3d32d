/*
 * Applies the shared JSON settings for the ingestion API: DateTimeOffset date parsing with
 * round-trip time zones, omitted null values, camelCase property names and enums written as
 * strings.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Serialization;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default.NewtonsoftTools
{
  internal static class JsonSerializerSettingsExtensions
  {
    public static JsonSerializerSettings ConfigureForIngestionAPI(this JsonSerializerSettings @this,
      bool isInsideConverter = false)
    {
      @this.DateParseHandling = DateParseHandling.DateTimeOffset;
      @this.DateTimeZoneHandling = DateTimeZoneHandling.RoundtripKind;
      @this.NullValueHandling = NullValueHandling.Ignore;
      @this.ContractResolver = new DefaultContractResolver
      {
        NamingStrategy = new CamelCaseNamingStrategy()
      };
      // Replaces any converters already on the settings. The discriminator converter is added only
      // when the settings are not for use inside the converter itself.
      @this.Converters = new List<JsonConverter> {new StringEnumConverter()};
      if (!isInsideConverter) @this.Converters.Add(new EventDataTypeDiscriminatorJsonConverter());
      return @this;
    }
  }
}
