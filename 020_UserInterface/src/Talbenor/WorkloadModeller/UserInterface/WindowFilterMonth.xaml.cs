/*
 * Dialog that shows the twelve month flags of the stored filter as check boxes and writes them
 * back on OK. The constructor loads a WmFilter from the month profile section through the Desktop
 * in application properties. The OK handler copies each box back, saves to that same section and
 * closes with a true result.
 */
using System.Windows;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.UserInterface {
  /// <summary>
  /// Interaction logic for WindowFilterMonth.xaml
  /// </summary>
  public partial class WindowFilterMonth : Window {
    /// <summary>
    /// Loaded in the constructor and updated in place by the OK handler.
    /// </summary>
    private WmFilter pFilter;
    private Desktop pDesktop;

    public WindowFilterMonth() {
      this.InitializeComponent();
      // Clears extended style bits once the native window handle exists.
      this.SourceInitialized += (s, e) => { WindowNativeExtensions.ClearExtendedStyleBits(this); };
      this.pDesktop = (Desktop)Application.Current.Properties[MagicStrings.prop_desktop];
      this.pFilter = new WmFilter(this.pDesktop, MagicStrings.iniSecFilterMonth);
      // Boxes map to MonthJan through MonthDec in calendar order; each needs a matching line in
      // ButtonOk_Click.
      this.janCheckBox.IsChecked = this.pFilter.MonthJan;
      this.febCheckBox.IsChecked = this.pFilter.MonthFeb;
      this.marCheckBox.IsChecked = this.pFilter.MonthMar;
      this.aprCheckBox.IsChecked = this.pFilter.MonthApr;
      this.mayCheckBox.IsChecked = this.pFilter.MonthMay;
      this.junCheckBox.IsChecked = this.pFilter.MonthJun;
      this.julCheckBox.IsChecked = this.pFilter.MonthJul;
      this.augCheckBox.IsChecked = this.pFilter.MonthAug;
      this.sepCheckBox.IsChecked = this.pFilter.MonthSep;
      this.octCheckBox.IsChecked = this.pFilter.MonthOct;
      this.novCheckBox.IsChecked = this.pFilter.MonthNov;
      this.decCheckBox.IsChecked = this.pFilter.MonthDec;
    }

    private void ButtonOk_Click(object sender, RoutedEventArgs e) {
      // Casting IsChecked to bool throws if a box is in the null state.
      this.pFilter.MonthJan = (bool)this.janCheckBox.IsChecked;
      this.pFilter.MonthFeb = (bool)this.febCheckBox.IsChecked;
      this.pFilter.MonthMar = (bool)this.marCheckBox.IsChecked;
      this.pFilter.MonthApr = (bool)this.aprCheckBox.IsChecked;
      this.pFilter.MonthMay = (bool)this.mayCheckBox.IsChecked;
      this.pFilter.MonthJun = (bool)this.junCheckBox.IsChecked;
      this.pFilter.MonthJul = (bool)this.julCheckBox.IsChecked;
      this.pFilter.MonthAug = (bool)this.augCheckBox.IsChecked;
      this.pFilter.MonthSep = (bool)this.sepCheckBox.IsChecked;
      this.pFilter.MonthOct = (bool)this.octCheckBox.IsChecked;
      this.pFilter.MonthNov = (bool)this.novCheckBox.IsChecked;
      this.pFilter.MonthDec = (bool)this.decCheckBox.IsChecked;

      // Saved before DialogResult is set, so a true result follows a completed Save.
      this.pFilter.Save(this.pDesktop, MagicStrings.iniSecFilterMonth);

      this.DialogResult = true;
      this.Close();
    }

    private void ButtonCancel_Click(object sender, RoutedEventArgs e) {
    }
  }
}
