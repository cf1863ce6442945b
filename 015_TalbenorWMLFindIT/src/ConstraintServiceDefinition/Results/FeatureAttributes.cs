/*
 * Holds one feature's attributes as an ordered list plus its GeoJSON. The first attribute is the
 * identifying one and the rest are details. GetChunked splits the attributes left after a skip
 * count into consecutive groups and yields each group lazily as it fills.
 */
namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Results
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;

    /// <summary>
    /// A container contains the information about the geometric area of constraints
    /// </summary>
    [Serializable]
    public class FeatureAttributes
    {
        [JsonProperty("attributes")]
        public List<SisAttribute> Attributes { get; set; } = new List<SisAttribute>();

        [JsonProperty("geojson")]
        public string geojson { get; set; }

        /// <summary>
        /// Gets the headline attribute (the first).
        /// </summary>
        /// <returns>GetIdentifyingAttribute.</returns>
        public SisAttribute GetIdentifyingAttribute()
        {
            // Returns null when the feature has no attributes.
            return this.Attributes.FirstOrDefault();
        }

        public IEnumerable<SisAttribute> GetNonIdentifyingAttributes()
        {
            return this.Attributes.Skip(1);
        }

        public IEnumerable<IEnumerable<SisAttribute>> GetChunked(int chunksize, int attributesToSkip)
        {
            List<SisAttribute> chunk = new List<SisAttribute>();
            // Example: five attributes, chunksize 2, skip 1 gives two groups of two.
            foreach (SisAttribute attribute in this.Attributes.Skip(attributesToSkip))
            {
                chunk.Add(attribute);

                // Count is at least 1 here, so a chunksize of zero or less never matches and every
                // attribute lands in the final chunk.
                if (chunk.Count == chunksize)
                {
                    yield return chunk;
                    // A fresh list replaces the yielded one instead of clearing it, because the
                    // caller still holds the yielded chunk.
                    chunk = new List<SisAttribute>();
                }
            }

            if (chunk.Count > 0)
            {
                yield return chunk;
            }
        }

        public void AddAttribute(SisAttribute attribute)
        {
            this.Attributes.Add(attribute);
        }
    }
}
