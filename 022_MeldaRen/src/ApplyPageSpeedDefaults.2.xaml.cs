/*
 * Shows the default road speeds for the network type chosen earlier in the wizard and records
 * whether to apply them and whether to overwrite existing values. The constructor loads the speed
 * table matching ApplyWindow.RoadType into the grid and into ApplyWindow.DefaultSpeeds, then
 * restores both checkboxes from saved profile strings. Next writes the checkbox states back to the
 * profile and to ApplyWindow's static fields, which later pages read, before moving on to
 * ApplyPageApply.
 */
namespace MeldaRen {
  using System;
  using System.Windows;
  using System.Windows.Controls;
  using System.Windows.Navigation;
  using Talbenor.Routing;
  using Talbenor.SIS.GisLink;
  using Talbenor.SIS.GisLink.Library;

  /// <summary>
  /// Interaction logic for ApplyPageSpeedDefaults.xaml
  /// </summary>
  public partial class ApplyPageSpeedDefaults : Page {
    private Desktop _sis;
    [System.Runtime.InteropServices.DllImport("user32.dll")]
    static extern IntPtr GetActiveWindow();
    private IntPtr _windowPointer = IntPtr.Zero;

    public ApplyPageSpeedDefaults () {
      InitializeComponent();
      // The handle is taken when the page is built so that Cancel can later close the window that
      // was active at that moment.
      _windowPointer = GetActiveWindow();
      // Relies on ApplyWindow having stored the Desktop under "Desktop" before any page is
      // constructed.
      _sis = (Desktop)Application.Current.Properties["Desktop"];
      Expressions expressions = new Expressions(_sis);
      expressions.GetExpressions();

      NextButton.IsEnabled = true;
      // An unknown network type disables Next so the wizard cannot go on, and
      // ApplyWindow.DefaultSpeeds keeps whatever value it already had.
      switch (ApplyWindow.RoadType) {
        case "OS_HIGHWAYS":
        LabelSpeeds.Content = "Defaults for OS Highways:";
        SpeedHighways ssDefaults = new SpeedHighways(_sis);
        ssDefaults.ReadSpeedsFromOptionsDatabase();
        DataGridSpeeds.ItemsSource = ssDefaults.SchemeSpeeds.DefaultView;
        ApplyWindow.DefaultSpeeds = ssDefaults.SchemeSpeeds;
        break;

        case "OS_OPENROADS":
        LabelSpeeds.Content = "Defaults for OS Open Roads:";
        SpeedOpenRoads ssDefaults2 = new SpeedOpenRoads(_sis);
        ssDefaults2.ReadSpeedsFromOptionsDatabase();
        DataGridSpeeds.ItemsSource = ssDefaults2.SchemeSpeeds.DefaultView;
        ApplyWindow.DefaultSpeeds = ssDefaults2.SchemeSpeeds;
        break;

        case "OS_ITN":
        LabelSpeeds.Content = "Defaults for OS ITN:";
        SpeedITN ssDefaults3 = new SpeedITN(_sis);
        ssDefaults3.ReadSpeedsFromOptionsDatabase();
        DataGridSpeeds.ItemsSource = ssDefaults3.SchemeSpeeds.DefaultView;
        ApplyWindow.DefaultSpeeds = ssDefaults3.SchemeSpeeds;
        break;

        default:
        LabelSpeeds.Content = "Unrecognised network";
        NextButton.IsEnabled = false;
        break;

      }

      // Upper-casing makes the match case-insensitive; applying defaults is off when the key is
      // unset, while overwriting is on.
      CheckBoxDefaultSpeeds.IsChecked = _sis.GetProfileStr("AVLS::applyDefaultSpeeds$", "NO").ToUpper() == "YES";
      CheckBoxOverwrite.IsChecked = _sis.GetProfileStr("AVLS::default::Overwrite$", "Yes").ToUpper() == "YES";
    }

    private void BackButton_Click (object sender, RoutedEventArgs e) {
      NavigationService.GoBack();
    }

    private void CancelButton_Click (object sender, RoutedEventArgs e) {
      Utils.CloseWindowWithPointer(_windowPointer);
    }

    private void NextButton_Click (object sender, RoutedEventArgs e) {
      string useFlag = "NO";
      // IsChecked is a nullable bool, so an indeterminate (null) state counts as unchecked, both
      // here and in the static flag.
      if (CheckBoxDefaultSpeeds.IsChecked == true) {
        useFlag = "YES";
      }
      _sis.SetProfileStr("AVLS::applyDefaultSpeeds$", useFlag);
      ApplyWindow.SetDefaultSpeeds = CheckBoxDefaultSpeeds.IsChecked == true;

      useFlag = "NO";
      if (CheckBoxOverwrite.IsChecked == true) {
        useFlag = "YES";
      }
      _sis.SetProfileStr("AVLS::default::Overwrite$", useFlag);
      ApplyWindow.OverwriteExisting = CheckBoxOverwrite.IsChecked == true;

      // The static flags must be set before this navigation because the next page depends on them.
      NavigationService.Navigate(new ApplyPageApply());

    }

  }
}
