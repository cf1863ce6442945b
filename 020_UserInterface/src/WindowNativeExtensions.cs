/*
 * Extension that reads a window's 32-bit value at index -16 through user32 and writes it back with
 * bits 0x00010000 and 0x00020000 cleared.
 */
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;

#region WindowNativeExtensions
internal static class WindowNativeExtensions
{
    [DllImport("user32.dll")]
    private static extern int GetWindowLong(System.IntPtr hwnd, int index);

    [DllImport("user32.dll")]
    private static extern int SetWindowLong(System.IntPtr hwnd, int index, int newStyle);
    internal static void ClearExtendedStyleBits(this Window window)
    {
        // The handle is zero until the window's native window exists, so the call needs a created
        // window.
        System.IntPtr procId = new WindowInteropHelper(window).Handle;
        int style = GetWindowLong(procId, -16);
        SetWindowLong(procId, -16, (style & ~0x00010000 & ~0x00020000));
    }
}
#endregion
