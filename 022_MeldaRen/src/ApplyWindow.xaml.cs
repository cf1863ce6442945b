/*
 * Hosts the apply wizard in a frame and holds the settings its pages share as static fields. The
 * constructor publishes the Desktop through the application properties, where the pages look it
 * up.
 */
namespace MeldaRen {
  using Talbenor.SIS.GisLink;
  using Talbenor.SIS.GisLink.Library;
  using System.Windows;
  using System.Windows.Controls;
  using System.Windows.Interop;

  /// <summary>
  /// Interaction logic for ApplyWindow.xaml
  /// </summary>
  public partial class ApplyWindow : Window {
    private Desktop _sis;
    /// <summary>
    /// These statics outlive any single window, and the constructor does not reset them, so values
    /// from an earlier run carry over.
    /// </summary>
    public static DbGeneric SpeedDatabase = null;
    public static int RoadOverlayNo = -1;
    public static string RoadType = null;
    public static string RoadIdAttribute = "";
    public static string RoadSpeedAttributeStub = null;
    public static bool ApplyMin = false;
    public static bool ApplyMax = false;
    public static bool ApplyRange = false;
    public static bool ApplyStDev = false;
    public static bool UnitsMph = true;
    public static bool WholeDataset = true;
    public static bool SetDefaultSpeeds = false;
    public static System.Data.DataTable DefaultSpeeds = null;
    public static bool OverwriteExisting = false;

    public ApplyWindow (Desktop Sis) {
      InitializeComponent();
      _sis = Sis;
      // This must happen before ApplyPage1 is created, because pages read the Desktop in their
      // constructors.
      Application.Current.Properties["Desktop"] = Sis;
      _mainFrame.Navigate(new ApplyPage1());
    }

  }
}
