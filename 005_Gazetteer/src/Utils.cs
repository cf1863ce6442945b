using System;
using System.Linq;
using System.Windows;
using System.Windows.Interop;

namespace Gazetteer
{
    class Utils
    {
        /// <summary>
        /// Closes each open window whose handle is the one a page captured when it was built.
        /// </summary>
        public static void CloseWindowWithPointer(IntPtr pointer)
        {
            try
            {
                foreach (Window window in Application.Current.Windows.OfType<Window>())
                {
                    var interopHelper = new WindowInteropHelper(window);

                    if (interopHelper.Handle == pointer) window.Close();
                }
            }
            catch { } // squelch errors
        }

        /// <summary>
        /// Closes the active window, the wizard that holds the calling page.
        /// </summary>
        public static void CloseWindow()
        {
            try
            {
                foreach (Window window in Application.Current.Windows.OfType<Window>())
                {
                    if (window.IsActive) window.Close();
                }
            }
            catch { } // squelch errors
        }

        public static void ActivateWindow(IntPtr pointer)
        {
            try
            {
                foreach (Window window in Application.Current.Windows.OfType<Window>())
                {
                    var interopHelper = new WindowInteropHelper(window);

                    if (interopHelper.Handle == pointer) window.Activate();
                }
            }
            catch { } // squelch errors
        }

        public static String GetFolderFromFileName(String FileName)
        {
            if (FileName.LastIndexOf('\\') <= 1)
            {
                return ""; // Path and either current directory or root of this drive
            }
            else
            {
                return FileName.Substring(0, FileName.LastIndexOf("\\"));
            }
        }

        /// <summary>
        /// Runs a message box that the caller writes as a lambda. The WPF call then sits in the
        /// lambda's own method, so a data class that reports through it still runs where WPF does
        /// not load (Mono), and only showing the message fails there.
        /// </summary>
        public static void Show(Action messageBox)
        {
            messageBox();
        }
    }
}
