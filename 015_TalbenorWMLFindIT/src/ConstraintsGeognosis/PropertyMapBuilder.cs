/*
 * Turns a Geognosis properties response into a PropertyMap that holds only the properties
 * registered with AddFilter, each converted to its registered type. A caller constructs it with an
 * overlay index, adds filters and calls Build. Converters maps each supported type to a conversion
 * function, and because it is public, more types can be added.
 */
namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    using System;
    using Newtonsoft.Json.Linq;
    using System.Collections.Generic;

    public class PropertyMapBuilder
    {
        private PropertyMap m_propertyMap;
        /// <summary>
        /// Maps a property name to its target type; adding the same name twice throws
        /// ArgumentException.
        /// </summary>
        public IDictionary<string, Type> PropertyFilters;
        
        public PropertyMapBuilder(int overlayIndex)
        {
            m_propertyMap = new PropertyMap
            {
                OverlayIndex = overlayIndex
            };

            PropertyFilters = new Dictionary<string, Type>();

            Converters = new Dictionary<Type, Func<JToken, object>>()
            {
                {typeof(string), ConvertToString},
                {typeof(int), ConvertToInt},
                {typeof(float), ConvertToFloat},
                {typeof(JToken), ConvertFromJToken}
            };
        }

        public void Clear()
        {
            m_propertyMap = new PropertyMap();
            PropertyFilters = new Dictionary<string, Type>();
        }

        public void AddFilter<T>(string propertyName)
        {
            PropertyFilters.Add(propertyName, typeof(T));
        }

        /// <summary>
        /// Reads Data.PropertyMap and skips every property without a filter. Each call adds into
        /// the same map, so a second Build for the same names hits a duplicate key unless Clear
        /// runs in between.
        /// </summary>
        public PropertyMap Build(string propertiesRequestResponseJson)
        {
            try
            {
                var jsonObject = JObject.Parse(propertiesRequestResponseJson);
                var propertiesToken = jsonObject["Data"]["PropertyMap"];
                foreach (var propertyToken in propertiesToken.Children<JProperty>())
                {

                    var propertyName = propertyToken.Name;

                    if (!PropertyFilters.ContainsKey(propertyName))
                    {
                        // skip any properties that aren't in our set.
                        continue;
                    }

                    var type = PropertyFilters[propertyName];

                    var converter = GetConverterForType(type);
                    var convertedValue = converter(propertyToken.Value);

                    m_propertyMap.Add(propertyName, convertedValue);
                }

                return m_propertyMap;
            }
            catch (UnrecognisedSisTypeException)
            {
                // Rethrown unchanged so callers can tell an unsupported type apart from a bad
                // response.
                throw;
            }
            catch (Exception e)
            {
                // Wraps any other failure, such as malformed JSON, a missing Data or PropertyMap
                // member, a value that cannot convert or a duplicate key.
                throw new GeognosisClientException("Unable to parse PropertyMap response.", e);
            }
        }

        /// <summary>
        /// A type with no entry makes the dictionary lookup throw KeyNotFoundException, which is
        /// reported as UnrecognisedSisTypeException naming that type.
        /// </summary>
        private Func<JToken, object> GetConverterForType(Type type)
        {
            try
            {
                return Converters[type];
            }
            catch (Exception e)
            {
                throw new UnrecognisedSisTypeException($"{this} does not recognise {type}", e);
            }
        }
        
        public Dictionary<Type, Func<JToken, object>> Converters { get; set; }

        /// <summary>
        /// Returns the token's JSON text, so a JToken filter yields objects and arrays as strings.
        /// </summary>
        private object ConvertFromJToken(JToken value)
        {
            return value.ToString();
        }

        private object ConvertToString(JToken value)
        {
            return value.Value<string>();
        }

        private object ConvertToInt(JToken value)
        {
            return value.Value<int>();
        }

        private object ConvertToFloat(JToken value)
        {
            return value.Value<float>();
        }
    }
}
