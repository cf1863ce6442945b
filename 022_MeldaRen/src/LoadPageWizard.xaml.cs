/*
 * Holds the wizard's shared state as static fields of LoadWindow, which the pages read and write
 * directly instead of passing values between them. The constructor publishes the Desktop instance
 * in Application.Current.Properties under "Desktop", where each page fetches it, and then shows
 * the first page in the frame.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadWindow : Window
    {
        public static DbGeneric SpeedDatabase = null;
        public static List<string> AvlsFiles = null;
        public static DbSqlServer AvlsSqlData = null;
        public static ConfigFile ConfigFile = null;

        /// <summary>
        /// Road settings that SaveSettings on the overlay page fills in; -1 means no overlay has
        /// been chosen yet.
        /// </summary>
        public static int RoadOverlayNo = -1;
        public static string RoadType = null;
        public static string RoadIdAttribute = "";
        public static double SnapRadius = 0.0;
        public static bool UseLowerLimit = false;
        public static bool UseUpperLimit = false;
        public static double LowerLimit = 0.0;
        public static double UpperLimit = 0.0;
        public static bool UseBearings = false;
        public static double BearingTolerance = 0.0;
        public static bool CreateOverlay = false;

        public static AvlsDataFile SingleAvlsDataFile = null;

        public static string Mode = "";

        /// <summary>
        /// When true, the overlay page disables Replace and forces Add mode.
        /// </summary>
        public static bool ExistingDatabase = true;

        public static string CallsignColumn = null;
        public static string XColumn = null;
        public static string YColumn = null;
        public static bool HasSpeedColumn = true;
        public static string SpeedColumn = null;
        public static string DistanceColumn = null;
        public static string DateTime1Column = null;
        public static string DateTime2Column = null;
        public static bool HasBearingColumn = false;
        public static string BearingColumn = null;
        public static bool HasStatusColumn = false;
        public static string StatusColumn = null;
        public static bool UseStatuses = false;
        public static List<string> Statuses = null;
        public static string DateOnAFter = null;
        public static string DateBefore = null;
        public static bool UseCustomSql = false;
        public static string CustomSql = null;

        public static int SqlRecordCount = 0;

        private Desktop _sis = null;

        public LoadWindow(Desktop Sis)
        {
            this.InitializeComponent();

            _sis = Sis;
            // This must be set before navigating, since the page constructors read it near their
            // start.
            Application.Current.Properties["Desktop"] = Sis;
            _mainFrame.Navigate(new LoadPage1());
        }
    }
}
