/*
 * Wizard page that sets an optional date range for the load: no dates, an on-or-after date, a
 * before date, or both. SetDefaults restores the choice from two profile strings that hold dates
 * as "dd/MMM/yyyy" text in the invariant culture. SetDates, called from Continue, validates the
 * pickers, writes the same strings back and sets LoadWindow.DateOnAFter and LoadWindow.DateBefore.
 * The wizard moves on to LoadAvlsSqlConfigTable4 only when SetDates returns true.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;
using System.Runtime.InteropServices;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadAvlsSqlConfigTable3.xaml
    /// </summary>
    public partial class LoadAvlsSqlConfigTable3 : Page
    {
        private IntPtr hWnd = IntPtr.Zero;
        private DbSqlServer Db;
        private Desktop mapExplorer;

        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlConfigTable3(DbSqlServer Db)
        {
            InitializeComponent();
            hWnd = GetActiveWindow();
            this.Db = Db;
            this.mapExplorer = (Desktop)Application.Current.Properties["SIS_object"];
            this.SetDefaults();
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
            if (this.SetDates())
            {
                this.NavigationService.Navigate(new LoadAvlsSqlConfigTable4(Db));
            }
        }
        /// <summary>
        /// Next is enabled for "no date", or for a date range where at least one ticked bound also
        /// has a picked date; a range with no usable bound keeps it disabled.
        /// </summary>
        private void RadioButton_Checked(object sender, RoutedEventArgs e)
        {
            if (this.noDateRadio.IsChecked.Value || ((this.dateRangeRadio.IsChecked.Value) && (
                (this.afterCheck.IsChecked.Value && this.afterPicker.SelectedDate.HasValue)
                || (this.beforeCheck.IsChecked.Value && this.beforePicker.SelectedDate.HasValue))))
            {
                this.nextButton.IsEnabled = true;
            }
            else
            {
                this.nextButton.IsEnabled = false;
            }
        }
        private void SetDefaults()
        {
            string daterangeAfter = this.mapExplorer.GetProfileStr(
                "LoadAvlsSqlConfigTable2DateAfter", String.Empty);

            string daterangeBefore = this.mapExplorer.GetProfileStr(
                "LoadAvlsSqlConfigTable2DateBefore", String.Empty);

            // Both keys being blank or whitespace means no range was saved.
            if (String.IsNullOrWhiteSpace(daterangeAfter) && String.IsNullOrWhiteSpace(daterangeBefore))
            {
                this.noDateRadio.IsChecked = true;
            }
            else
            {
                this.dateRangeRadio.IsChecked = true;
                if (!String.IsNullOrWhiteSpace(daterangeAfter))
                {
                    this.afterCheck.IsChecked = true;
                    // ParseExact needs the stored text to match the "dd/MMM/yyyy" pattern with
                    // invariant month abbreviations exactly, which is the pattern SetDates writes;
                    // any other text throws FormatException from the constructor.
                    this.afterPicker.SelectedDate = DateTime.ParseExact(daterangeAfter, "dd/MMM/yyyy", DateTimeFormatInfo.InvariantInfo);
                }
                if (!String.IsNullOrWhiteSpace(daterangeBefore))
                {
                    this.beforeCheck.IsChecked = true;
                    this.beforePicker.SelectedDate = DateTime.ParseExact(daterangeBefore, "dd/MMM/yyyy", DateTimeFormatInfo.InvariantInfo);
                }
            }
        }
        private bool SetDates()
        {
            // res starts false and becomes true for "no date" or for each bound that is set, so a
            // date range with neither box ticked returns false without showing any message.
            bool res = false;
            // Both LoadWindow bounds are cleared first so that values from an earlier pass through
            // this page do not carry over into a bound that is now unticked.
            LoadWindow.DateOnAFter = null;
            LoadWindow.DateBefore = null;

            if (this.noDateRadio.IsChecked.Value)
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2DateAfter", String.Empty);
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2DateBefore", String.Empty);
                res = true;
            }
            else if (this.dateRangeRadio.IsChecked.Value)
            {
                if (this.afterCheck.IsChecked.Value)
                {
                    if (!this.afterPicker.SelectedDate.HasValue)
                    {
                        MessageBox.Show("You must choose a date if you select the Date Range option!",
                            Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                        return false;
                    }
                    DateTime selectedDate = this.afterPicker.SelectedDate.Value;
                    string formatedDate = selectedDate.ToString("dd/MMM/yyyy", DateTimeFormatInfo.InvariantInfo);
                    this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2DateAfter", formatedDate);
                    // The bound handed to LoadWindow is the formatted day with " 00:00" appended,
                    // that is, midnight at the start of the chosen day.
                    LoadWindow.DateOnAFter = formatedDate + " 00:00";
                    res = true;
                }
                else
                {
                    // An unticked bound is saved as blank, so SetDefaults leaves that box unticked
                    // next time.
                    this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2DateAfter", String.Empty);
                }

                if (this.beforeCheck.IsChecked.Value)
                {
                    if (!this.beforePicker.SelectedDate.HasValue)
                    {
                        MessageBox.Show("You must choose a date if you select the Date Range option!",
                            Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                        return false;
                    }
                    string formatedDate = this.beforePicker.SelectedDate.Value.ToString("dd/MMM/yyyy", DateTimeFormatInfo.InvariantInfo);
                    this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2DateBefore", formatedDate);
                    // Uses the same format as the lower bound, so both bounds fall at midnight of
                    // their chosen day.
                    LoadWindow.DateBefore = formatedDate + " 00:00";
                    res = true;
                }
                else
                {
                    this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable2DateBefore", String.Empty);
                }
            }

            return res;
        }
    }
}
