/*
 * Shows and edits the default dictionary file path kept in the desktop profile. The constructor
 * fills the text box from the profile, falling back to a built-in path when the setting is empty
 * and warning when a stored file is missing. The change button writes a picked .add file to both
 * the text box and the profile. The reset button restores the built-in path in the box while
 * clearing the profile value.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using System.IO;
using Microsoft.Win32;
using MeldaRen.UI;
using System.Timers;
using System.Linq.Expressions;
using System.Security;


namespace MeldaRen
{
    public partial class AddInOptionsWindow
    {
        #region "Constructor"

        private Desktop mSis;

        /// <summary>
        /// Only ever shown in the text box; it is never written to the profile, where reset stores
        /// an empty string instead.
        /// </summary>
        private string mDefaultDefaultDictionary = @"C:\ProgramData\Talbenor SIS 7.7 (v64)\Extensions\AVLS Desktop\AVLS.add";

        public AddInOptionsWindow(Desktop Sis)
        {
            InitializeComponent();

            mSis = Sis;

            //load the current setting
            string sDictionary = mSis.GetProfileStr(DICTIONARY_FILENAME_KEY, string.Empty);

            if (sDictionary == string.Empty)
            {
                profilePathTextBox.Text = mDefaultDefaultDictionary;    //default
            }
            else
            {
                profilePathTextBox.Text = sDictionary;

                if (File.Exists(sDictionary) == false)
                {
                    MessageBox.Show(string.Format("Cannot find the dictionary file: '{0}'", sDictionary), Loader.AddInName , MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
        }
        #endregion

        #region "WPF Button Events"

        private void btnChangeDefaultDictionary_Click(object sender, RoutedEventArgs e)
        {
            //open a dialog to select a default dictionary
            OpenFileDialog dlgOpen = new OpenFileDialog();
            dlgOpen.CheckFileExists = true;
            dlgOpen.CheckPathExists = true;
            dlgOpen.Multiselect = false;
            dlgOpen.Filter = "Dictionary File (*.add)|*.add";
            dlgOpen.Title = "Default Dictionary File";

            string sProfile = mSis.GetProfileStr(DICTIONARY_FILENAME_KEY, string.Empty);
            if (!string.IsNullOrWhiteSpace(sProfile))
            {
                // Opens the picker in the folder of the current setting, everything before the
                // last backslash; for example, C:\dict\a.add gives C:\dict.
                dlgOpen.InitialDirectory = sProfile.Substring(0, sProfile.LastIndexOf(@"\"));
            }

            if (dlgOpen.ShowDialog() == true)
            {
                profilePathTextBox.Text = dlgOpen.FileName;
                mSis.SetProfileStr(DICTIONARY_FILENAME_KEY, dlgOpen.FileName);
            }
        }

        private void btnResetDefaultDictionary_Click(object sender, RoutedEventArgs e)
        {
            //reset the default
            profilePathTextBox.Text = mDefaultDefaultDictionary;
            // Storing empty rather than the built-in path means ApplyPage1 later finds no setting
            // and selects no database type.
            mSis.SetProfileStr(DICTIONARY_FILENAME_KEY, string.Empty);
        }

        #endregion
    }
}
