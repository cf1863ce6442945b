namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Results
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;

    /// <summary>
    /// Encapsulates constraints results for a constraint search.
    /// </summary>
    [Serializable]
    public class ConstraintSearchResults
    {
        /// <summary>
        /// Gets or sets the ID of the search.
        /// </summary>
        [JsonProperty("searchID")]
        public string SearchID { get; set; }

        /// <summary>
        /// Gets a the date and time of the search.
        /// </summary>
        [JsonIgnore]
        public DateTime SearchDateTime { get; set; }

        /// <summary>
        /// Gets a the date and time of the search in a serializable format.
        /// </summary>
        [JsonProperty("searchDateTime")]
        public string ProxySearchDateTime => this.SearchDateTime.ToString("yyyy-MM-ddTHH:mm:ss");

        /// <summary>
        /// Gets the constraint polygon ID.
        /// </summary>
        [JsonProperty("polygonID")]
        public string PolygonId { get; set; }

        /// <summary>
        /// Gets the WKT of the geometry search on.
        /// </summary>
        [JsonProperty("geometryWkt")]
        public string GeometryWkt { get; set; }

        /// <summary>
        /// Gets the GeoJSON of the geometry search on.
        /// </summary>
        [JsonProperty("geometryGeoJson")]
        public string GeometryGeoJson { get; set; }

        /// <summary>
        /// Gets the EPSG of the geometry search on.
        /// </summary>
        [JsonProperty("epsg")]
        public int Epsg { get; set; }

        /// <summary>
        /// Gets the number of constraint results in all of the layers in this search.
        /// </summary>
        [JsonProperty("totalFeatures")]
        public int TotalFeatures => this.Layers.Sum(layer => layer.Features.Count);

        /// <summary>
        /// Gets the constraint layer results.
        /// </summary>
        [JsonProperty("layers")]
        public List<LayerAttributes> Layers { get; set; } = new List<LayerAttributes>();

        /// <summary>
        /// Gets or sets the base64 encoded context image
        /// </summary>
        [JsonIgnore]
        public string ContextImage { get; set; }
    }
}
