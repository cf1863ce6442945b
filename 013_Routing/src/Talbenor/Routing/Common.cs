/*
 * Splits file paths on either backslash or forward slash with index searches and regular
 * expressions, and finds the folder of the running assembly; all members are static helpers.
 */
using System.Reflection;
using System.Text.RegularExpressions;

namespace Talbenor.Routing {
    public class Common {
        public Common() {
        }
        public static string GetExeFolder() {
            return GetFolderFromFileName(Assembly.GetExecutingAssembly().Location);
        }
        public static string GetFolderFromFileName(string Filename) {
            // The path must contain a separator; e.g. C:\CAD\Net.dwg gives C:\CAD.
            int position = Filename.LastIndexOfAny(new[] { '\\', '/' });
            return Filename.Substring(0, position);
        }
        public static string GetFileExtensionFromFullPath(string FileName) {
            // Greedy groups take the text after the last dot following the last separator, e.g.
            // C:\CAD\Net.v2.dwg gives dwg; a path that does not match gives an empty string.
            Match m = Regex.Match(FileName, @"(.*)[\\/](.*)\.(?<Extension>.*)", RegexOptions.IgnoreCase);
            return m.Groups["Extension"].ToString();
        }
        public static string GetFileNameFirstPartFromFullPath(string FileName) {
            // The greedy name group keeps inner dots, so C:\CAD\Net.v2.dwg gives Net.v2.
            Match match = Regex.Match(FileName, @"(.*)[\\/](?<Group1>.*)\.(.*)", RegexOptions.IgnoreCase);
            return match.Groups["Group1"].ToString();
        }
        public static string GetLastFolderFromPath(string Path) {
            // With no separator the position is -1, so the whole path is returned.
            int position = Path.LastIndexOfAny(new[] { '\\', '/' });
            return Path.Substring(position+1);
        }
    }
}
