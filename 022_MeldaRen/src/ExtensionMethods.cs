using System.Windows;
using System.Windows.Threading;

namespace MeldaRen
{
    /// <summary>
    /// Provides a range of helper methods that can be used to extend existing
    /// .NET framework objects.
    /// </summary>
    public static class ExtensionMethods
    {
        /// <summary>
        /// Shared no-op body; dispatching it at ContextIdle makes Invoke return only after pending
        /// layout and render work queued at higher priority has run.
        /// </summary>
        private static System.Action emptyDelegate = delegate() { };

        /// <summary>
        /// Forces the <see cref="UIElement">UI element</see> to refresh.
        /// </summary>
        /// <param name="uiElement">The UI element to refresh.</param>
        public static void Refresh(this UIElement uiElement)
        {
            // Blocks the caller until the dispatcher reaches ContextIdle, so the element has
            // redrawn before this returns.
            uiElement.Dispatcher.Invoke(DispatcherPriority.ContextIdle, emptyDelegate);
        }
    }
}
