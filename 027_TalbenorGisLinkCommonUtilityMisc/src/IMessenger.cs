using System;

namespace Talbenor.GisLink.Common.Utility.Misc
{
    /// <summary>
    /// Interface of an object that allows string messages to be sent to deeper parts
    /// </summary>
    public interface IMessenger
    {
        /// <summary>
        /// EventHandler&lt;string&gt; compiles only from .NET 4.5, which dropped the EventArgs
        /// constraint.
        /// </summary>
        event EventHandler<string> Message;
        void SendMessage(string message);
        bool MessagingEnabled { get; set; }
    }
}
