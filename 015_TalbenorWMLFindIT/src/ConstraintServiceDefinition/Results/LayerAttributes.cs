namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Results
{
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;

    /// <summary>
    /// Layer attributes holds information about a given layer
    /// </summary>
    [System.Serializable]
    public class LayerAttributes
    {
        /// <summary>
        /// Gets the name of the constraint layer.
        /// </summary>
        [JsonProperty("layerName")]
        public string LayerName { get; set; }

        /// <summary>
        /// Gets the features of the constraint layer.
        /// </summary>
        [JsonProperty("features")]
        public List<FeatureAttributes> Features { get; set; } = new List<FeatureAttributes>();

        /// <summary>
        /// Gets the first attribute of the result.
        /// </summary>
        public SisAttribute GetIdentifyingAttribute()
        {
            return this.Features?.FirstOrDefault()?.GetIdentifyingAttribute();
        }

        /// <summary>
        /// Gets the number of attributes of the first feature in the layer.
        /// </summary>
        public int GetFeatureSize()
        {
            var feature = this.Features.FirstOrDefault();
            return feature?.Attributes.Count ?? 0;
        }

        public int TotalAttributes => this.Features.Sum(feature => feature.Attributes.Count);

        public IEnumerable<IEnumerable<FeatureAttributes>> GetChunked(int chunksize, int attributesToSkip = 0)
        {
            List<FeatureAttributes> chunk = new List<FeatureAttributes>();
            foreach (FeatureAttributes feature in this.Features.Skip(attributesToSkip))
            {
                chunk.Add(feature);

                if (chunk.Count == chunksize)
                {
                    yield return chunk;
                    chunk = new List<FeatureAttributes>();
                }
            }

            if (chunk.Count > 0)
            {
                yield return chunk;
            }
        }
    }
}
