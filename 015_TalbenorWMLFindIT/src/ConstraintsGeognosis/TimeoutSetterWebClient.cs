/*
 * Applies Timeout, in milliseconds, to every WebRequest that this WebClient creates.
 */
using System.Net;

namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    public class TimeoutSetterWebClient : WebClient
    {
        public int Timeout { get; set; }

        protected override WebRequest GetWebRequest(System.Uri uri)
        {
            var w = base.GetWebRequest(uri);
            if (w != null) w.Timeout = Timeout;
            return w;
        }
    }
}
