/*
 * Keeps DocX templates in the current HTTP session under a string id, and when there is no session
 * it does nothing and Retrieve returns null.
 */
using System.Web;
using Xceed.Words.NET;

namespace Talbenor.WML.FindIT.Templating
{
    public class SessionTemplateCache : ITemplateCache
    {
        public DocX Retrieve(string id)
        {
            return (DocX)HttpContext.Current.Session?[id];
        }

        public void Save(string id, DocX template)
        {
            // With no session the template is silently dropped.
            if (HttpContext.Current.Session != null)
                HttpContext.Current.Session[id] = template;
        }

        public void Remove(string id)
        {
            HttpContext.Current.Session?.Remove(id);
        }
    }
}
