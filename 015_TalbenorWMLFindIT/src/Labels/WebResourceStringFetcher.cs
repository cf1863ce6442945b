/*
 * Adapts ILabelFetcher to resource strings. Every lookup passes ResourceBase and the label key to
 * Utilities.GetResourceString, and GetOrDefault also passes a fallback value.
 */
using Talbenor.WML.FindIT.Labels.Interfaces;
using System.Resources;
using System.Web.UI.WebControls;
using Talbenor.Web.UI.Common.Util;

namespace Talbenor.WML.FindIT.Labels
{
    public class WebResourceStringFetcher : ILabelFetcher
    {
        public WebResourceStringFetcher(string resourceBase)
        {
            ResourceBase = resourceBase;
        }

        /// <summary>
        /// Settable after construction; later lookups use the new base.
        /// </summary>
        public string ResourceBase { get; set; }

        public string Get(string labelId)
        {
            return Utilities.GetResourceString(ResourceBase, labelId);
        }

        public string GetOrDefault(string labelId, string defaultValue)
        {
            return Utilities.GetResourceString(ResourceBase, labelId, defaultValue);
        }
    }
}
