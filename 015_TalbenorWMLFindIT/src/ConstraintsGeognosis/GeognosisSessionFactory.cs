/*
 * Creates Geognosis sessions on the server and hands out SynchronousGeognosisSession wrappers for
 * them. CreateSession posts to sessions.json with SwdPath, pulls the id out of the response and
 * caches the wrapper by id. GetSession returns the cached wrapper, or a new wrapper that is not
 * cached when the id is unknown.
 */
using System;
using System.Collections.Generic;

namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    using System.Net;

    public class GeognosisSessionFactory
    {
        public GeognosisSessionFactory(string geognosisUrl, string swdPath)
        {
            GeognosisUrl = geognosisUrl;
            SwdPath = swdPath;
        }

        public string SwdPath { get; set; }
        public string GeognosisUrl { get; set; }
        public int TimeoutMilliseconds { get; set; }

        /// <summary>
        /// Keyed by session id; storing a session whose id is already present replaces the earlier
        /// entry.
        /// </summary>
        private Dictionary<string, IGeognosisSession> m_sessions = new Dictionary<string, IGeognosisSession>();

        protected virtual WebClient GetClient()
        {
            return new TimeoutSetterWebClient()
            {
                Timeout = TimeoutMilliseconds
            };
        }

        public virtual IGeognosisSession CreateSession()
        {
            var sessionId = InternalCreateSession();
            var session = new SynchronousGeognosisSession(GeognosisUrl,sessionId);
            StoreSession(session);
            
            return session;
        }

        private void StoreSession(IGeognosisSession session)
        {
            m_sessions[session.SessionId] = session;
        }

        public virtual IGeognosisSession GetSession(string sessionId)
        {
            return m_sessions.ContainsKey(sessionId) ? m_sessions[sessionId] : new SynchronousGeognosisSession(GeognosisUrl, sessionId);
        }

        protected virtual string InternalCreateSession()
        {
            using (var client = GetClient())
            {
                var query = $"{GeognosisUrl}/sessions.json?swd={SwdPath}";
                // UploadString without a method argument sends a POST with an empty body.
                var createSessionResult = client.UploadString(query, "");
                return ParseResponseForSessionId(createSessionResult);
            }
        }

        /// <summary>
        /// Takes the text between "sessions/" and the next ".json", where 9 is the length of
        /// "sessions/", so ".../sessions/abc.json" gives "abc". If "sessions/" is absent, IndexOf
        /// returns -1 and the second IndexOf throws ArgumentOutOfRangeException.
        /// </summary>
        private string ParseResponseForSessionId(string response)
        {
            var sessionIdStart = response.IndexOf("sessions/", StringComparison.Ordinal);
            var sessionIdEnd = response.IndexOf(".json", sessionIdStart, StringComparison.Ordinal);
            return response.Substring(sessionIdStart + 9, sessionIdEnd - (sessionIdStart + 9));
        }
    }
}
