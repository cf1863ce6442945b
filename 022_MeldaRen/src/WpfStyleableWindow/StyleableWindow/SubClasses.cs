/*
 * Helpers for a custom-styled window. SystemMenuManager shows the window's native system menu at a
 * given point and forwards whichever command the user picks back to the window. WindowCloseCommand
 * is a command that closes the Window passed to it as its parameter.
 */
using System;
using System.Data.SqlClient;
using System.Net.NetworkInformation;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Threading;
using WpfStyleableWindow.StyleableWindow;

namespace WpfStyleableWindow.StyleableWindow
{
    public static class SystemMenuManager
    {
        public static void ShowMenu(Window targetWindow, Point menuLocation)
        {
            if (targetWindow == null)
            {
                throw new ArgumentNullException("TargetWindow is null.");
            }

            int menuX;

            int menuY;

            try
            {

                // Convert.ToInt32 rounds to the nearest integer, with halves going to the even
                // value (10.5 becomes 10). Values outside the int range throw, and the menu is
                // then placed at 0,0.
                menuX = Convert.ToInt32(menuLocation.X);

                menuY = Convert.ToInt32(menuLocation.Y);

            }

            catch (OverflowException)
            {

                menuX = 0;

                menuY = 0;

            }

            const uint TPM_RETURNCMD = 0x0100;

            const uint TPM_LEFTALIGN = 0x0000;

            const uint WM_SYSCOMMAND = 0x112;

            IntPtr hwnd = new WindowInteropHelper(targetWindow).Handle;

            // false returns the window's existing system menu rather than resetting it.
            IntPtr sysMenu = NativeMethods.GetSystemMenu(hwnd, false);

            uint trackFlags = TPM_LEFTALIGN | TPM_RETURNCMD;

            // TPM_RETURNCMD makes the call return the chosen item's command id instead of sending
            // it itself. The call returns 0 if the menu is dismissed.
            int cmd = NativeMethods.TrackPopupMenuEx(sysMenu, trackFlags, menuX, menuY, hwnd, IntPtr.Zero);

            // nothing was selected
            if (cmd == 0)
            {
                return;
            }

            // pass through the menu selection
            NativeMethods.PostMessage(hwnd, WM_SYSCOMMAND, new IntPtr(cmd), IntPtr.Zero);
        }
    }

    public class WindowCloseCommand : ICommand
    {
        public bool CanExecute(object parameter)
        {
            // Always runs, so CanExecuteChanged is never raised.
            return true;
        }
        public event EventHandler CanExecuteChanged;
        public void Execute(object parameter)
        {
            // A parameter that is null or not a Window is ignored.
            Window window = parameter as Window;
            if (window != null)
            {
                window.Close();
            }
        }
    }
}
