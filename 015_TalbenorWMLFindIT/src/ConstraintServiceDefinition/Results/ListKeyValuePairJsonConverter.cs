namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Results
{
    using System.Linq;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Converts a list of key/ value pairs to an array of single-property objects
    /// e.g. [{"name": "fred"}] rather than [{Key:"name", Value:"fred"}] from standard converter
    /// </summary>
    public class ListKeyValuePairJsonConverter : JsonConverter
    {
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            var list = (List<KeyValuePair<string, object>>)value;

            writer.WriteStartArray();

            foreach (var pair in list)
            {
                writer.WriteStartObject();
                writer.WritePropertyName(pair.Key);
                writer.WriteValue(pair.Value);
                writer.WriteEndObject();
            }

            writer.WriteEndArray();
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            throw new NotSupportedException();
        }

        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(List<KeyValuePair<string, object>>);
        }
    }
}
