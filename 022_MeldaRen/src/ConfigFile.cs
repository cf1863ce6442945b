using System.Windows;
using System;
using System.IO;
using System.Xml;
using System.Reflection;

namespace MeldaRen
{
    /// <summary>
    /// Wraps one XML settings document. When no file is found, every lookup returns null instead of
    /// throwing.
    /// </summary>
    public class ConfigFile
    {
        private XmlDocument _doc;
        private string _configFile;
        public ConfigFile(string shortFileName)
        {
            // The file is looked for beside the add-in assembly, not in the process working
            // folder.
            string configFile = GetExeFolder() + @"\" + shortFileName;
            if (File.Exists(configFile))
            {
                _doc = new XmlDocument();
                try
                {
                    _doc.Load(configFile);
                    _configFile = configFile;
                }
                catch (Exception e)
                {
                    // A file that exists but does not parse is fatal in this constructor. The
                    // two-argument constructor only warns.
                    throw new Exception(string.Format("Failed to load configFile.xml : {0}", e.Message));
                }

            }
            else
            {
                // A missing file is not an error here. GetNodeValue and GetNodeList then return
                // null for every query.
                _doc = null;
                _configFile = null;
            }
        }


        /// <summary>
        /// Precedence is: the explicitly configured path if it exists, then the short name in the
        /// assembly folder. Every failure is reported to the user and leaves the instance empty
        /// rather than throwing.
        /// </summary>
        public ConfigFile(string shortFileName, string ConfigFile)
        {
            string configFile = null;
            if (!string.IsNullOrWhiteSpace(ConfigFile))
            {
                if (File.Exists(ConfigFile))
                {
                    configFile = ConfigFile;
                }
                else
                {
                    System.Windows.MessageBox.Show(string.Format("The file '{0}' defined in the GeoFences dialog,\n yet couldn't be found.\nReverting to the file in the installation folder.", ConfigFile), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
            // Reached when no path was given or the given path was missing, so both cases fall
            // back to the installation folder.
            if (configFile == null)
            {
                configFile = GetExeFolder() + @"\" + shortFileName;
            }

            if (File.Exists(configFile))
            {
                _doc = new XmlDocument();
                try
                {
                    _doc.Load(configFile);
                    _configFile = configFile;
                }
                catch (Exception e)
                {
                    // Both fields are reset so a half-loaded document is never queried and
                    // FilePath reports no file.
                    _doc = null;
                    _configFile = null;
                    System.Windows.MessageBox.Show(string.Format("Failed to load configFile.xml : {0}", e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
            else
            {
                _doc = null;
                _configFile = null;
                System.Windows.MessageBox.Show(string.Format("Failed to load {0}", configFile), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
            }

        }

        /// <summary>
        /// Null whenever loading failed or no file existed.
        /// </summary>
        public string FilePath
        {
            get { return _configFile; }
        }

        /// <summary>
        /// Returns null for a missing node and also for a node whose text is empty or whitespace,
        /// so callers cannot tell the two apart.
        /// </summary>
        public string GetNodeValue(string xpath)
        {
            string s = null;

            if (_doc != null && _doc.SelectSingleNode(xpath) != null && !string.IsNullOrWhiteSpace(_doc.SelectSingleNode(xpath).InnerText))
            {
                s = _doc.SelectSingleNode(xpath).InnerText;
            }

            return s;
        }

        /// <summary>
        /// An invalid XPath is shown to the user and yields null. A valid XPath with no matches
        /// yields an empty list.
        /// </summary>
        public XmlNodeList GetNodeList(string xpath)
        {
            XmlNodeList nodeList = null;

            try
            {
                if (_doc != null)
                {
                    nodeList = _doc.SelectNodes(xpath);
                }
            }
            catch (Exception e)
            {
                System.Windows.MessageBox.Show(e.Message, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Stop);
            }

            return nodeList;
        }


        public static string GetExeFolder()
        {
            return GetFolderFromFileName(Assembly.GetExecutingAssembly().Location);
        }

        /// <summary>
        /// Expects a backslash-separated path. A name with no backslash gives index -1, and
        /// Substring then throws.
        /// </summary>
        public static string GetFolderFromFileName(string Filename)
        {
            int index = Filename.LastIndexOf(@"\");

            return Filename.Substring(0, index);
        }

    }

#if UNSUFFIXED_PAGES
   // The unsuffixed pages' database list ("AccessDb", "MSSqlServer"), out of the build with them;
   // the built pages use the list in LoadPage1.2.xaml.cs.
   public class ConfigListDatabaseItem
    {
        private string _DatabaseType;
        private string _Description;
        private string _IconPath;


        public ConfigListDatabaseItem() : base()
        {

        }

        public string DatabaseType
        {
            get { return _DatabaseType; }
            set { _DatabaseType = value; }
        }

        public string DatabaseDescription
        {
            get { return _Description; }
            set { _Description = value; }
        }

        public string IconPath
        {
            get { return _IconPath; }
            set { _IconPath = value; }
        }



    }


   /// <summary>
   /// Fixed list of the database back ends offered for selection. The DatabaseType strings are the
   /// keys stored in settings.
   /// </summary>
   public class ConfigListDatabases : System.Collections.ObjectModel.ObservableCollection<ConfigListDatabaseItem>
    {
        public ConfigListDatabases() : base()
        {

            this.Add(new ConfigListDatabaseItem() { DatabaseType = "AccessDb", IconPath = "AccesDB.ico", DatabaseDescription = "Microsoft Access Database" });
            this.Add(new ConfigListDatabaseItem() { DatabaseType = "MSSqlServer", IconPath = "MsSqlServer.ico", DatabaseDescription = "Microsoft SQL Server" });
        }
    }


#endif

}
