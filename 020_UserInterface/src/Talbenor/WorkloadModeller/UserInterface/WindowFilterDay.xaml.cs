/*
 * Dialog that shows the seven day-of-week flags of the stored filter as check boxes and writes
 * them back on OK. The filter is loaded from the day-of-week profile section through the shared
 * Desktop and saved to the same section.
 */
using System.Windows;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.UserInterface {
  /// <summary>
  /// Interaction logic for WindowFilterDay.xaml
  /// </summary>
  public partial class WindowFilterDay : Window {
    private WmFilter pFilter;
    private Desktop pDesktop;

    public WindowFilterDay() {
      this.InitializeComponent();
      // Runs once the native window handle exists, which is when the extended style bits can be
      // changed.
      this.SourceInitialized += (s, e) => { WindowNativeExtensions.ClearExtendedStyleBits(this); };
      this.pDesktop = (Desktop)Application.Current.Properties[MagicStrings.prop_desktop];
      this.pFilter = new WmFilter(this.pDesktop, MagicStrings.iniSecFilterDayOfWeek);
      this.mondayCheckBox.IsChecked = this.pFilter.DayMon;
      this.tuesdayCheckBox.IsChecked = this.pFilter.DayTue;
      this.wednesdayCheckBox.IsChecked = this.pFilter.DayWed;
      this.thursdayCheckBox.IsChecked = this.pFilter.DayThu;
      this.fridayCheckBox.IsChecked = this.pFilter.DayFri;
      this.saturdayCheckBox.IsChecked = this.pFilter.DaySat;
      this.sundayCheckBox.IsChecked = this.pFilter.DaySun;
    }

    private void ButtonOk_Click(object sender, RoutedEventArgs e) {
      // Casting IsChecked to bool throws if a box is in the null (indeterminate) state.
      this.pFilter.DayMon = (bool)this.mondayCheckBox.IsChecked;
      this.pFilter.DayTue = (bool)this.tuesdayCheckBox.IsChecked;
      this.pFilter.DayWed = (bool)this.wednesdayCheckBox.IsChecked;
      this.pFilter.DayThu = (bool)this.thursdayCheckBox.IsChecked;
      this.pFilter.DayFri = (bool)this.fridayCheckBox.IsChecked;
      this.pFilter.DaySat = (bool)this.saturdayCheckBox.IsChecked;
      this.pFilter.DaySun = (bool)this.sundayCheckBox.IsChecked;

      this.pFilter.Save(this.pDesktop, MagicStrings.iniSecFilterDayOfWeek);

      // Set only after saving, so a true DialogResult is reported only once Save has returned.
      this.DialogResult = true;
      this.Close();
    }
  }
}
