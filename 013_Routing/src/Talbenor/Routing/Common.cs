using System.Reflection;
using System.Text.RegularExpressions;

namespace Talbenor.Routing {
    public class Common {
        public Common() {
        }
        public static string GetExeFolder() {
            string ExeFolder = GetFolderFromFileName(Assembly.GetExecutingAssembly().Location);
            return ExeFolder;
        }
        public static string GetFolderFromFileName(string Filename) {
            int position = Filename.LastIndexOfAny(new[] { '\\', '/' });
            string theOutput = Filename.Substring(0, position);
            return theOutput;
        }
        public static string GetFileExtensionFromFullPath(string FileName) {
            Match m = Regex.Match(FileName, @"(.*)[\\/](.*)\.(?<Extension>.*)", RegexOptions.IgnoreCase);
            string File_Extension = m.Groups["Extension"].ToString();
            return File_Extension;
        }
        public static string GetFileNameFirstPartFromFullPath(string FileName) {
            Match group1_result_match = Regex.Match(FileName, @"(.*)[\\/](?<Group1>.*)\.(.*)", RegexOptions.IgnoreCase);
            string group1_result = group1_result_match.Groups["Group1"].ToString();
            return group1_result;
        }
        public static string GetLastFolderFromPath(string Path) {
            int position = Path.LastIndexOfAny(new[] { '\\', '/' });
            string theOutput = Path.Substring(position+1);
            return theOutput;
        }
    }
}
