/*
 * Drives the first page of an apply wizard. The constructor records the active window, marks the
 * shared application state as an apply action, and preselects a database type from the stored
 * dictionary setting. The browse handler branches on the selected type. It either opens and tests
 * a dictionary file, publishes the connection and moves to the overlay page, or switches the
 * shared action and hands off to a SQL Server connection page.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using System.IO;
using Talbenor.SIS.GisLink.Library;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace MeldaRen
{
    public partial class ApplyPage1
    {
        /// <summary>
        /// Handle of the window that was active when this page was constructed; btnClose_Click
        /// later closes the window with this handle.
        /// </summary>
        IntPtr parenthWnd = IntPtr.Zero;

        #region "Import Functions"

        [DllImport("user32.dll", SetLastError = false)]
        private static extern IntPtr GetActiveWindow();

        #endregion

        #region "Constructor"

        Desktop mSis;
        /// <summary>
        /// Dictionary path read from the profile; it is empty when no default is set, which
        /// File.Exists and GetDirectoryPath below both tolerate.
        /// </summary>
        string mDictionariesDefaultDatabaseFilename;

        public ApplyPage1()
        {
            InitializeComponent();

            parenthWnd = GetActiveWindow();

            // Shared flag read by other pages; btnBrowse_Click replaces it with OpenSpeedDatabase
            // on the SQL Server path.
            Application.Current.Properties[Keys.DatabaseAction] = DatabaseAction.Apply;

            this.databaseListBox.ItemsSource = new ConfigListDatabases();

            //get the default database from the profile
            mSis = (Desktop)Application.Current.Properties[Keys.SisReference];
            // The Desktop reference must already be stored in Application.Current.Properties,
            // otherwise the cast yields null and this call throws.
            mDictionariesDefaultDatabaseFilename = mSis.GetProfileStr(DICTIONARY_FILENAME_KEY, string.Empty);
            if (mDictionariesDefaultDatabaseFilename != string.Empty)
            {
                // This is a case-insensitive suffix test. A stored path ending in .log selects the
                // first item only if that file exists. Any other non-empty value selects the
                // second item without a file check. An empty value leaves nothing selected.
                if (mDictionariesDefaultDatabaseFilename.ToUpper().EndsWith(".log".ToUpper()))
                {
                    if (File.Exists(mDictionariesDefaultDatabaseFilename))
                    {
                        this.databaseListBox.SelectedIndex = 0;
                    }
                }
                else
                {
                    this.databaseListBox.SelectedIndex = 1;
                }
            }
        }

        #endregion

        #region "WPF Button Events"

        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(parenthWnd);
        }

        private void btnBrowse_Click(object sender, RoutedEventArgs e)
        {
            bool? bResult;
            OpenFileDialog dlgOpenAccess;
            DbAccess oDb;
            bool bBrowseCompleted = false;

            // Does nothing if nothing is selected, since SelectedItem is then null.
            if (this.databaseListBox.SelectedItem == null)
            {
                return;
            }
            string DbActionType = ((ConfigListDatabaseItem)this.databaseListBox.SelectedItem).DatabaseType;

            switch (DbActionType)
            {
                case DatabaseType.Access:

                    dlgOpenAccess = new OpenFileDialog();
                    dlgOpenAccess.Title = "Select Dictionary File (.add)";
                    dlgOpenAccess.CheckPathExists = true;
                    dlgOpenAccess.CheckFileExists = true;
                    dlgOpenAccess.Multiselect = false;
                    dlgOpenAccess.Filter = "Dictionary File (*.add)|*.add";

                    if (File.Exists(mDictionariesDefaultDatabaseFilename))
                    {
                        dlgOpenAccess.FileName = WindowUtils.GetFileName(mDictionariesDefaultDatabaseFilename);
                    }

                    // With an empty default the helper returns an empty string, so the dialog
                    // opens in its usual folder.
                    dlgOpenAccess.InitialDirectory = WindowUtils.GetDirectoryPath(mDictionariesDefaultDatabaseFilename);


                    bResult = dlgOpenAccess.ShowDialog();

                    if (bResult == true)
                    {
                        oDb = new DbAccess(dlgOpenAccess.FileName);

                        // Only a connection that succeeds is published to
                        // ApplyWindow.SpeedDatabase and lets the page move on. A failure clears
                        // both the static connection and the stored default, so the next
                        // construction selects nothing.
                        if (oDb.CanConnectToDatabase())
                        {
                            ApplyWindow.SpeedDatabase = oDb ;
                            bBrowseCompleted = true;
                        }
                        else
                        {
                            ApplyWindow.SpeedDatabase = null ;
                            mSis.SetProfileStr(DICTIONARY_FILENAME_KEY, string.Empty);
                            MessageBox.Show(oDb.ExceptionMessage, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                        }
                    }

                    break;

                case DatabaseType.SQLServer:
                    Application.Current.Properties[Keys.DatabaseAction] = DatabaseAction.OpenSpeedDatabase;

                    // bBrowseCompleted stays false here, so the SQL Server page, not the overlay
                    // page, continues the flow.
                    NavigationService.Navigate(new SqlServerConnectPage());

                    break;

                default:
                    throw new System.NotImplementedException("Case Statement undefined");
            }

            //move on 
            if (bBrowseCompleted)
            {
                NavigationService.Navigate(new ApplyPageSelectOverlay());
            }
        }

        #endregion
    }
}
