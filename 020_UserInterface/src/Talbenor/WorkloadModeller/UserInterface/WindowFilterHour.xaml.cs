/*
 * Dialog that shows 24 hour-of-day flags, Hour0 to Hour23, of the stored filter as check boxes and
 * writes them back on OK. The constructor loads a WmFilter from the hour profile section through
 * the Desktop kept in application properties. ButtonOk_Click copies every box into that same
 * filter object, saves it to the same section and closes with a true result. Only the OK handler
 * saves.
 */
using System.Windows;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.UserInterface {
  /// <summary>
  /// Interaction logic for WindowFilterHour.xaml
  /// </summary>
  public partial class WindowFilterHour : Window {
    /// <summary>
    /// Created once in the constructor and reused by the OK handler, so the edits land on the
    /// object that was loaded.
    /// </summary>
    private readonly WmFilter pFilter;
    /// <summary>
    /// Shared Desktop from application properties, used both to load and to save the filter.
    /// </summary>
    private readonly Desktop pDesktop;

    public WindowFilterHour() {
      this.InitializeComponent();
      // Clears extended window style bits at SourceInitialized, once the native handle exists.
      this.SourceInitialized += (s, e) => { WindowNativeExtensions.ClearExtendedStyleBits(this); };
      this.pDesktop = (Desktop)Application.Current.Properties[MagicStrings.prop_desktop];
      // Must use the same section name as the Save call so the dialog reads back what it stores.
      this.pFilter = new WmFilter(this.pDesktop, MagicStrings.iniSecFilterHour);
      // Box N is mapped by hand to HourN for N from 0 to 23; adding or renaming a box needs a
      // matching line here and in ButtonOk_Click.
      this.hour0CheckBox.IsChecked = this.pFilter.Hour0;
      this.hour1CheckBox.IsChecked = this.pFilter.Hour1;
      this.hour2CheckBox.IsChecked = this.pFilter.Hour2;
      this.hour3CheckBox.IsChecked = this.pFilter.Hour3;
      this.hour4CheckBox.IsChecked = this.pFilter.Hour4;
      this.hour5CheckBox.IsChecked = this.pFilter.Hour5;
      this.hour6CheckBox.IsChecked = this.pFilter.Hour6;
      this.hour7CheckBox.IsChecked = this.pFilter.Hour7;
      this.hour8CheckBox.IsChecked = this.pFilter.Hour8;
      this.hour9CheckBox.IsChecked = this.pFilter.Hour9;
      this.hour10CheckBox.IsChecked = this.pFilter.Hour10;
      this.hour11CheckBox.IsChecked = this.pFilter.Hour11;
      this.hour12CheckBox.IsChecked = this.pFilter.Hour12;
      this.hour13CheckBox.IsChecked = this.pFilter.Hour13;
      this.hour14CheckBox.IsChecked = this.pFilter.Hour14;
      this.hour15CheckBox.IsChecked = this.pFilter.Hour15;
      this.hour16CheckBox.IsChecked = this.pFilter.Hour16;
      this.hour17CheckBox.IsChecked = this.pFilter.Hour17;
      this.hour18CheckBox.IsChecked = this.pFilter.Hour18;
      this.hour19CheckBox.IsChecked = this.pFilter.Hour19;
      this.hour20CheckBox.IsChecked = this.pFilter.Hour20;
      this.hour21CheckBox.IsChecked = this.pFilter.Hour21;
      this.hour22CheckBox.IsChecked = this.pFilter.Hour22;
      this.hour23CheckBox.IsChecked = this.pFilter.Hour23;
    }

    private void ButtonOk_Click(object sender, RoutedEventArgs e) {
      // The (bool) casts throw if a box is in the indeterminate null state, so all 24 boxes are
      // expected to be two-state.
      this.pFilter.Hour0 = (bool)this.hour0CheckBox.IsChecked;
      this.pFilter.Hour1 = (bool)this.hour1CheckBox.IsChecked;
      this.pFilter.Hour2 = (bool)this.hour2CheckBox.IsChecked;
      this.pFilter.Hour3 = (bool)this.hour3CheckBox.IsChecked;
      this.pFilter.Hour4 = (bool)this.hour4CheckBox.IsChecked;
      this.pFilter.Hour5 = (bool)this.hour5CheckBox.IsChecked;
      this.pFilter.Hour6 = (bool)this.hour6CheckBox.IsChecked;
      this.pFilter.Hour7 = (bool)this.hour7CheckBox.IsChecked;
      this.pFilter.Hour8 = (bool)this.hour8CheckBox.IsChecked;
      this.pFilter.Hour9 = (bool)this.hour9CheckBox.IsChecked;
      this.pFilter.Hour10 = (bool)this.hour10CheckBox.IsChecked;
      this.pFilter.Hour11 = (bool)this.hour11CheckBox.IsChecked;
      this.pFilter.Hour12 = (bool)this.hour12CheckBox.IsChecked;
      this.pFilter.Hour13 = (bool)this.hour13CheckBox.IsChecked;
      this.pFilter.Hour14 = (bool)this.hour14CheckBox.IsChecked;
      this.pFilter.Hour15 = (bool)this.hour15CheckBox.IsChecked;
      this.pFilter.Hour16 = (bool)this.hour16CheckBox.IsChecked;
      this.pFilter.Hour17 = (bool)this.hour17CheckBox.IsChecked;
      this.pFilter.Hour18 = (bool)this.hour18CheckBox.IsChecked;
      this.pFilter.Hour19 = (bool)this.hour19CheckBox.IsChecked;
      this.pFilter.Hour20 = (bool)this.hour20CheckBox.IsChecked;
      this.pFilter.Hour21 = (bool)this.hour21CheckBox.IsChecked;
      this.pFilter.Hour22 = (bool)this.hour22CheckBox.IsChecked;
      this.pFilter.Hour23 = (bool)this.hour23CheckBox.IsChecked;

      // Saving happens before DialogResult is set, so a true result is reported only after Save
      // returns.
      this.pFilter.Save(this.pDesktop, MagicStrings.iniSecFilterHour);

      // Setting DialogResult requires the window to have been opened with ShowDialog; otherwise
      // WPF throws.
      this.DialogResult = true;
      this.Close();
    }
  }
}
