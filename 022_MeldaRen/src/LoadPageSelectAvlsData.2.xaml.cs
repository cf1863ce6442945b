/*
 * First page of the load wizard, where the user picks where AVLS data comes from. Choosing SQL
 * Server records the requested action and moves to the connection page. Choosing Files requires a
 * config file, offers a file dialog filtered by the extensions the config lists, and checks the
 * first chosen file against the configured formats. It then stores the accepted files in
 * LoadWindow's static properties and moves on to overlay selection. The folder of the chosen files
 * is remembered in the SIS profile for the next run.
 */
using Talbenor.SIS.GisLink.Library;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadPageSelectAvlsData.xaml
    /// </summary>
    public partial class LoadPageSelectAvlsData : Page
    {
        #region imports
        /// <summary>
        /// The handle of the window active at construction is kept so Cancel can close the hosting
        /// window.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();
        #endregion imports

        #region declarations
        IntPtr _windowPointer = IntPtr.Zero;
        Desktop _sis;

        #endregion declarations

        public LoadPageSelectAvlsData()
        {
            InitializeComponent();
            // get handle to window for closing it
            _windowPointer = GetActiveWindow();
            ListDatabaseTypes.ItemsSource = new ConfigListDatabases();
            // get the SIS api
            _sis = (Desktop)Application.Current.Properties["Desktop"];
        }

        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            if (ListDatabaseTypes.SelectedIndex != -1)
            {
                string AvlsDataBase = ((ConfigListDatabaseItem)ListDatabaseTypes.SelectedItem).DatabaseType;
                // The strings matched here must equal the DatabaseType values added in
                // ConfigListDatabases; any other value throws.
                switch (AvlsDataBase)
                {
                    // Load from avls data file
                    case "Files":
                        // get config file name
                        LoadWindow.ConfigFile = new ConfigFile("MeldaRenData.config", _sis.GetProfileStr("AVLS::AddInSettings::ConfigFile$", ""));
                        // A null FilePath stops here, because FileFilter and the format check both
                        // read that config file.
                        if (LoadWindow.ConfigFile.FilePath == null)
                        {
                            MessageBox.Show("A config file is required to load AVLS data files", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                            return;
                        }
                        break;
                    case "Microsoft SQL Server":
                        // go to sql server connect page
                        Application.Current.Properties["SqlDbAction"] = DatabaseAction.OpenAvlsData;
                        NavigationService.Navigate(new SqlServerConnectPage());
                        return;
                    default:
                        throw new NotImplementedException("Database type not supported");
                }
                // get folder name
                string dataFolder = _sis.GetProfileStr("AVLS::dataFolder$", "");
                OpenFileDialog dlg = new OpenFileDialog
                {
                    FileName = null,
                    Title = "Select AVLS data file(s)",
                    CheckPathExists = true,
                    CheckFileExists = true,
                    Multiselect = true,
                    Filter = FileFilter()
                };

                // The dialog starts in the saved folder only when the profile holds one and it
                // still exists.
                if (!string.IsNullOrEmpty(dataFolder) && Directory.Exists(dataFolder))
                {
                    dlg.InitialDirectory = Utils.GetFolderFromFileName(dataFolder);
                }

                Nullable<bool> result = dlg.ShowDialog();
                if (result == true)
                {
                    // Previous selections are cleared first, so a failed format check leaves no
                    // stale files or format from an earlier attempt.
                    LoadWindow.SingleAvlsDataFile = null;
                    LoadWindow.AvlsFiles = new List<string>();
                    // add avls files to property
                    for (int i = 0; i < dlg.FileNames.Count(); i++)
                    {
                        // Only the first file is checked against the formats. Its AvlsDataFile
                        // object becomes SingleAvlsDataFile and is used to read every selected
                        // file.
                        if (i == 0)
                        {
                            // try to match a format
                            AvlsDataFile testAvlsDataFile = new AvlsDataFile(dlg.FileNames[0], _sis);
                            // When the first file matches several formats or none, the loop ends
                            // with AvlsFiles empty, so the page does not navigate.
                            if (testAvlsDataFile.MatchesMultipleFormats)
                            {
                                // blocked by messagebox already
                                break;
                            }
                            if (!testAvlsDataFile.FormatRecognised)
                            {
                                MessageBox.Show(string.Format("{0} does not match any AVLS format configured\n\nPossible reasons:\n{1}", Utils.GetFileNameFromFullPath(dlg.FileNames[0]), testAvlsDataFile.FormatCheckDecisions), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                break;
                            }
                            // else ok to continue
                            dataFolder = Utils.GetFolderFromFileName(dlg.FileNames[i]);
                            LoadWindow.SingleAvlsDataFile = testAvlsDataFile;
                        }
                        LoadWindow.AvlsFiles.Add(dlg.FileNames[i]);
                    }
                    // The stored folder is the first file's folder when the check passed;
                    // otherwise the value read from the profile is written back.
                    _sis.SetProfileStr("AVLS::dataFolder$", dataFolder);
                    
                    // carry on?
                    if (LoadWindow.AvlsFiles.Count > 0)
                    {
                        // Clearing the SQL source makes NextButton_Click on the load page use the
                        // file loader.
                        LoadWindow.AvlsSqlData = null;
                        NavigationService.Navigate(new LoadPageSelectOverlay());
                    }
                    else
                    {
                        LoadWindow.AvlsFiles = null;
                    }
                }
            }
            else
            {
                MessageBox.Show("Location not selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        /// <summary>
        /// Builds the dialog filter from the distinct, non-empty fileExtension values in the
        /// config, sorted. For example, txt and csv give "All files (*.*)|*.*|All known
        /// files|*.csv;*.txt|csv files|*.csv|txt files|*.txt". If the config cannot be read, it
        /// returns null after an error message.
        /// </summary>
        string FileFilter()
        {
            List<string> ext = new List<string>();
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            // With no resolver, external resources referenced by the XML are not fetched while
            // loading the config.
            doc.XmlResolver = null;
            try
            {
                doc.Load(LoadWindow.ConfigFile.FilePath);
                foreach (System.Xml.XmlNode node in doc.SelectNodes("dataFormats/format/fileExtension"))
                {
                    if (!string.IsNullOrEmpty(node.InnerText) && !ext.Contains(node.InnerText))
                    {
                        ext.Add(node.InnerText);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Config file not valid:\n\n{0}", ex.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }

            // sort the extensions
            ext.Sort();
            // build the filter string
            System.Text.StringBuilder filter = new System.Text.StringBuilder();
            filter.Append("All files (*.*)|*.*");
            if (ext.Count() > 0)
            {
                // Extensions are stored without a dot, so "*." is prefixed to each one when
                // building the patterns.
                filter.Append("|All known files|");
                for (int i = 0; i < ext.Count; i++)
                {
                    if (i > 0)
                        filter.Append(";");
                    filter.Append("*.");
                    filter.Append(ext[i]);
                }
                // for each
                foreach (string item in ext)
                {
                    filter.Append("|");
                    filter.Append(item);
                    filter.Append(" files|*.");
                    filter.Append(item);
                }
            }
            return filter.ToString();
        }

        /// <summary>
        /// List source for the database type picker, in display order, with SQL Server first and
        /// Files second.
        /// </summary>
        class ConfigListDatabases : ObservableCollection<ConfigListDatabaseItem>
        {
            public ConfigListDatabases()
            {
                this.Add(new ConfigListDatabaseItem() { DatabaseType = "Microsoft SQL Server", IconPath = "SQLServer.ico", DatabaseDescription = "Connect to a Microsoft SQL Server database" });
                this.Add(new ConfigListDatabaseItem() { DatabaseType = "Files", IconPath = "document.ico", DatabaseDescription = "AVLS data files" });
            }
        }

        public class ConfigListDatabaseItem
        {
            public string DatabaseType { get; set; }
            public string DatabaseDescription { get; set; }
            public string IconPath { get; set; }
        }
    }


}
