/*
 * Second date step of the AVLS SQL wizard: the user reads either all dates or only the dates
 * inside an optional lower bound, upper bound, or both. The constructor restores the last choice
 * from the GisLink profile strings. Next calls SaveSettings, which checks the choice and writes it
 * both to the profile and to the static LoadWindow.DateOnAFter and LoadWindow.DateBefore fields.
 * Only if that succeeds does it go on to LoadAvlsSqlConfigTable4 with the same DbSqlServer object.
 * Back returns to the previous page, and Cancel closes the window captured at construction.
 */
using System;
using System.Data.SqlClient;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadAvlsSqlConfigTable3 : Page
    {
        private DbSqlServer _db;
        private Desktop _sis;
        /// <summary>
        /// Handle of the window that was active when the page was built. Cancel closes this window,
        /// not just the page.
        /// </summary>
        IntPtr _windowPointer = IntPtr.Zero;
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlConfigTable3(DbSqlServer Db)
        {
            InitializeComponent();
            // Captured while the wizard window is active, so that Cancel can close that window
            // later through Utils.CloseWindowWithPointer.
            _windowPointer = GetActiveWindow();

            _db                             = Db;
            _sis                            = (Desktop)Application.Current.Properties["Desktop"];

            RecallSettings();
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
            // Navigation happens only when SaveSettings returns true, so a missing date or an
            // empty range keeps the user on this page.
            if(SaveSettings())
                this.NavigationService.Navigate(new LoadAvlsSqlConfigTable4(_db));
        }

        private void RadioButtonChecked(object sender, RoutedEventArgs e)
        {
            // Next is enabled for All dates, or for a range where at least one bound has its box
            // ticked and a date picked. For example, a range with Before ticked but no date, and
            // On/After unticked, disables Next.
            if (RadioButtonAllDateValues.IsChecked.Value || 
                (RadioButtonSelectedDateRange.IsChecked.Value && ((CheckBoxDateBefore.IsChecked.Value && DatePickerDateBefore.SelectedDate.HasValue) || (CheckBoxDateOnAFter.IsChecked.Value && DatePickerDateOnAfter.SelectedDate.HasValue))))
                NextButton.IsEnabled = true;
            else
                NextButton.IsEnabled = false;

        }


        /// <summary>
        /// Recall what was saved in GisLink ini file
        /// </summary>
        private void RecallSettings()
        {
            // Dates for selecting speed data
            var dstr1 = _sis.GetProfileStr("AVLS::SqlAvls::DateOnAfter$", "");
            // An empty profile string means no bound was saved for that side.
            var dstr2 = _sis.GetProfileStr("AVLS::SqlAvls::DateBefore$", "");

            // With neither bound saved there is no date filter, so the page shows All dates.
            if (String.IsNullOrWhiteSpace(dstr1) && String.IsNullOrWhiteSpace(dstr2))
            {
                RadioButtonAllDateValues.IsChecked = true;
            }
            else
            {
                RadioButtonSelectedDateRange.IsChecked = true;
                if (!String.IsNullOrWhiteSpace(dstr1))
                {
                    CheckBoxDateOnAFter.IsChecked              = true;
                    // Saved dates use the invariant yyyy-MM-dd form written by SaveSettings. Text
                    // in any other form makes ParseExact throw a FormatException.
                    DatePickerDateOnAfter.SelectedDate         = DateTime.ParseExact(dstr1, "yyyy-MM-dd", CultureInfo.InvariantCulture);
                }
                if (!String.IsNullOrWhiteSpace(dstr2))
                {
                    CheckBoxDateBefore.IsChecked               = true;
                    DatePickerDateBefore.SelectedDate          = DateTime.ParseExact(dstr2, "yyyy-MM-dd", CultureInfo.InvariantCulture); 
                }
            }
        }


        /// <summary>
        /// Save the date conditions in memory and GisLink ini file
        /// </summary>
        /// <returns>True if the conditions have been saved</returns>
        private bool SaveSettings()
        {
            // ret stays false when neither radio button is checked, or when a range is chosen with
            // neither box ticked, so the caller does not navigate.
            bool ret = false;
            // Both bounds are cleared first so that a value from an earlier pass does not survive
            // once its box is unticked or All dates is chosen.
            LoadWindow.DateOnAFter      = null;
            LoadWindow.DateBefore       = null;

            // Dates for selecting speed data
            if (RadioButtonAllDateValues.IsChecked.Value)
            {
                // Empty strings clear both saved bounds, which is the state RecallSettings reads
                // back as All dates.
                _sis.SetProfileStr("AVLS::SqlAvls::DateOnAfter$", "");
                _sis.SetProfileStr("AVLS::SqlAvls::DateBefore$", "");
                ret = true;
            }
            else if (RadioButtonSelectedDateRange.IsChecked.Value)
            {
                if (CheckBoxDateOnAFter.IsChecked.Value)
                {
                    if(!DatePickerDateOnAfter.SelectedDate.HasValue)
                    {
                        MessageBox.Show("Date not selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                        // Returns before anything is written for this bound.
                        return false;
                    }
                    DateTime d                  = DatePickerDateOnAfter.SelectedDate.Value;
                    // The yyyy-MM-dd format drops any time part of the picked date, and this is
                    // the form RecallSettings parses back.
                    string                  s   = d.ToString("yyyy-MM-dd");
                    _sis.SetProfileStr("AVLS::SqlAvls::DateOnAfter$", s); 
                    // Appending T00:00:00 turns the day into a date-time at midnight at the start
                    // of that day, which is the form DbSqlServer receives.
                    LoadWindow.DateOnAFter      = s + "T00:00:00";
                    ret                         = true;
                }
                else
                {
                    _sis.SetProfileStr("AVLS::SqlAvls::DateOnAfter$", "");
                }


                if (CheckBoxDateBefore.IsChecked.Value)
                {
                    if (!DatePickerDateBefore.SelectedDate.HasValue)
                    {
                        MessageBox.Show("Date not selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                        // By this point the On/After bound may already have been written to the
                        // profile and to LoadWindow.
                        return false;
                    }
                    DateTime                d   = DatePickerDateBefore.SelectedDate.Value;
                    string                  s   = d.ToString("yyyy-MM-dd");
                    _sis.SetProfileStr("AVLS::SqlAvls::DateBefore$", s);
                    // Uses the same midnight form as the On/After bound.
                    LoadWindow.DateBefore       = s + "T00:00:00";
                    ret                         = true;
                }
                else
                {
                    _sis.SetProfileStr("AVLS::SqlAvls::DateBefore$", "");
                }
            }

            // True for All dates, or when at least one ticked bound had a date and was saved.
            return ret;
        }

    }
}
