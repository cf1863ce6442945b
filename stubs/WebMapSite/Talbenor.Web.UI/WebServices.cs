// Stand-in for the site's web-service library (Talbenor.WML.WebServices): the base of its ASMX
// services and the GeoJSON feature collection they read.
using System.Collections.Generic;
using System.Web.Services;

namespace Talbenor.WML.WebServices
{
    /// <summary>Base of the site's web services: the licence check and the text of a refusal.</summary>
    public class WebServiceBase : WebService
    {
        public string UnlicencedText { get; set; }

        public bool IsLicenced(string feature, string version) => Talbenor.Web.UI.SiteLicence.IsLicenced(feature, version);
    }
}

namespace Talbenor.WML.WebServices.Drawing
{
    /// <summary>A GeoJSON FeatureCollection.</summary>
    public class FeatureCollection
    {
        public string type { get; set; } = "FeatureCollection";
        public List<Feature> features { get; set; } = new List<Feature>();
    }

    /// <summary>A GeoJSON Feature: its geometry as read, its properties by name.</summary>
    public class Feature
    {
        public string type { get; set; } = "Feature";
        public object geometry { get; set; }
        public Dictionary<string, object> properties { get; set; } = new Dictionary<string, object>();
    }
}
