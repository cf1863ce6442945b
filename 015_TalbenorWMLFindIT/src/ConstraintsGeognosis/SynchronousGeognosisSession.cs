/*
 * Identifies one server session by URL and id. Ping sends a GET for the session's Map.json and
 * discards the body, so the request itself is its only use. The default timeout is 120000 ms, or
 * two minutes.
 */
using System.Net;


namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    public class SynchronousGeognosisSession : IGeognosisSession
    {
        public string SessionId { get; }
        public string GeognosisUrl { get; }
        public int TimeoutMilliseconds { get; set; } = 120000;

        public SynchronousGeognosisSession(string geognosisUrl, string sessionId)
        {
            GeognosisUrl = geognosisUrl;
            SessionId = sessionId;
        }

        public void Ping()
        {
            using (var client = GetClient())
            {
                var updateSessionQuery = $"{GeognosisUrl}sessions/{SessionId}/Map.json?";
                client.DownloadString(updateSessionQuery);
            }
        }

        protected virtual WebClient GetClient()
        {
            return new TimeoutSetterWebClient()
            {
                Timeout = TimeoutMilliseconds
            };
        }
    }
}
