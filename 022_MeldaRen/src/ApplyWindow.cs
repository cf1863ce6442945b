/*
 * Window that keeps the Desktop passed to it and holds, as static fields, a set of options with
 * the defaults shown, which every instance and any other code in the process share.
 */
using System.Windows;
using System.Windows.Controls;
using Talbenor.SIS.GisLink.Library;
using Talbenor.RoutingTools.Common;

namespace MeldaRen
{
	/// <summary>
	/// Interaction logic for LayerSelect.xaml
	/// </summary>
	public partial class ApplyWindow : Window
	{
		private Desktop _Sis;

		public ApplyWindow(Desktop Sis)
		{
			this.InitializeComponent();

			this._Sis = Sis;
			// Also stored under the application-wide key "Sis", so code without a reference to
			// this window can reach the same Desktop.
			Application.Current.Properties["Sis"] = Sis;
		}

    public static DbGeneric SpeedDatabase = null;
    public static int RoadOverlayNo = -1;
    public static string RoadType = null;
    public static string RoadIdAttribute = string.Empty;
    public static string RoadSpeedAttributeStub = null;
    public static bool ApplyMin = false;
    public static bool ApplyMax = false;
    public static bool ApplyRange = false;
    public static bool ApplyStDev = false;
    public static bool UnitsMph = true;
    public static bool WholeDataset = true;
    public static bool SetDefaultSpeeds = false;
    public static bool OverwriteExisting = false;
    public static string DefaultRoutingExpression = null;
	}
}
