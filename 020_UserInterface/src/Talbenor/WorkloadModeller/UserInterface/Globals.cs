using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// The database types of the connection JSON, and the SIS names and values the route-cost
    /// helpers work with.
    /// </summary>
    public static class Globals
    {
        public const string DBTYPE_SQLSERVER = DbGeneric.DatabaseTypeSqlServer;
        public const string DBTYPE_SQLITE = DbGeneric.DatabaseTypeSQLite;

        /// <summary>
        /// The document property holding the Workload Modeller database's connection JSON in a
        /// saved calculation.
        /// </summary>
        public const string DBLINE_RCDATA = "WmDeskDatabase";
        /// <summary>
        /// The item property that names the hub (base) of a point.
        /// </summary>
        public const string DBLINE_HUBLAYERNAME = "Localname";
        public const string WLMODELLEROVRCURTMP = "WLModellerOvrCurTmp";
        /// <summary>
        /// The document's overlay count, and the overlay new items go to.
        /// </summary>
        public const string OVRCURSORID = Desktop.constOVINFO_TEVES;
        public const string DBSCANLIST = Desktop.constOVSET_CURRENT;

        /// <summary>
        /// A line break in a message, and how the SIS dialog is sent it.
        /// </summary>
        public const string CAPTIONTOREPLACE = "\n";
        public const string CAPTIONREPLACEMENT = "\\n";

        /// <summary>
        /// The CalcMode values: how the trips of a calculation are held.
        /// </summary>
        public const string ANALYSISLINEBYTSKS = "LineByTasks";
        public const string SOLUTIONSINGLEANLAYS = "SingleSolution";
        public const string SOLUTIONBYANLAYS = "SolutionByAnalysis";
    }
}
