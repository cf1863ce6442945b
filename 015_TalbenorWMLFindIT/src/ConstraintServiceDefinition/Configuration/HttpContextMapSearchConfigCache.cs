/*
 * Keeps map search configurations in ASP.NET application state, which all requests of the
 * application share. It needs a current HttpContext.
 */
using System.Web;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    public class HttpContextMapSearchConfigCache : ICache<MapSearchConfig>
    {
        public void Save(string id, MapSearchConfig input)
        {
            HttpContext.Current.Application[id] = input;
        }

        public MapSearchConfig Retrieve(string id)
        {
            return (MapSearchConfig)HttpContext.Current.Application[id];
        }
    }
}
