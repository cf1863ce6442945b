using System.Collections.Generic;
using System.Windows;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadWindow : Window
    {
        private Desktop m_Sis;

        #region Variables declarations
        /// <summary>
        /// Wizard state is held in statics shared by every page, so values remain from one run to
        /// the next unless a page resets them.
        /// </summary>
        public static DbGeneric SpeedDatabase = null;           // the database object initialised according to the database selection

        public static List<string> AvlsFiles = null;            // files for loading AVLS data
        public static DbSqlServer AvlsSqlData = null;           // SQL Server data source for loading AVLS data
        public static ConfigFile ConfigFile = null;             // supplementary data about AVLS records' structure in each file

        public static int RoadOverlayNo = -1;                   // overlay number
        public static string RoadType = null;                   // type of roads overlay
        public static string RoadIdAttribute = string.Empty;    // attribute in overlay containing road id

        public static double SnapRadius = 0;                    // distance from AVLS position to road to snap to road

        public static bool UseLowerLimit = false;               // flag AVLS records with a value lower than LowerLimit
        public static bool UseUpperLimit = false;               // flag AVLS records with a value higher than UpperLimit
        public static double LowerLimit = 0;                    // value of SpeedColumn below which records will be flagged
        public static double UpperLimit = 0;                    // value of SpeedColumn above which records will be flagged

        public static bool UseBearings = false;                 // use bearings if present to snap in correct direction
        public static double BearingTolerance = 0;              // accept bearing of segment if within this tolerance of AVLS record bearing

        public static bool CreateOverlay = false;               // save the AVLS layer to an overlay so that it stays in the circuit

        /// <summary>
        /// Set from the first chosen file only; null for SQL sources. The overlay and status pages
        /// branch on it.
        /// </summary>
        public static AvlsDataFile SingleAvlsDataFile = null;   // single data file data - used in forms to configure other options

        public static string Mode = string.Empty;               // Append or New layer?

        /// <summary>
        /// True disables the append option on the overlay page.
        /// </summary>
        public static bool ExistingDatabase = true;             // use existing database or open a new one (a database must be open)

        public static string CallsignColumn = null;             // callsign
        public static string XColumn = null;                    // lat/easting
        public static string YColumn = null;                    // long/northing
        public static bool HasSpeedColumn = true;               // has speed
        public static string SpeedColumn = null;                // speed
        public static string DistanceColumn = null;             // distance
        public static string DateTime1Column = null;            // date, time or both
        public static string DateTime2Column = null;            // empty or time if first column is date or date if first column is time
        public static bool HasBearingColumn = false;            // has bearing?
        public static string BearingColumn = null;              // bearing
        public static bool HasStatusColumn = false;             // has status?
        public static string StatusColumn = null;               // status

        public static bool UseStatuses = false;                 // flag include statuses
        public static List<string> Statuses = null;             // include statuses

        public static string DateOnAFter = null;                // date filter, apply only after this date
        public static string DateBefore = null;                 // date filter, apply only before this date

        public static bool UseCustomSql = false;                // flag to use an SQL where clause
        public static string CustomSql = null;                  // SQL where clause

        public static int SqlRecordCount = 0;                   // SQL records to be loaded
        #endregion

        /// <summary>
        /// Must run before any page is built: pages read the desktop back from application
        /// properties under "SIS_object".
        /// </summary>
        public LoadWindow(Desktop Sis)
        {
            InitializeComponent();

            m_Sis = Sis;
            System.Windows.Application.Current.Properties["SIS_object"] = Sis;
        }
    }
}
