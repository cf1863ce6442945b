/*
 * Lets the user pick, or clear, the path of the add-in's configuration file, which is kept in the
 * host desktop's profile under one key. The constructor reads that key and shows either the stored
 * path or placeholder text, warning if the stored file is missing. Browse saves a chosen file to
 * the profile immediately. Reset stores an empty string, which the constructor later reads as "no
 * custom path".
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Win32;


namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for AddInOptionsWindow.xaml
    /// </summary>
    public partial class AddInOptionsWindow : Window
    {
        /// <summary>
        /// Host desktop passed in by the constructor; all profile reads and writes go through it.
        /// </summary>
        Talbenor.SIS.GisLink.Library.Desktop _sis = null;
        /// <summary>
        /// Shown only in the text box, never written to the profile, which holds an empty string in
        /// this case.
        /// </summary>
        private string DefaultText = "MeldaRenData.config in install folder";

        public AddInOptionsWindow(Talbenor.SIS.GisLink.Library.Desktop Sis)
        {
            InitializeComponent();

            _sis = Sis;
            string path = _sis.GetProfileStr("AVLS::AddInSettings::ConfigFile$", "");
            // The empty default passed to GetProfileStr means nothing has been stored yet.
            if (path == "")
            {
                TextBoxFilePath.Text = DefaultText;
            }
            else
            {
                TextBoxFilePath.Text = path;
                // The missing path stays displayed and stored, so the user can see it and browse
                // for a replacement.
                if (!System.IO.File.Exists(path))
                {
                    MessageBox.Show(String.Format("File not found - {0}",path), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
            }
        }

        private void ButtonBrowse_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.CheckFileExists = true;
            dlg.CheckPathExists = true;
            dlg.Multiselect = false;
            dlg.Filter = "AVLS config file|*.config";
            dlg.Title = "Select AVLS configuration file";

            string path = _sis.GetProfileStr("AVLS::AddInSettings::ConfigFile$", "");
            if (!String.IsNullOrWhiteSpace(path))
            {
                // Opens the dialog in the folder of the stored path: everything before its last
                // backslash.
                dlg.InitialDirectory = path.Substring(0, path.LastIndexOf(@"\"));
            }



            bool? result = dlg.ShowDialog();
            if (result == true)
            {
                TextBoxFilePath.Text = dlg.FileName;
                // The choice is saved at once, not on closing the window.
                _sis.SetProfileStr("AVLS::AddInSettings::ConfigFile$", dlg.FileName);
            }
        }

        private void ButtonReset_Click(object sender, RoutedEventArgs e)
        {
            TextBoxFilePath.Text = DefaultText;
            _sis.SetProfileStr("AVLS::AddInSettings::ConfigFile$", "");
        }
    }
}
