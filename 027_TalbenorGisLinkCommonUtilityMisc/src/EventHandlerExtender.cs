using System;

namespace Talbenor.GisLink.Common.Utility.Misc
{
    /// <summary>
    /// Raises an event only when it has subscribers, so an event nobody observes is no error.
    /// </summary>
    public static class EventHandlerExtender
    {
        public static void SafeInvoke(this EventHandler handler, object sender)
        {
            handler?.Invoke(sender, EventArgs.Empty);
        }

        public static void SafeInvoke<TEventArgs>(this EventHandler<TEventArgs> handler, object sender, TEventArgs e)
        {
            handler?.Invoke(sender, e);
        }
    }
}
