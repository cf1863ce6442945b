namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    /// <summary>
    /// session information to allow connection to GeognoSIS
    /// </summary>
    public interface IGeognosisSession
    {
        /// <summary>
        /// Exposed read-only, so callers cannot replace the session id.
        /// </summary>
        string SessionId { get; }

        void Ping();
    }
}
