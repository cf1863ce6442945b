/*
 * Stores and fetches the service configuration in ASP.NET application state, which every request
 * of the application shares. It needs a current HttpContext.
 */
using System.Web;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    public class HttpContextConstraintConfigCache : ICache<ConstraintServiceConfig>
    {
        public void Save(string id, ConstraintServiceConfig input)
        {
            HttpContext.Current.Application[id] = input;
        }

        public ConstraintServiceConfig Retrieve(string id)
        {
            // Returns null when nothing has been saved under the key.
            return (ConstraintServiceConfig)HttpContext.Current.Application[id];
        }
    }
}
