/*
 * Wizard page where the user maps database columns to the vehicle callsign, longitude and
 * latitude, then either speed plus a time or distance plus two times, and optional bearing and
 * status columns. All ten combo boxes list the columns returned by Db.TableColumns(), and
 * GetDefaults pre-selects them from profile strings saved on an earlier run. Continue validates
 * the selections, then SaveDefaults writes them both to the profile and to LoadWindow's static
 * fields, which later pages read. The next page depends on LoadWindow.HasStatusColumn:
 * LoadAvlsSqlConfigTable2 filters by status, otherwise the wizard goes to LoadAvlsSqlConfigTable3.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;
using System.Runtime.InteropServices;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadAvlsSqlConfigTable1.xaml
    /// </summary>
    public partial class LoadAvlsSqlConfigTable1 : Page
    {
        private IntPtr hWnd = IntPtr.Zero;
        private DbSqlServer Db;
        /// <summary>
        /// Column names are fetched once in the constructor; this one list backs every combo box
        /// and is searched by SetColumns, so an index in any combo maps straight into it.
        /// </summary>
        private List<string> Columns;
        private Desktop mapExplorer;

        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlConfigTable1(DbSqlServer Db)
        {
            InitializeComponent();
            hWnd = GetActiveWindow();
            this.Db = Db;
            // Must be filled before GetDefaults runs, because SetColumns matches saved names
            // against this list.
            this.Columns = this.Db.TableColumns();
            this.mapExplorer = (Desktop)Application.Current.Properties["SIS_object"];

            this.callsignComboBox.ItemsSource = this.Columns;
            this.xComboBox.ItemsSource = this.Columns;
            this.yComboBox.ItemsSource = this.Columns;
            this.speedCombo.ItemsSource = this.Columns;
            this.speedTime1Combo.ItemsSource = this.Columns;
            this.distanceCombo.ItemsSource = this.Columns;
            this.distanceTime1Combo.ItemsSource = this.Columns;
            this.distanceTime2Combo.ItemsSource = this.Columns;
            this.bearingCombo.ItemsSource = this.Columns;
            this.statusCombo.ItemsSource = this.Columns;

            // Runs after every ItemsSource is set, so the saved names can be matched to items that
            // are already in the combos.
            this.GetDefaults();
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
            // The checks run in a fixed order: callsign, then both coordinates, then the speed or
            // distance group, then each optional column that is ticked. The first failure shows
            // its warning and returns without saving or navigating.
            if (this.callsignComboBox.SelectedIndex == -1)
            {
                MessageBox.Show("You must select a vehicle (usually called callsign) column in your database!", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            if (this.xComboBox.SelectedIndex == -1 || this.yComboBox.SelectedIndex == -1)
            {
                MessageBox.Show("You must select both longitude and latitude columns in your database! If you don't have these, run the other option -> For Road Calculation..", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            if (this.speedRadio.IsChecked.Value)
            {
                if (this.speedCombo.SelectedIndex == -1 || this.speedTime1Combo.SelectedIndex == -1)
                {
                    MessageBox.Show("If you are loading speed and time columns, you must select both in your database!", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
            }
            else if (this.distanceRadio.IsChecked.Value)
            {
                // Distance mode needs three columns: the distance and two date/time columns.
                if (this.distanceCombo.SelectedIndex == -1 || this.distanceTime1Combo.SelectedIndex == -1 || this.distanceTime2Combo.SelectedIndex == -1)
                {
                    MessageBox.Show("If you are loading distance column in your database, you must choose the date and number columns!", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
            }
            else
            {
                // Reached only when neither speedRadio nor distanceRadio is checked;
                // RadioButton_Checked normally keeps Next disabled in that state.
                MessageBox.Show("There was an error with your selection", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            // Bearing and status are checked only when their tick box is on; an unticked box skips
            // the column whatever its combo shows.
            if (this.bearingCheck.IsChecked.Value)
            {
                if (this.bearingCombo.SelectedIndex == -1)
                {
                    MessageBox.Show("You must select a bearing column in your database!",
                        Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
            }
            if (this.statusCheck.IsChecked.Value)
            {
                if (this.statusCombo.SelectedIndex == -1)
                {
                    MessageBox.Show("You must select a status column in your database!",
                        Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
            }

            // SaveDefaults must run before the branch below, because it is what sets
            // LoadWindow.HasStatusColumn from statusCheck; calling it later would route on a value
            // left from a previous pass.
            this.SaveDefaults();
            if (LoadWindow.HasStatusColumn)
            {
                this.NavigationService.Navigate(new LoadAvlsSqlConfigTable2(Db));
            }
            else
            {
                this.NavigationService.Navigate(new LoadAvlsSqlConfigTable3(Db));
            }
        }
        /// <summary>
        /// Shared handler for the speed and distance radio buttons: Next is enabled once either of
        /// them is checked.
        /// </summary>
        private void RadioButton_Checked(object sender, RoutedEventArgs e)
        {
            if (this.speedRadio.IsChecked.Value || this.distanceRadio.IsChecked.Value)
            {
                this.nextButton.IsEnabled = true;
            }
            else
            {
                this.nextButton.IsEnabled = false;
            }
        }
        /// <summary>
        /// Restores the page from profile strings. Column names go through SetColumns, so a saved
        /// name that is no longer among the table's columns leaves its combo unselected.
        /// </summary>
        private void GetDefaults()
        {
            this.SetColumns(this.callsignComboBox, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1CallsignColumn", String.Empty));
            this.SetColumns(this.xComboBox, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1XColumn", String.Empty));
            this.SetColumns(this.yComboBox, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1YColumn", String.Empty));

            // Only "SpeedDate" and "DistanceDates" are handled; any other stored text throws
            // NotImplementedException out of the constructor, so the page is not created.
            switch (this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1RadioGroup", "SpeedDate"))
            {
                case "SpeedDate":
                    this.speedRadio.IsChecked = true;
                    this.SetColumns(this.speedCombo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1SpeedColumn", String.Empty));
                    this.SetColumns(this.speedTime1Combo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1SpeedDateColumn", String.Empty));
                    break;
                case "DistanceDates":
                    this.distanceRadio.IsChecked = true;
                    this.SetColumns(this.distanceCombo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1DistanceColumn", String.Empty));
                    this.SetColumns(this.distanceTime1Combo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1Date1Column", String.Empty));
                    this.SetColumns(this.distanceTime2Combo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1Date2Column", String.Empty));
                    break;
                default:
                    throw new NotImplementedException("Invalid radiogroup selection from previous saved default");
            }
            // Bearing and status are restored only when their "Use" key holds exactly "TRUE";
            // otherwise the tick box is left as it was and its combo is not set.
            if (this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1UseBearingColumn", "FALSE") == "TRUE")
            {
                this.bearingCheck.IsChecked = true;
                this.SetColumns(this.bearingCombo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1BearingColumn", String.Empty));
            }
            if (this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1UseStatusColumn", "FALSE") == "TRUE")
            {
                this.statusCheck.IsChecked = true;
                this.SetColumns(this.statusCombo, this.mapExplorer.GetProfileStr("LoadAvlsSqlConfigTable1StatusColumn", String.Empty));
            }
        }
        /// <summary>
        /// Writes every selection to the profile and to LoadWindow. It calls
        /// SelectedValue.ToString() on each combo it uses, so it relies on Button_Continue_Click
        /// having already checked that those combos have a selection.
        /// </summary>
        private void SaveDefaults()
        {
            this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1CallsignColumn", this.callsignComboBox.SelectedValue.ToString());
            this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1XColumn", this.xComboBox.SelectedValue.ToString());
            this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1YColumn", this.yComboBox.SelectedValue.ToString());
            LoadWindow.CallsignColumn = this.callsignComboBox.SelectedValue.ToString();
            LoadWindow.XColumn = this.xComboBox.SelectedValue.ToString();
            LoadWindow.YColumn = this.yComboBox.SelectedValue.ToString();

            // Anything that is not speed mode is saved as distance mode; Continue has already made
            // sure that one of the two radios is checked.
            if (this.speedRadio.IsChecked.Value)
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1RadioGroup", "SpeedDate");
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1SpeedColumn", this.speedCombo.SelectedValue.ToString());
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1SpeedDateColumn", this.speedTime1Combo.SelectedValue.ToString()); ;
                // HasSpeedColumn tells later steps whether SpeedColumn or DistanceColumn applies;
                // DateTime1Column is used by both modes.
                LoadWindow.HasSpeedColumn = true;
                LoadWindow.SpeedColumn = this.speedCombo.SelectedValue.ToString();
                LoadWindow.DateTime1Column = this.speedTime1Combo.SelectedValue.ToString(); ;
            }
            else
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1RadioGroup", "DistanceDates");
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1DistanceColumn", this.distanceCombo.SelectedValue.ToString());
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1Date1Column", this.distanceTime1Combo.SelectedValue.ToString());
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1Date2Column", this.distanceTime2Combo.SelectedValue.ToString());
                LoadWindow.HasSpeedColumn = false;
                LoadWindow.DistanceColumn = this.distanceCombo.SelectedValue.ToString();
                LoadWindow.DateTime1Column = this.distanceTime1Combo.SelectedValue.ToString();
                LoadWindow.DateTime2Column = this.distanceTime2Combo.SelectedValue.ToString();
            }

            if (this.bearingCheck.IsChecked.Value)
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1UseBearingColumn", "TRUE");
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1BearingColumn", this.bearingCombo.SelectedValue.ToString());
                LoadWindow.HasBearingColumn = true;
                LoadWindow.BearingColumn = this.bearingCombo.SelectedValue.ToString();
            }
            else
            {
                // When the box is unticked, the flag is cleared and the column name is set to
                // null. The saved bearing column name under its own key is not rewritten, so it is
                // restored if the box is ticked again later.
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1UseBearingColumn", "FALSE");
                LoadWindow.HasBearingColumn = false;
                LoadWindow.BearingColumn = null;
            }
            if (this.statusCheck.IsChecked.Value)
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1UseStatusColumn", "TRUE");
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1StatusColumn", this.statusCombo.SelectedValue.ToString());
                // Read by Button_Continue_Click right after this method returns to pick the next
                // page; LoadAvlsSqlConfigTable2 reads StatusColumn to list the status values.
                LoadWindow.HasStatusColumn = true;
                LoadWindow.StatusColumn = this.statusCombo.SelectedValue.ToString();
            }
            else
            {
                this.mapExplorer.SetProfileStr("LoadAvlsSqlConfigTable1UseStatusColumn", "FALSE");
                LoadWindow.HasStatusColumn = false;
                LoadWindow.StatusColumn = null;
            }
        }
        /// <summary>
        /// Selects the first entry in Columns that equals DefaultValue ignoring case, or sets index
        /// -1 (no selection) when none matches. Example: with Columns ["ID", "Callsign", "Lon"] and
        /// DefaultValue "CALLSIGN", the loop stops at i = 1 and the combo shows "Callsign"; with
        /// "Speed" the index stays -1.
        /// </summary>
        private void SetColumns(ComboBox cb, string DefaultValue)
        {
            int index = -1;
            for (int i = 0; i < this.Columns.Count; i++)
            {
                if (string.Equals(this.Columns[i], DefaultValue, StringComparison.OrdinalIgnoreCase))
                {
                    index = i;
                    break;
                }
            }
            cb.SelectedIndex = index;
        }
    }
}
