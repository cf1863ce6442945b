/*
 * Finds which map overlays in a Geognosis session are marked for constraint searching, then
 * queries those overlays for features that intersect a supplied GeoJSON geometry and gathers the
 * hits into a ConstraintSearchResults. Callers set GeognosisUrl, SessionId, TimeoutMilliseconds,
 * ConstraintsPropertyName and SearchEnabledPredicate first, because every URL and filter is built
 * from them. GetConstraintSearchOverlayIndices lists the overlays and reads one property map for
 * each. GetConstraintsResultsFromOverlays then, for each chosen index, sends a status update,
 * reads the overlay name and downloads its features. Each HTTP call opens and disposes its own
 * client, so no connection is shared between calls.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Linq;
using System.Text.RegularExpressions;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using Talbenor.WML.WebServices;
using Talbenor.WML.WebServices.Drawing;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    public class ConstraintsGeognosisClient : IConstraintsGeognosisClient
    {
        public string ConstraintsPropertyName { get; set; }
        /// <summary>
        /// Receives the integer value of ConstraintsPropertyName and returns true to include the
        /// overlay; it is called without a null check, so it must be set before searching.
        /// </summary>
        public Predicate<int> SearchEnabledPredicate { get; set; }

        public string SessionId { get; set; }
        public string GeognosisUrl { get; set; }
        public int TimeoutMilliseconds { get; set; }

        /// <summary>
        /// Makes one request for the overlay list and one properties request per overlay. An
        /// overlay is kept only if its map has the property and the predicate accepts the value.
        /// For example, with indices 1, 2 and 3, where 2 lacks the property and the predicate
        /// rejects 3, the result is just 1.
        /// </summary>
        public IReadOnlyCollection<int> GetConstraintSearchOverlayIndices()
        {
            var overlayIndices = GetOverlayIndices();
            var overlayPropertyMaps = overlayIndices.Select(GetOverlayPropertyMap).ToList();
            var searchableOverlays = overlayPropertyMaps.Where(propertyMap => propertyMap
                    .PropertyExists(ConstraintsPropertyName))
                .Where(propertyMap => SearchEnabledPredicate(propertyMap.GetValue<int>(ConstraintsPropertyName))).ToList();
            return searchableOverlays.Select(propertyMap => propertyMap.OverlayIndex).ToList();
        }

        private IEnumerable<int> GetOverlayIndices()
        {
            using (var client = GetClient())
            {
                var requestUrl = BuildOverlayIndexGetUrl();
                var overlaysResponse = client.DownloadString(requestUrl);
                return GetOverlaysFromResponse(overlaysResponse);
            }
        }

        /// <summary>
        /// Expects "Data" to be an array of label strings, and the first run of digits in each
        /// label becomes the index: "Overlay 12" gives 12 and "a3b7" gives 3. A label without
        /// digits yields an empty match, and int.Parse throws FormatException.
        /// </summary>
        private IEnumerable<int> GetOverlaysFromResponse(string overlaysResponse)
        {
            var overlays = new List<int>();
            const string digitsOnlyPattern = @"\d+";
            var jsonObject = JObject.Parse(overlaysResponse);
            var jsonArray = (JArray)jsonObject["Data"];
            overlays.AddRange(
                jsonArray.Select(overlayLabel => Regex.Match(overlayLabel.Value<string>(), digitsOnlyPattern).Value)
                    .Select(int.Parse));
            // Sorting puts the per-overlay requests and the returned indices in ascending numeric
            // order, whatever order the server used.
            overlays.Sort();
            return overlays;
        }

        private string BuildOverlayIndexGetUrl()
        {
            return $"{GeognosisUrl}/Sessions/{SessionId}/Map/Overlays.json?n=500";
        }

        private PropertyMap GetOverlayPropertyMap(int index)
        {
            var jsonResponse = GetOverlayPropertiesJson(index);
            var propertyMapBuilder = GetConstraintsPropertyMapBuilder(index);
            return propertyMapBuilder.Build(jsonResponse);
        }

        private string GetOverlayPropertiesJson(int index)
        {
            string propertiesJson;
            using (var client = GetClient())
            {
                var requestUrl = BuildOverlayPropertiesUrl(index);
                propertiesJson = client.DownloadString(requestUrl);
            }

            return propertiesJson;
        }

        private string BuildOverlayPropertiesUrl(int index)
        {
            return $"{GeognosisUrl}/Sessions/{SessionId}/Map/Overlays/{index}/Properties.json";
        }

        /// <summary>
        /// Each call returns a new client with the current TimeoutMilliseconds, and callers dispose
        /// it with using; overriding supplies a different WebClient.
        /// </summary>
        protected virtual WebClient GetClient()
        {
            return new TimeoutSetterWebClient()
            {
                Timeout = TimeoutMilliseconds
            };
        }

        public virtual PropertyMapBuilder GetConstraintsPropertyMapBuilder(int index)
        {
            var propertyMapBuilder = new PropertyMapBuilder(index);
            propertyMapBuilder.AddFilter<int>(ConstraintsPropertyName);
            return propertyMapBuilder;
        }


        /// <summary>
        /// The result header is made once, with a new GUID, the SRID parsed from epsg and the local
        /// time. An overlay with no matching features returns null and adds no layer, so Layers can
        /// be empty. An exception from any request propagates, and the partial results are lost.
        /// </summary>
        public ConstraintSearchResults GetConstraintsResultsFromOverlays(IReadOnlyCollection<int> searchOverlayIndices,
            string geoJson, string epsg, string bbox)
        {
            var sqlServerSrid = ConvertOpenLayersEpsgToSqlServerSrid(epsg);

            var results = new ConstraintSearchResults()
            {
                SearchID = Guid.NewGuid().ToString(),
                Epsg = sqlServerSrid,
                GeometryGeoJson = geoJson,
                SearchDateTime = GetSearchTime()
            };

            foreach (var overlayIndex in searchOverlayIndices)
            {
                SetOverlayStatus(overlayIndex, 2);

                var overlayResults = SearchOverlayForConstraints(overlayIndex, geoJson, epsg, bbox);
                if (overlayResults != null)
                {
                    results.Layers.Add(overlayResults);
                }
            }

            return results;
        }

        /// <summary>
        /// Keeps the first run of digits, so "EPSG:27700" becomes 27700; a string with no digits
        /// makes int.Parse throw FormatException.
        /// </summary>
        private int ConvertOpenLayersEpsgToSqlServerSrid(string epsg)
        {
            const string digitsOnlyPattern = @"\d+";
            return int.Parse(Regex.Match(epsg, digitsOnlyPattern).Value);
        }

        /// <summary>
        /// Makes two GETs, one for the display name and one for the features that match the
        /// intersects filter. It returns null when nothing matched.
        /// </summary>
        private LayerAttributes SearchOverlayForConstraints(int overlayIndex, string geoJson, string epsg, string bbox)
        {
            LayerAttributes results;

            var overlayName = GetOverlayName(overlayIndex);

            var intersectsExpression = BuildIntersectsExpression(geoJson, epsg);

            var query = BuildConstraintsQuery(overlayIndex, intersectsExpression, epsg, bbox);
            using (var client = GetClient())
            {
                var result = client.DownloadString(query);
                results = CreateLayerAttributesFromResult(overlayName, overlayIndex, result);
            }
            return results;
        }

        private void SetOverlayStatus(int overlayIndex, int status)
        {
            // Doubled braces in the interpolated string are literal braces, so the body is a JSON
            // object whose PropertyMap holds one entry set to status.
            var queryParams = $"{{\"PropertyMap\":{{\"_status&\": {status} }} }}";
            var setOverlayStatusQuery =
                $"{GeognosisUrl}/Sessions/{SessionId}/Map/Overlays/{overlayIndex}/Properties.json";

            using (var client = GetClient())
            {
                client.Headers.Add(HttpRequestHeader.ContentType, "application/json");
                client.UploadString(setOverlayStatusQuery, "PATCH", queryParams);
            }
        }

        public string GetOverlayName(int overlayIndex)
        {
            using (var client = GetClient())
            {
                var overlayNameUrl =
                    $"{GeognosisUrl}/Sessions/{SessionId}/Map/Overlays/{overlayIndex}/Properties.json";
                var overlayNameResult = client.DownloadString(overlayNameUrl);
                var propertyMapBuilder = new PropertyMapBuilder(overlayIndex);
                propertyMapBuilder.AddFilter<string>("_name$");
                var overlayProperties = propertyMapBuilder.Build(overlayNameResult);
                return overlayProperties.GetValue<string>("_name$");
            }
        }

        /// <summary>
        /// The layer is created on the first feature, so an empty features list returns null.
        /// Geometry is serialised back to a GeoJSON string, and null property values become empty
        /// strings.
        /// </summary>
        private LayerAttributes CreateLayerAttributesFromResult(string overlayName, int overlay, string result)
        {
            LayerAttributes results = null;

            var layers = JsonConvert.DeserializeObject<FeatureCollection>(result);
            foreach (var feature in layers.features)
            {
                if (results == null)
                {
                    results = new LayerAttributes();
                }

                var featureAttributes = new FeatureAttributes
                {
                    geojson = JsonConvert.SerializeObject(feature.geometry)
                };

                foreach (var att in (Dictionary<string, object>)feature.properties)
                {
                    var sisAttribute = new SisAttribute();
                    sisAttribute.Key = att.Key;
                    sisAttribute.Value = att.Value != null ? att.Value.ToString() : string.Empty;
                    featureAttributes.AddAttribute(sisAttribute);
                }

                results.Features.Add(featureAttributes);
            }

            if (results != null) results.LayerName = overlayName;

            return results;
        }

        /// <summary>
        /// Returns the text between "Items/" and the next ".json", so ".../Items/42.json" gives
        /// "42"; a null fragment returns null.
        /// </summary>
        private string GetItemIdFromFragment(string itemIdFragment)
        {
            string itemId = null;
            const string startToken = "Items/";
            const string endToken = ".json";
            if (itemIdFragment != null)
            {
                var startIndex = itemIdFragment.IndexOf(startToken, StringComparison.InvariantCulture) +
                                 startToken.Length;
                var endIndex = itemIdFragment.IndexOf(endToken, startIndex, StringComparison.InvariantCulture);
                itemId = itemIdFragment.Substring(startIndex, endIndex - startIndex);
            }

            return itemId;
        }

        private string BuildConstraintsQuery(int overlay, string expression, string epsg, string bbox)
        {
            return
                $"{GeognosisUrl}/Sessions/{SessionId}/Map/Overlays/{overlay}/Features.geojson?f={WebUtility.UrlEncode(expression)}&CRS={WebUtility.UrlEncode(epsg)}&BBOX={WebUtility.UrlEncode(bbox)}&n=20000&start=0";
        }

        /// <summary>
        /// Single quotes in the GeoJSON are doubled to keep it inside its single-quoted literal,
        /// and double quotes in the EPSG code are doubled for its double-quoted literal. A null
        /// input becomes an empty literal.
        /// </summary>
        private string BuildIntersectsExpression(string geoJson, string epsg)
        {
            var escapedGeoJson = geoJson?.Replace("'", "''");
            var escapedEpsg = epsg?.Replace("\"", "\"\"");
            return $"ST_Intersects(geometry, ST_GeomFromGeoJSON('{escapedGeoJson}', \"{escapedEpsg}\"))";
        }

        private DateTime GetSearchTime()
        {
            return System.DateTime.Now;
        }
    }
}
