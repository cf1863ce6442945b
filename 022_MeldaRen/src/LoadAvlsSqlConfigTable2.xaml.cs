/*
 * Wizard page that lets the user restrict loading to chosen values of the status column picked on
 * the previous page. The constructor lists each value from
 * Db.GetStatusValues(LoadWindow.StatusColumn) as a check box, ticking those found in a
 * tab-separated list saved in the profile. Continue either stores the ticked values in
 * LoadWindow.Statuses with UseStatuses set, or clears both. It then moves on to
 * LoadAvlsSqlConfigTable3.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;
using System.Runtime.InteropServices;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadAvlsSqlConfigTable2.xaml
    /// </summary>
    public partial class LoadAvlsSqlConfigTable2 : Page
    {
        private IntPtr hWnd = IntPtr.Zero;
        private DbSqlServer Db;
        private Desktop mapExplorer;

        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlConfigTable2(DbSqlServer Db)
        {
            InitializeComponent();
            hWnd = GetActiveWindow();
            this.Db = Db;
            this.mapExplorer = (Desktop)Application.Current.Properties["SIS_object"];

            // A stored "TRUE" under this key means the filter option was chosen last time; any
            // other value selects no filter.
            if (this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable2AllStatuesButton", "FALSE") == "TRUE")
            {
                this.filterRadio.IsChecked = true;
            }
            else
            {
                this.noFilterRadio.IsChecked = true;
            }
            // Button_Continue_Click joins the saved statuses with tab characters, so splitting on
            // '\t' gives them back one by one.
            string[] statuses = this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable2CheckedStatuesValues", String.Empty).Split('\t');

            // Only the first field of each returned row is used, both as the check box text and as
            // the value matched against the saved list.
            foreach (System.Data.DataRow row in this.Db.GetStatusValues(LoadWindow.StatusColumn).Rows)
            {
                CheckBox cb = new CheckBox
                {
                    Content = row.ItemArray[0].ToString(),
                    IsChecked = this.IsChecked(statuses, row.ItemArray[0].ToString())
                };
                this.statusList.Items.Add(cb);
            }
        }
        /// <summary>
        /// Linear search that ignores case: it returns true at the first saved entry equal to
        /// value, so "Active" matches a saved "ACTIVE"; it returns false when none match.
        /// </summary>
        private bool IsChecked(string[] statuses, string value)
        {
            bool res = false;
            foreach (string status in statuses)
            {
                if (String.Equals(value, status, StringComparison.OrdinalIgnoreCase))
                {
                    res = true;
                    break;
                }
            }
            return res;
        }
        private void Button_Back_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }
        private void Button_Close_Click(object sender, RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(hWnd);
        }
        private void Button_Continue_Click(object sender, RoutedEventArgs e)
        {
            if (this.filterRadio.IsChecked.Value)
            {
                // Builds two forms of the ticked values in list order: a List for LoadWindow and a
                // tab-joined string for the profile. For example, ticking "A" and "C" of A, B, C
                // gives ["A", "C"] and "A\tC".
                System.Text.StringBuilder checkedStatus = new System.Text.StringBuilder();
                var statuses = new System.Collections.Generic.List<string>();
                foreach (CheckBox cb in this.statusList.Items)
                {
                    if (cb.IsChecked == true)
                    {
                        statuses.Add(cb.Content.ToString());
                        if (checkedStatus.Length > 0)
                        {
                            checkedStatus.Append("\t");
                        }
                        checkedStatus.Append(cb.Content.ToString());
                    }
                }
                // Filtering with nothing ticked is refused before anything is written, so the
                // profile and LoadWindow keep their earlier values.
                if (statuses.Count == 0)
                {
                    MessageBox.Show("You must choose at least one status if you choose by status!",
                        Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
                LoadWindow.UseStatuses = true;
                LoadWindow.Statuses = statuses;
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2AllStatuesButton", "TRUE");
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2CheckedStatuesValues", checkedStatus.ToString());
            }
            else
            {
                // The saved tick list is not rewritten, so switching back to the filter later
                // restores the same boxes.
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2AllStatuesButton", "FALSE");
                LoadWindow.UseStatuses = false;
                LoadWindow.Statuses = null;
            }
            this.NavigationService.Navigate(new LoadAvlsSqlConfigTable3(Db));
        }
        private void RadioButton_Checked(object sender, RoutedEventArgs e)
        {
            if (this.noFilterRadio.IsChecked.Value || this.filterRadio.IsChecked.Value)
            {
                this.nextButton.IsEnabled = true;
            }
            else
            {
                this.nextButton.IsEnabled = false;
            }
        }
    }
}
