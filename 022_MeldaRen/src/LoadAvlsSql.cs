/*
 * Three WPF wizard pages set up how AVLS records are loaded from a SQL Server database. The choice
 * page records whether a config table or custom SQL is used and moves to the matching next page.
 * Config page 1 fills its combo boxes with the table's column names and restores earlier picks
 * from the profile store. It checks that the required columns are chosen for the selected record
 * format, then writes them both to the profile and to static LoadWindow fields. Page 1 goes to the
 * status page only when a status column was chosen, and that page builds a tickable list of status
 * values from the database. Each page keeps the window handle that was active when it was built,
 * so Cancel closes that window.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace MeldaRen
{
    /// <summary>
    /// Page for choosing whether the config table is used, or a custom sql statement
    /// </summary>
    public partial class LoadAvlsSqlChoice : Page
    {
        /// <summary>
        /// Kept only to be handed to the constructor of whichever page comes next.
        /// </summary>
        private DbSqlServer _db;
        /// <summary>
        /// Taken from Application.Current.Properties["Desktop"] and used only as the profile store
        /// for reading and saving the wizard's choices.
        /// </summary>
        private Talbenor.SIS.GisLink.Library.Desktop _sis;

        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        /// <summary>
        /// Stays IntPtr.Zero until the constructor fills it with whatever window is active at that
        /// moment.
        /// </summary>
        private IntPtr _windowPointer = IntPtr.Zero;

        public LoadAvlsSqlChoice(DbSqlServer Db)
        {
            InitializeComponent();

            _windowPointer = GetActiveWindow();

            _db = Db;
            _sis = (Talbenor.SIS.GisLink.Library.Desktop)System.Windows.Application.Current.Properties["Desktop"];

            // A missing key reads as "no", so the config table is the default, and any stored
            // value other than "no" selects custom SQL.
            if (_sis.GetProfileStr("AVLS::SqlAvls::UseCustomSql$", "no") == "no")
                this.RadioButtonConfigTable.IsChecked = true;
            else
                this.RadioButtonCustomSql.IsChecked = true;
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
            // IsChecked is a nullable bool, so the cast needs it to hold a value, and at most one
            // branch runs because the two radio buttons are exclusive.
            if ((bool)this.RadioButtonConfigTable.IsChecked)
            {
                // The profile value is what the constructor reads on the next visit, while
                // LoadWindow.UseCustomSql carries the choice to other code in this session.
                _sis.SetProfileStr("AVLS::SqlAvls::UseCustomSql$", "no");
                
                LoadWindow.UseCustomSql = false;

                this.NavigationService.Navigate(new SqlServerSelectTablePage(_db));
            }
            else if ((bool)this.RadioButtonCustomSql.IsChecked)
            {
                _sis.SetProfileStr("AVLS::SqlAvls::UseCustomSql$", "yes");

                LoadWindow.UseCustomSql = true;

                this.NavigationService.Navigate(new LoadAvlsSqlCustom(_db));
            }
        }

        /// <summary>
        /// Shared handler for both radio buttons, enabling Next once either one is checked.
        /// </summary>
        private void RadioButtonChecked(object sender, RoutedEventArgs e)
        {
            if ((bool)this.RadioButtonConfigTable.IsChecked || (bool)this.RadioButtonCustomSql.IsChecked)
                this.NextButton.IsEnabled = true;
            else
                this.NextButton.IsEnabled = false;
        }
    }

    /// <summary>
    /// 1st page for configuring the db columns to use
    /// </summary>
    public partial class LoadAvlsSqlConfigTable1 : Page
    {
        private DbSqlServer _db;
        /// <summary>
        /// One list instance, from _db.TableColumns(), backs all ten combo boxes, so index i in any
        /// combo means _columnNames[i], which FindInList relies on when it sets SelectedIndex.
        /// </summary>
        private List<string> _columnNames;
        private Talbenor.SIS.GisLink.Library.Desktop _sis;

        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        private IntPtr _windowPointer = IntPtr.Zero;

        public LoadAvlsSqlConfigTable1(DbSqlServer Db)
        {
            InitializeComponent();

            _windowPointer = GetActiveWindow();

            _db = Db;
            _columnNames = _db.TableColumns();
            _sis = (Talbenor.SIS.GisLink.Library.Desktop)System.Windows.Application.Current.Properties["Desktop"];

            // Add the column names into the combo boxes
            CallsignColumn.ItemsSource = _columnNames;
            // X and Y, like every other combo here, offer the same full column list, so the same
            // column can be picked for several roles.
            XColumn.ItemsSource = _columnNames;
            YColumn.ItemsSource = _columnNames;
            SpeedColumn.ItemsSource = _columnNames;
            DateTimeColumn.ItemsSource = _columnNames;
            DistanceColumn.ItemsSource = _columnNames;
            DateTime1Column.ItemsSource = _columnNames;
            DateTime2Column.ItemsSource = _columnNames;
            BearingColumn.ItemsSource = _columnNames;
            StatusColumn.ItemsSource = _columnNames;

            // Pull in the previous settings
            RecallSettings();
        }

        /// <summary>
        /// Nav back to the previous page
        /// </summary>
        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }

        /// <summary>
        /// Cancel the load window
        /// </summary>
        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        /// <summary>
        /// Validate all the input
        /// </summary>
        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            // All records must has callsign, x, y
            if (CallsignColumn.SelectedIndex == -1)
            {
                // Checks run in a fixed order (callsign, X/Y, format columns, bearing, status),
                // and the first failure shows its message and leaves the user on this page.
                MessageBox.Show("Callsign column must be selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            if (XColumn.SelectedIndex == -1 || YColumn.SelectedIndex == -1)
            {
                MessageBox.Show("Both X and Y columns must be selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // PosSpeedTime needs Speed and one DateTime, PosDistanceTimeTime needs Distance and
            // two DateTimes, and if neither format is chosen the page stops with a message.
            if ((bool)PosSpeedTime.IsChecked)
            {
                // Speed records must also have speed and time
                if (SpeedColumn.SelectedIndex == -1 || DateTimeColumn.SelectedIndex == -1)
                {
                    MessageBox.Show("Both Speed and Time columns must be selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return;
                }
            }
            else if ((bool)PosDistanceTimeTime.IsChecked)
            {
                // Distance records must also have the distance and 2 times
                if (DistanceColumn.SelectedIndex == -1 || DateTime1Column.SelectedIndex == -1 || DateTime2Column.SelectedIndex == -1)
                {
                    MessageBox.Show("Distance and both Time columns must be selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return;
                }
            }
            else
            {
                MessageBox.Show("Record format not chosen", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // Check bearing
            if ((bool)HasBearing.IsChecked && BearingColumn.SelectedIndex == -1)
            {
                MessageBox.Show("Bearing column not selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // Check Status
            if ((bool)HasStatus.IsChecked && StatusColumn.SelectedIndex == -1)
            {
                MessageBox.Show("Status column not selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // Save the settings
            SaveSettings();

            // HasStatusColumn was just set by SaveSettings, so this branch follows the current
            // tick, going to the status page only when a status column is in use.
            if (LoadWindow.HasStatusColumn)
                this.NavigationService.Navigate(new LoadAvlsSqlConfigTable2(_db));
            else
                this.NavigationService.Navigate(new LoadAvlsSqlConfigTable3(_db));
        }

        private void RadioButtonChecked(object sender, RoutedEventArgs e)
        {
            if ((bool)PosSpeedTime.IsChecked || (bool)PosDistanceTimeTime.IsChecked)
                NextButton.IsEnabled = true;
            else
                NextButton.IsEnabled = false;
        }

        /// <summary>
        /// Load the previous settings into the combo box
        /// </summary>
        private void RecallSettings()
        {
            // RecallSettings runs after every ItemsSource is set, because FindInList selects by
            // index into that list, and a saved name no longer among the columns leaves its combo
            // unselected.
            this.FindInList(CallsignColumn, _sis.GetProfileStr("AVLS::SqlAvls::Callsign$", ""));
            this.FindInList(XColumn, _sis.GetProfileStr("AVLS::SqlAvls::X$", ""));
            this.FindInList(YColumn, _sis.GetProfileStr("AVLS::SqlAvls::Y$", ""));

            // A missing key falls back to PosSpeedTime, but any other unknown stored text throws
            // from the constructor, so the page can't be built until the profile value is
            // corrected.
            switch (_sis.GetProfileStr("AVLS::SqlAvls::Format$", "PosSpeedTime"))
            {
                case "PosSpeedTime":
                    PosSpeedTime.IsChecked = true;
                    FindInList(SpeedColumn, _sis.GetProfileStr("AVLS::SqlAvls::PosSpeedTime::Speed$", ""));
                    FindInList(DateTimeColumn, _sis.GetProfileStr("AVLS::SqlAvls::PosSpeedTime::Time$", ""));
                    break;

                case "PosDistanceTimeTime":
                    PosDistanceTimeTime.IsChecked = true;
                    FindInList(DistanceColumn, _sis.GetProfileStr("AVLS::SqlAvls::PosDistanceTimeTime::Distance$", ""));
                    FindInList(DateTime1Column, _sis.GetProfileStr("AVLS::SqlAvls::PosDistanceTimeTime::Time1$", ""));
                    FindInList(DateTime2Column, _sis.GetProfileStr("AVLS::SqlAvls::PosDistanceTimeTime::Time2$", ""));
                    break;
                default:
                    throw new NotImplementedException("Unsupported record format");
            }

            // Only the exact text "yes" ticks the box, and otherwise the bearing checkbox and
            // combo keep whatever state they had.
            if (_sis.GetProfileStr("AVLS::SqlAvls::Format::HasBearing$", "no") == "yes")
            {
                HasBearing.IsChecked = true;
                FindInList(BearingColumn, _sis.GetProfileStr("AVLS::SqlAvls::Bearing$", ""));
            }

            if (_sis.GetProfileStr("AVLS::SqlAvls::Format::HasStatus$", "no") == "yes")
            {
                HasStatus.IsChecked = true;
                FindInList(StatusColumn, _sis.GetProfileStr("AVLS::SqlAvls::Status$", ""));
            }
        }

        /// <summary>
        /// Save the current settings
        /// </summary>
        private void SaveSettings()
        {
            // Callsign, X, Y are always present
            _sis.SetProfileStr("AVLS::SqlAvls::Callsign$", CallsignColumn.SelectedValue.ToString());
            _sis.SetProfileStr("AVLS::SqlAvls::X$", XColumn.SelectedValue.ToString());
            _sis.SetProfileStr("AVLS::SqlAvls::Y$", YColumn.SelectedValue.ToString());
            LoadWindow.CallsignColumn = CallsignColumn.SelectedValue.ToString();
            LoadWindow.XColumn = XColumn.SelectedValue.ToString();
            LoadWindow.YColumn = YColumn.SelectedValue.ToString();

            // What format are we using
            if ((bool)PosSpeedTime.IsChecked)
            {
                _sis.SetProfileStr("AVLS::SqlAvls::Format$", "PosSpeedTime");
                _sis.SetProfileStr("AVLS::SqlAvls::PosSpeedTime::Speed$", SpeedColumn.SelectedValue.ToString());
                _sis.SetProfileStr("AVLS::SqlAvls::PosSpeedTime::Time$", DateTimeColumn.SelectedValue.ToString());
                
                LoadWindow.HasSpeedColumn = true;
                LoadWindow.SpeedColumn = SpeedColumn.SelectedValue.ToString();
                // The speed format's single time column goes into DateTime1Column, the same field
                // the distance format uses for its first time.
                LoadWindow.DateTime1Column = DateTimeColumn.SelectedValue.ToString();
            }
            else
            {
                // Must be PosDistanceTimeTime
                _sis.SetProfileStr("AVLS::SqlAvls::Format$", "PosDistanceTimeTime");
                _sis.SetProfileStr("AVLS::SqlAvls::PosDistanceTimeTime::Distance$", DistanceColumn.SelectedValue.ToString());
                _sis.SetProfileStr("AVLS::SqlAvls::PosDistanceTimeTime::Time1$", DateTime1Column.SelectedValue.ToString());
                _sis.SetProfileStr("AVLS::SqlAvls::PosDistanceTimeTime::Time2$", DateTime2Column.SelectedValue.ToString());

                LoadWindow.HasSpeedColumn = false;
                LoadWindow.DistanceColumn = DistanceColumn.SelectedValue.ToString();
                LoadWindow.DateTime1Column = DateTime1Column.SelectedValue.ToString();
                LoadWindow.DateTime2Column = DateTime2Column.SelectedValue.ToString();
            }

            // Optional bearing
            if ((bool)HasBearing.IsChecked)
            {
                _sis.SetProfileStr("AVLS::SqlAvls::Format::HasBearing$", "yes");
                _sis.SetProfileStr("AVLS::SqlAvls::Bearing$", BearingColumn.SelectedValue.ToString());

                LoadWindow.HasBearingColumn = true;
                LoadWindow.BearingColumn = BearingColumn.SelectedValue.ToString();
            }
            else
            {
                _sis.SetProfileStr("AVLS::SqlAvls::Format::HasBearing$", "no");
                
                LoadWindow.HasBearingColumn = false;
                // Set to null when unticked, so a bearing column saved on an earlier pass through
                // this page isn't carried forward.
                LoadWindow.BearingColumn = null;
            }

            // Optional status
            if ((bool)HasStatus.IsChecked)
            {
                _sis.SetProfileStr("AVLS::SqlAvls::Format::HasStatus$", "yes");
                _sis.SetProfileStr("AVLS::SqlAvls::Status$", StatusColumn.SelectedValue.ToString());

                LoadWindow.HasStatusColumn = true;
                LoadWindow.StatusColumn = StatusColumn.SelectedValue.ToString();
            }
            else
            {
                _sis.SetProfileStr("AVLS::SqlAvls::Format::HasStatus$", "no");
                
                LoadWindow.HasStatusColumn = false;
                // Cleared the same way as the bearing, and HasStatusColumn being false here makes
                // NextButton_Click skip the status page.
                LoadWindow.StatusColumn = null;
            }
        }

        /// <summary>
        /// Does a case-insensitive ordinal search for the first matching name, so a stored
        /// "callsign" against columns ["Id","CallSign"] sets SelectedIndex 1, and no match sets -1,
        /// which clears the combo.
        /// </summary>
        private void FindInList(ComboBox Cmb, string Entry)
        {
            int found = -1;

            for (int i = 0; i < _columnNames.Count; i++)
            {
                if (String.Equals(_columnNames[i], Entry, StringComparison.OrdinalIgnoreCase))
                {
                    found = i;
                    break;
                }
            }

            Cmb.SelectedIndex = found;
        }
    }

    /// <summary>
    /// 2nd page for configuring the db columns to use
    /// </summary>
    public partial class LoadAvlsSqlConfigTable2 : Page
    {
        private DbSqlServer _db;
        private Talbenor.SIS.GisLink.Library.Desktop _sis;

        [DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();
        private IntPtr _windowPointer = IntPtr.Zero;

        public LoadAvlsSqlConfigTable2(DbSqlServer Db)
        {
            InitializeComponent();

            _windowPointer = GetActiveWindow();

            _db = Db;
            _sis = (Talbenor.SIS.GisLink.Library.Desktop)System.Windows.Application.Current.Properties["Desktop"];

            // Only a stored "yes" selects the ticked-values option, so a missing key means all
            // status values are used.
            if (_sis.GetProfileStr("AVLS::SqlAvls::UseTickedStatuses$", "no") == "yes")
                this.RadioButtonSelectedStatusValues.IsChecked = true;
            else
                this.RadioButtonAllStatusValues.IsChecked = true;

            // The saved ticks are one tab-joined string written by NextButton_Click, split back
            // into names here for matching.
            string[] ticked = _sis.GetProfileStr("AVLS::SqlAvls::TickedStatuses$", "").Split('\t');
            
            // Get the possible values
            foreach (DataRow dr in _db.GetStatusValues(LoadWindow.StatusColumn).Rows)
            {
                // Each row's first field becomes the checkbox label, ticked when it matches a
                // saved name ignoring case, so a saved "Idle\tMoving" ticks a row "MOVING".
                CheckBox chk = new CheckBox() { Content = dr.ItemArray[0].ToString(), IsChecked = this.StatusInArray(ticked, dr.ItemArray[0].ToString()) };
                this.ListStatus.Items.Add(chk);
            }
        }

        /// <summary>
        /// Does a linear case-insensitive ordinal search and returns true on the first match.
        /// </summary>
        private bool StatusInArray(string[] Array, string Status)
        {
            bool found = false;

            foreach (var s in Array)
            {
                if (String.Equals(Status, s, StringComparison.OrdinalIgnoreCase))
                {
                    found = true;
                    break;
                }
            }

            return found;
        }


        /// <summary>
        /// Nav back to the previous page
        /// </summary>
        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }

        /// <summary>
        /// Cancel the load window
        /// </summary>
        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            if ((bool)this.RadioButtonSelectedStatusValues.IsChecked)
            {
                // savedTicked gets a tab before every name but the first, so ticking "A" and "C"
                // stores "A\tC", while selected keeps the same names as a list for LoadWindow.
                StringBuilder savedTicked = new StringBuilder();
                List<string> selected = new List<string>();

                // The cast works because the constructor adds only CheckBox items to ListStatus.
                foreach (CheckBox chk in this.ListStatus.Items)
                {
                    if (chk.IsChecked == true)
                    {
                        selected.Add(chk.Content.ToString());

                        if (savedTicked.Length > 0)
                            savedTicked.Append("\t");

                        savedTicked.Append(chk.Content.ToString());
                    }
                }

                // Choosing the selected-values option with nothing ticked is rejected, and the
                // user stays on this page.
                if (selected.Count == 0)
                {
                    MessageBox.Show("No status values have been selected", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    return;
                }

                LoadWindow.UseStatuses = true;
                LoadWindow.Statuses = selected;

                _sis.SetProfileStr("AVLS::SqlAvls::UseTickedStatuses$", "yes");
                _sis.SetProfileStr("AVLS::SqlAvls::TickedStatuses$", savedTicked.ToString());
            }
            else
            {
                // The saved tick list isn't touched here, so the earlier ticks come back if the
                // selected-values option is chosen again later.
                _sis.SetProfileStr("AVLS::SqlAvls::UseTickedStatuses$", "no");

                LoadWindow.UseStatuses = false;
                LoadWindow.Statuses = null;
            }

            // Both options end on config page 3, which receives the same database object.
            this.NavigationService.Navigate(new LoadAvlsSqlConfigTable3(_db));
        }

        /// <summary>
        /// Enables Next once either status option is checked.
        /// </summary>
        private void RadioButtonChecked(object sender, RoutedEventArgs e)
        {
            if ((bool)RadioButtonAllStatusValues.IsChecked || (bool)RadioButtonSelectedStatusValues.IsChecked)
                NextButton.IsEnabled = true;
            else
                NextButton.IsEnabled = false;
        }
    }
}
