using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Results
{
    /// <summary>
    /// A class containing an attribute name and its value.
    /// </summary>
    [Serializable]
    public class SisAttribute
    {
        /// <summary>
        /// Gets or sets the attribute name.
        /// </summary>
        public string Key { get; set; }

        /// <summary>
        /// Gets or sets the attribute value.
        /// </summary>
        public string Value { get; set; }

        public static SisAttribute FromJProperty(JProperty property)
        {
            var value = GetValue(property.Value);
            return new SisAttribute { Key = property.Name, Value = value };
        }

        /// <summary>
        /// this code finds the "value" json and parses the value as a string
        /// </summary>
        private static string GetValue(JToken value)
        {
            JToken valueToken = value;
            if (value.Type == JTokenType.Object)
            {
                var children = value.Children();
                foreach (var child in children)
                {
                    if (child.Type == JTokenType.Property)
                    {
                        var childProperty = (JProperty)child;
                        valueToken = childProperty.Value;
                    }
                }
            }
            return valueToken.Value<string>();
        }
    }
}
