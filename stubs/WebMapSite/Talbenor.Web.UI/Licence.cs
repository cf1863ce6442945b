// Stand-in for the site's licence check: it asks the licence library (004), whose licence server
// stand-in always refuses.
using System;
using Talbenor.Licencing;

namespace Talbenor.Web.UI
{
    internal static class SiteLicence
    {
        /// <summary>True only when the licence library grants the feature; any failure refuses.</summary>
        public static bool IsLicenced(string feature, string version)
        {
            try
            {
                return TalbenorLicChecker.IsLicensed(new FeatureLicence(feature, version), true) == LicCheckResultEnum.IsLicensed;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
