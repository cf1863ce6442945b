/*
 * Static helpers shared by the wizard pages. They close or activate an application window found by
 * its native handle and split Windows paths into folder, file name and extension. They also read
 * the assembly file name, do plane geometry and look up strings in a list ignoring case.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Interop;

namespace MeldaRen
{
   class Utils
   {
      /// <summary>
      /// Compares each WPF window's native handle with the given one; the empty catch means any
      /// failure leaves windows open without notice.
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
      public static void ActivateWindow(System.IntPtr pointer)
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
      /// <summary>
      /// A last backslash at index 0 or 1, or none at all (-1), yields an empty string;
      /// C:\data\a.shp gives C:\data.
      /// </summary>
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
      public static String GetFileExtensionFromFullPath(String FileName)
      {
         // The greedy .* makes the group the text after the last dot, so a.b.shp gives shp; with
         // no dot the match fails and an empty string is returned.
         return Regex.Match(FileName, @"^.*\.(?<Extn>.*)$", RegexOptions.IgnoreCase).Groups["Extn"].ToString();
      }
      /// <summary>
      /// Uses the same backslash rule as GetFolderFromFileName: C:\data\a.shp has its last
      /// backslash at 7 and gives Substring(8, 5), a.shp; a name with no backslash gives an empty
      /// string.
      /// </summary>
      public static String GetFileNameFromFullPath(String FileName)
      {
         int SlashPos = FileName.LastIndexOf('\\');
         if (SlashPos <= 1)
         {
            return ""; // Path and either current directory or root of this drive
         }
         else
         {
            return FileName.Substring(SlashPos + 1, FileName.Length - SlashPos - 1);
         }
      }
      public static String GetDllName()
      {
         String CodeBasedName = Application.Current.MainWindow.GetType().Assembly.CodeBase;
         int SlashPos = CodeBasedName.LastIndexOf('/');

         if (SlashPos <= 1)
         {
            return ""; // Path and either current directory or root of this drive
         }
         else
         {
            return CodeBasedName.Substring(SlashPos + 1, CodeBasedName.Length - SlashPos - 1);
         }
      }
      /// <summary>
      /// Euclidean distance; (0,0) to (3,4) gives 5.
      /// </summary>
      public static double GetDistanceBetween2Points(double x1, double y1, double x2, double y2)
      {
         double xDistance = x1 - x2;
         double yDistance = y1 - y2;
         return Math.Sqrt((xDistance * xDistance) + (yDistance * yDistance));
      }
      /// <summary>
      /// Multiplies by 180/π, so π gives 180.
      /// </summary>
      public static double RadianToDegree(double angle)
      {
         return angle * (180.0 / Math.PI);
      }
      /// <summary>
      /// A null list gives false; entries match ignoring case, and the loop stops at the first hit.
      /// </summary>
      public static bool StringListContains(List<String> ListName, string Text)
      {
         bool IsTableWarning = false;
         if (ListName != null)
         {
            foreach (string sTable in ListName)
            {
               if (String.Equals(sTable, Text, StringComparison.OrdinalIgnoreCase))
               {
                  IsTableWarning = true; 
                  break;
               }
            }
         }
         return IsTableWarning;
      }
   }
}
