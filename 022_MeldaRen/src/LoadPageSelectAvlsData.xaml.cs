/*
 * Lets the user pick where AVLS records come from, either one or more files or a SQL Server
 * source, and stores the choice in LoadWindow's static fields before moving on. The file route
 * loads a ConfigFile, builds the open-dialog filter from extensions listed in that XML
 * configuration, checks the format of the first chosen file with AvlsDataFile, and records the
 * file list before navigating to LoadPageSelectOverlay. The SQL route sets the SIS_action
 * application property and navigates to SqlServerConnectPage. The Desktop object must already be
 * in Application.Current.Properties under SIS_object, which LoadWindow's constructor puts there.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Win32;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadPageSelectAvlsData : Page
    {
        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        private static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Captured once in the constructor; Help_button_Click later closes the window it refers
        /// to, not whichever window is active at click time.
        /// </summary>
        private IntPtr iActiveHandle = IntPtr.Zero;
        /// <summary>
        /// Host desktop object taken from application properties; used for profile strings and
        /// passed into AvlsDataFile for format checking.
        /// </summary>
        private Desktop Sis = null;

        public LoadPageSelectAvlsData()
        {
            InitializeComponent();

            // get a handle for the active window
            iActiveHandle = GetActiveWindow();

            // get our desktop object which was stored in the application properties
            Sis = (Desktop)Application.Current.Properties["SIS_object"];

            // Set up page items
            this.DatabaseList.ItemsSource = new DatabaseChoiceList(); // Config database list
        }

        private void Cancel_button_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }
        private void Help_button_Click(object sender, RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(iActiveHandle);
        }

        #region Navigation

        private void Select_button_Click(object sender, RoutedEventArgs e)
        {
            // SelectedIndex is -1 when nothing is chosen, in which case the else branch prompts
            // instead of switching.
            if (DatabaseList.SelectedIndex != -1) // must have selected database type to proceed
            {
                // Any DatabaseType other than the two case labels throws NotImplementedException,
                // so a new entry in DatabaseChoiceList needs a matching case here.
                switch (((ConfigListDatabaseItem)DatabaseList.SelectedItem).DatabaseType)
                {
                    case "AvlsFile":
                        {
                            // open avls(s) file(s)

                            // create a config file object for connection string
                            LoadWindow.ConfigFile = new ConfigFile(TextCatalog.GetString(-1079109617), Sis.GetProfileStr(TextCatalog.GetString(-1079092455), string.Empty));
                            // A null FilePath means the configuration file could not be located;
                            // the method returns here because the filter builder below loads this
                            // path.
                            if (LoadWindow.ConfigFile.FilePath == null)
                            {
                                MessageBox.Show(LocalResx.MissingConfigurationFile, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                return;
                            }

                            // Last browse directory saved in the profile; it is applied only if it
                            // is non-empty and still exists on disk.
                            var initialDirectory = Sis.GetProfileStr(TextCatalog.GetString(-1079109547), string.Empty);
                            // Several files may be chosen, but only the first is format-checked
                            // below; if the configuration XML cannot be read, the filter helper
                            // shows an error and returns null.
                            var ofd = new OpenFileDialog
                            {
                                FileName = null,
                                Title = LocalResx.BrowseDialogConfigTitle,
                                CheckPathExists = true,
                                CheckFileExists = true,
                                Multiselect = true,
                                Filter = CreateOpenFileDialogFilterString()
                            };

                            if (!string.IsNullOrEmpty(initialDirectory) && System.IO.Directory.Exists(initialDirectory))
                            {
                                ofd.InitialDirectory = WindowUtils.GetDirectoryPath(initialDirectory);
                            }

                            if (ofd.ShowDialog() == true)
                            {
                                // Cleared first so a previous selection does not survive when the
                                // first file is rejected.
                                LoadWindow.SingleAvlsDataFile = null;

                                LoadWindow.AvlsFiles = new List<string>();

                                // Only index 0 is parsed into an AvlsDataFile, and later files are
                                // added unchecked. A break at index 0 leaves the list empty, so no
                                // navigation happens: e.g. three files whose first has an
                                // unrecognised format give an empty list, AvlsFiles is set back to
                                // null and the page stays.
                                for (var i = 0; i < ofd.FileNames.Count(); i++)
                                {
                                    if (i == 0)
                                    {
                                        var adf = new AvlsDataFile(ofd.FileNames[0], Sis);

                                        // A file matching more than one format stops the loop here
                                        // without any message.
                                        if (adf.MatchesMultipleFormats) break;

                                        if (!adf.FormatRecognised)
                                        {
                                            MessageBox.Show(string.Format(LocalResx.FileFormatUnrecognised, WindowUtils.GetFileName(ofd.FileNames[0]), adf.FormatCheckDecisions),
                                                Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                            break;
                                        }

                                        // Only an accepted first file updates the remembered
                                        // directory; otherwise the earlier profile value is
                                        // written back unchanged below.
                                        initialDirectory = WindowUtils.GetDirectoryPath(ofd.FileNames[i]); // remember the current directory for future browsing operations
                                        LoadWindow.SingleAvlsDataFile = adf;
                                    }

                                    LoadWindow.AvlsFiles.Add(ofd.FileNames[i]);
                                }

                                Sis.SetProfileStr(TextCatalog.GetString(-1079109547), initialDirectory);

                                if (LoadWindow.AvlsFiles.Count > 0)
                                {
                                    // Cleared because the overlay page chooses its next step by
                                    // whether AvlsSqlData is non-null.
                                    LoadWindow.AvlsSqlData = null;

                                    NavigationService.Navigate(new LoadPageSelectOverlay());
                                }
                                else LoadWindow.AvlsFiles = null;
                            }
                        }
                        break;
                    case "AvlsSqlServer":
                        // connect AVLS records to be loaded from an SQL database
                        Application.Current.Properties["SIS_action"] = DatabaseAction.OpenAvlsData;
                        NavigationService.Navigate(new SqlServerConnectPage());
                        break;
                    default:
                        throw new NotImplementedException(LocalResx.InvalidDatabaseType);
                }
            }
            else
            {
                MessageBox.Show(LocalResx.SelectDatabaseType, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region
        /// <summary>
        /// Builds the OpenFileDialog filter from the extensions listed in the XML configuration,
        /// selected by a node query from the text catalog. Empty and duplicate (case-sensitive)
        /// entries are dropped and the rest sorted. The first filter combines all extensions, then
        /// one filter follows per extension: e.g. entries csv and txt give the base format text,
        /// the catalog text, *.csv;*.txt, then |csv (*.csv)|*.csv|txt (*.txt)|*.txt. Returns null
        /// after showing an error if the XML cannot be loaded or queried.
        /// </summary>
        private string CreateOpenFileDialogFilterString() //build filter string for open file dialog
        {
            StringBuilder bldr;

            var lst = new List<string>();

            // read file names from configuration file
            // these are used to set filters in the file open dialog and files that are not listed here will not appear as options there
            var doc = new System.Xml.XmlDocument();
            try
            {
                doc.Load(LoadWindow.ConfigFile.FilePath);
                foreach (System.Xml.XmlNode node in doc.SelectNodes(TextCatalog.GetString(-1079107777)))
                {
                    if (!string.IsNullOrEmpty(node.InnerText))
                    {
                        if (!lst.Contains(node.InnerText))
                        {
                            lst.Add(node.InnerText);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                MessageBox.Show(string.Format(LocalResx.ErrorReadXmlConfiguration, exc.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }

            lst.Sort();

            bldr = new StringBuilder(LocalResx.AvlsFileFormatString);

            // With no extensions listed, the filter is just the base format text from LocalResx.
            if (lst.Count() > 0)
            {
                bldr.Append(TextCatalog.GetString(-1079107714));
                for (var j = 0; j < lst.Count; j++)
                {
                    // Semicolons separate the patterns within the combined entry, with none before
                    // the first pattern.
                    if (j > 0) bldr.Append(';');
                    bldr.Append("*.");
                    bldr.Append(lst[j]);
                }
                foreach (var fileName in lst)
                {
                    bldr.Append('|');
                    bldr.Append(fileName);
                    bldr.Append(" (*.");
                    bldr.Append(fileName);
                    bldr.Append(")|*.");
                    bldr.Append(fileName);
                }
            }

            return bldr.ToString();
        }
        #endregion

        /// <summary>
        /// The order of the Add calls sets the display order: the SQL Server source first, then
        /// files.
        /// </summary>
        private sealed class DatabaseChoiceList : ObservableCollection<ConfigListDatabaseItem> // database types offered on this page
        {
            public DatabaseChoiceList()
            {
                Add(new ConfigListDatabaseItem
                {
                    DatabaseType = "AvlsSqlServer",
                    IconPath = TextCatalog.GetString(-1079097132),
                    DatabaseDescription = TextCatalog.GetString(-1079095494)
                });
                Add(new ConfigListDatabaseItem
                {
                    DatabaseType = "AvlsFile",
                    IconPath = TextCatalog.GetString(-1079109592),
                    DatabaseDescription = TextCatalog.GetString(-1079109004)
                });
            }
        }

        /// <summary>
        /// Bindable record for one list entry: DatabaseType is the key the selection switch acts
        /// on, the other two properties are display values.
        /// </summary>
        public class ConfigListDatabaseItem
        {
            private string sDatabaseType;
            private string sDatabaseDescription;
            private string sIconPath;

            public string DatabaseType
            {
                get { return sDatabaseType; }
                set { sDatabaseType = value; }
            }

            public string DatabaseDescription
            {
                get { return sDatabaseDescription; }
                set { sDatabaseDescription = value; }
            }

            public string IconPath
            {
                get { return sIconPath; }
                set { sIconPath = value; }
            }
        }
    }
}
