/*
 * Wizard page listing the single AVLS data file's statuses as check boxes, so the user chooses
 * which statuses to load. StatusEntries builds the list, ticking each status found in the stored
 * ticked list unless the stored unticked list also names it. Next copies the ticked descriptions
 * into the data file's tickedStatuses and saves both lists to the profile as pipe-separated text.
 * It then moves on to the load page, or stays here if nothing is ticked.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadPageStatuses : Page
    {
        public class StatusEntries : ObservableCollection<Status>
        {
            /// <summary>
            /// The unticked list wins: a status named in both profile lists starts unticked, and so
            /// does a status named in neither.
            /// </summary>
            public StatusEntries(Desktop Sis, AvlsDataFile DataFile)
            {
                string sStatuses = Sis.GetProfileStr("AVLS::statuses::ticked$", "");
                string sStatusesTicked = Sis.GetProfileStr("AVLS::statuses::ticked$", "");
                string sStatusesUnticked = Sis.GetProfileStr("AVLS::statuses::unticked$", "");
                foreach (string status in DataFile.statuses)
                {
                    Status s = new Status() { Description = status, IsChecked = false };
                    if (IsInList(sStatuses, status) || IsInList(sStatusesTicked, status))
                    {
                        s.IsChecked = true;
                    }
                    if (IsInList(sStatusesUnticked, status))
                    {
                        s.IsChecked = false;
                    }
                    this.Add(s);
                }
            }

            /// <summary>
            /// Splits the list on '|' and compares each whole name ignoring case, so "Idle|moving"
            /// matches "MOVING" but not "Move". A null, empty or blank list matches nothing.
            /// </summary>
            private bool IsInList(string slist, string status)
            {
                bool bfound = false;
                if (!string.IsNullOrWhiteSpace(slist))
                {
                    string[] names = slist.Split(new char[] { '|' });
                    for (int i = 0; i <= names.GetUpperBound(0); i++)
                    {
                        if (string.Equals(names[i], status, StringComparison.OrdinalIgnoreCase))
                        {
                            bfound = true;
                            break;
                        }
                    }
                }
                return bfound;
            }
        };

        public class Status
        {
            public bool IsChecked { get; set; }
            public string Description { get; set; }
        };

        private Desktop _sis = null;
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();
        private IntPtr _windowPointer = IntPtr.Zero;

        public ObservableCollection<Status> StatusItems = new ObservableCollection<Status>();

        public LoadPageStatuses()
        {
            this.InitializeComponent();
            _windowPointer = GetActiveWindow();
            _sis = (Desktop)Application.Current.Properties["Desktop"];
            // Needs LoadWindow.SingleAvlsDataFile to be set, since StatusEntries reads its
            // statuses.
            this.ListBoxStatuses.ItemsSource = new StatusEntries(_sis, LoadWindow.SingleAvlsDataFile);
        }

        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            int iTickedCount = 0;
            StringBuilder sbTicked = new StringBuilder();
            StringBuilder sbUnticked = new StringBuilder();

            // Cleared first so the file's ticked list reflects only this press of Next, even after
            // going back and forward.
            LoadWindow.SingleAvlsDataFile.tickedStatuses.Clear();

            foreach (Status s in this.ListBoxStatuses.ItemsSource)
            {
                if (s.IsChecked == true)
                {
                    LoadWindow.SingleAvlsDataFile.tickedStatuses.Add(s.Description);
                    iTickedCount++;
                    // For example, with A and C ticked and B not, the lists become "A|C" and "B".
                    if (sbTicked.Length > 0) sbTicked.Append("|");
                    sbTicked.Append(s.Description);
                }
                else
                {
                    if (sbUnticked.Length > 0) sbUnticked.Append("|");
                    sbUnticked.Append(s.Description);
                }
            }
            // With nothing ticked, a warning shows and neither the profile nor the page changes,
            // though tickedStatuses has already been cleared.
            if (iTickedCount == 0)
            {
                MessageBox.Show("No statuses are ticked", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            _sis.SetProfileStr("AVLS::statuses::ticked$", sbTicked.ToString());
            _sis.SetProfileStr("AVLS::statuses::unticked$", sbUnticked.ToString());

            this.NavigationService.Navigate(new LoadPageLoad());
        }
    }
}
