/*
 * Downloads the raw schema JSON for one item of one overlay in a session. The overlay, server and
 * session are fixed at construction, so one instance serves many item ids. Each call opens and
 * disposes its own client with the configured timeout and places itemId into the URL path as
 * given.
 */
using System.Net;

namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    public class ItemSchemaGetter
    {
        public ItemSchemaGetter(int overlayIndex, string geognosisUrl, string sessionId, int timeoutMilliseconds)
        {
            OverlayIndex = overlayIndex;
            GeognosisUrl = geognosisUrl;
            SessionId = sessionId;
            TimeoutMilliseconds = timeoutMilliseconds;
        }

        public int TimeoutMilliseconds { get; set; }

        public int OverlayIndex { get; set; }
        public string GeognosisUrl { get; set; }
        public string SessionId { get; set; }

        private string GetQuery(string itemId)
        {
            return $"{GeognosisUrl}/Sessions/{SessionId}/Map/Overlays/{OverlayIndex}/Items/{itemId}/Schema.json";
        }

        public string GetItemSchema(string itemId)
        {
            using (var client = GetClient())
            {
                var query = GetQuery(itemId);
                return client.DownloadString(query);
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
