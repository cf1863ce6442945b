/*
 * Holds overlay property values keyed by name, along with the index of the overlay they came from.
 * Add throws ArgumentException on a repeated key. GetValue and PropertyValid throw
 * KeyNotFoundException for a missing name. Their casts unbox, so the requested type must match the
 * stored type exactly: an int read as long throws InvalidCastException.
 */
namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    public class PropertyMap : IEnumerable<KeyValuePair<string,object>>
    {
        private Dictionary<string, object> m_propertyMap = new Dictionary<string, object>();
        public int OverlayIndex { get; set; }

        public bool PropertyExists(string propertyName)
        {
            return m_propertyMap.ContainsKey(propertyName);
        }

        public bool PropertyValid<T>(string propertyName, Predicate<T> validityPredicate)
        {
            var propertyValue = (T)m_propertyMap[propertyName];
            return validityPredicate(propertyValue);
        }

        public TResult GetValue<TResult>(string propertyName)
        {
            var propertyValue = m_propertyMap[propertyName];
            return (TResult)propertyValue;
        }

        public void Add<T>(string key, T value)
        {
            m_propertyMap.Add(key, value);
        }

        public IEnumerator<KeyValuePair<string, object>> GetEnumerator()
        {
            return m_propertyMap.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
