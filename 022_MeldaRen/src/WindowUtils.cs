/*
 * Static helpers for window handling, path splitting and small calculations. The pages use them to
 * close a window by its native handle and to split a profile path into folder and file name for
 * file dialogs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Interop;

internal sealed class WindowUtils
{
    public WindowUtils()
    {
    }

    /// <summary>
    /// Compares each open WPF window's native handle with the given one and closes every match; any
    /// exception, including one from a missing Application.Current, is swallowed.
    /// </summary>
    public static void CloseWindowByHandle(IntPtr handle)
    {
        try
        {
            foreach (Window window in Application.Current.Windows.OfType<Window>())
            {
                if (new WindowInteropHelper(window).Handle == handle)
                {
                    window.Close();
                }
            }
        }
        catch
        {
        }
    }

    public static void ActivateWindowByHandle(IntPtr handle)
    {
        try
        {
            foreach (Window window in Application.Current.Windows.OfType<Window>())
            {
                if (new WindowInteropHelper(window).Handle == handle)
                {
                    window.Activate();
                }
            }
        }
        catch
        {
        }
    }

    /// <summary>
    /// Returns the text before the last backslash, or empty when there is none or it sits at index
    /// 0 or 1; for example, C:\a\b.add gives C:\a, and an empty path gives empty.
    /// </summary>
    public static string GetDirectoryPath(string path)
    {
        if (path.LastIndexOf('\\') <= 1)
        {
            return string.Empty;
        }
        return path.Substring(0, path.LastIndexOf('\\'));
    }

    /// <summary>
    /// Uses the same index rule but returns the text after the last backslash; for example,
    /// C:\a\b.add gives b.add, while a bare name with no backslash gives empty.
    /// </summary>
    public static string GetFileName(string path)
    {
        int index = path.LastIndexOf('\\');
        if (index <= 1)
        {
            return string.Empty;
        }
        return path.Substring(index + 1, path.Length - index - 1);
    }

    public static string GetAssemblyFileName()
    {
        // CodeBase is a URI, so the name is split at the last forward slash.
        string codeBase = Application.Current.MainWindow.GetType().Assembly.CodeBase;
        int index = codeBase.LastIndexOf('/');
        if (index <= 1)
        {
            return string.Empty;
        }
        return codeBase.Substring(index + 1, codeBase.Length - index - 1);
    }

    /// <summary>
    /// Plain Euclidean distance; for example, (0,0) to (3,4) gives 5.
    /// </summary>
    public static double CalculateDistance(double x1, double y1, double x2, double y2)
    {
        double dx = x1 - x2;
        double dy = y1 - y2;
        return Math.Sqrt(dx * dx + dy * dy);
    }

    public static double ToDegrees(double radians)
    {
        return radians * (180.0 / Math.PI);
    }

    /// <summary>
    /// A null list gives false; matching uses ordinal comparison that ignores case.
    /// </summary>
    public static bool ContainsIgnoreCase(List<string> items, string value)
    {
        bool found = false;
        if (items != null)
        {
            foreach (string item in items)
            {
                if (string.Equals(item, value, StringComparison.OrdinalIgnoreCase))
                {
                    found = true;
                    break;
                }
            }
        }
        return found;
    }
}
