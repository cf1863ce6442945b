using System.IO;

namespace GisLinkAddIn
{
    /// <summary>
    /// A file the add-in writes for SIS to read (such as GeoJSON to import), in the user's
    /// temporary folder.
    /// </summary>
    public class OutputFile
    {
        private StreamWriter _writer;

        public OutputFile(string fileName)
        {
            FullFilePath = Path.Combine(Path.GetTempPath(), fileName);
            _writer = new StreamWriter(FullFilePath, false);
        }

        public string FullFilePath { get; private set; }

        public void Write(string text)
        {
            _writer.Write(text);
        }

        public void Close()
        {
            _writer.Close();
        }

        public void Delete()
        {
            File.Delete(FullFilePath);
        }
    }
}
