/*
 * Forces a WPF element's pending dispatcher work to run.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

namespace Talbenor.WorkloadModeller.UserInterface
{
    public static class ExtensionMethods
    {
        private static Action EmptyDelegate = delegate { };

        public static void Refresh(this UIElement uiElement)
        {
            // Invoke blocks until this no-op runs, which happens only after queued higher-priority
            // work such as rendering.
            uiElement.Dispatcher.Invoke(DispatcherPriority.ContextIdle, EmptyDelegate);
        }
    }
}
