/*
 * Lets the user choose which status values from the first AVLS file are loaded, prefilling the
 * ticks from include and exclude lists stored in the host profile. StatusEntries builds the
 * checklist from LoadWindow.SingleAvlsDataFile.statuses. Load_button_Click writes the ticked
 * values into the file's tickedStatuses, saves new include and exclude lists, and moves to
 * LoadPageLoad. Both lists are stored as pipe-separated strings.
 */
using System;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using Talbenor.RoutingTools.Common;

namespace MeldaRen
{
    public partial class LoadPageStatuses : Page
    {
        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        private static extern IntPtr GetActiveWindow();
        private IntPtr iActiveHandle = IntPtr.Zero;
        private Desktop m_Sis = null;

        public ObservableCollection<Status> StatusItems = new ObservableCollection<Status>();

        /// <summary>
        /// Bindable row for one status: its text and whether it is ticked.
        /// </summary>
        public class Status
        {
            private bool bIsChecked;
            private string sDescription;

            public bool IsChecked
            {
                get { return bIsChecked; }
                set { bIsChecked = value; }
            }

            public string Description
            {
                get { return sDescription; }
                set { sDescription = value; }
            }
        }

        public class StatusEntries : ObservableCollection<Status> // derived from list
        {
            /// <summary>
            /// Each status starts unticked, is ticked if it appears in the include list, then
            /// unticked if it appears in the exclude list, so exclusion wins. Both include reads
            /// use the same profile key.
            /// </summary>
            public StatusEntries(Desktop Sis, AvlsDataFile DataFile) // build list of status entries
            {
                var includeStr = Sis.GetProfileStr(TextCatalog.GetString(-1079108143), string.Empty);
                var selectedStr = Sis.GetProfileStr(TextCatalog.GetString(-1079108143), string.Empty);
                var excludeStr = Sis.GetProfileStr(TextCatalog.GetString(-1079108553), string.Empty);
                foreach (var status in DataFile.statuses)
                {
                    var e = new Status
                    {
                        Description = status,
                        IsChecked = false
                    };
                    if (IsStatusTicked(includeStr, status) || IsStatusTicked(selectedStr, status))
                    {
                        e.IsChecked = true;
                    }
                    if (IsStatusTicked(excludeStr, status))
                    {
                        e.IsChecked = false;
                    }
                    Add(e);
                }
            }

            /// <summary>
            /// Splits the pipe-separated list and compares each entry case-insensitively with the
            /// whole status; a blank list matches nothing. Example: list A|b matches status B but
            /// not status Bx.
            /// </summary>
            private bool IsStatusTicked(string statusesString, string oneStatus)
            {
                var foundStatus = false;

                if (!string.IsNullOrWhiteSpace(statusesString))
                {
                    var statusArray = statusesString.Split('|');
                    for (int j = 0; j <= statusArray.GetUpperBound(0); j++)
                    {
                        if (string.Equals(statusArray[j], oneStatus, StringComparison.OrdinalIgnoreCase))
                        {
                            foundStatus = true;
                            break;
                        }
                    }
                }

                return foundStatus;
            }
        }

        public LoadPageStatuses()
        {
            InitializeComponent();

            // get a handle for the active window
            iActiveHandle = GetActiveWindow();

            // get our desktop object which was stored in the application properties
            m_Sis = (Desktop)Application.Current.Properties["SIS_object"];

            // Set up page items - single file with unique statuses
            StatusList.ItemsSource = new StatusEntries(m_Sis, LoadWindow.SingleAvlsDataFile);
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
        private void Load_button_Click(object sender, RoutedEventArgs e)
        {
            var bAValueIsTicked = false;
            var inclusionStr = new StringBuilder();
            var exclusionStr = new StringBuilder();

            // Cleared first so ticks from an earlier visit to this page do not remain.
            LoadWindow.SingleAvlsDataFile.tickedStatuses.Clear();
            foreach (Status entry in StatusList.ItemsSource)
            {
                if (entry.IsChecked)
                {
                    LoadWindow.SingleAvlsDataFile.tickedStatuses.Add(entry.Description);
                    bAValueIsTicked = true;
                    if (inclusionStr.Length > 0) inclusionStr.Append('|');
                    inclusionStr.Append(entry.Description);
                }
                else
                {
                    if (exclusionStr.Length > 0) exclusionStr.Append('|');
                    exclusionStr.Append(entry.Description);
                }
            }

            // At least one status must be ticked; otherwise the page stays and the profile is left
            // unchanged.
            if (!bAValueIsTicked)
            {
                MessageBox.Show(LocalResx.AnyStatusSelected, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
            else
            {
                // Saved under the keys StatusEntries reads, so the next visit starts from these
                // ticks: e.g. ticking A and C out of A, B and C saves A|C as included and B as
                // excluded.
                m_Sis.SetProfileStr(TextCatalog.GetString(-1079108143), inclusionStr.ToString());
                m_Sis.SetProfileStr(TextCatalog.GetString(-1079108553), exclusionStr.ToString());
                NavigationService.Navigate(new LoadPageLoad());
            }
        }
        #endregion
    }
}
