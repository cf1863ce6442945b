/*
 * Holds fixed English message texts as constants, which are inlined wherever they are used.
 */
namespace Talbenor.WorkloadModeller.UserInterface.Properties
{
    /// <summary>
    /// The library's message texts.
    /// </summary>
    internal static class Resource
    {
        internal const string strNodataName = "Select a calculation first.";
        internal const string strNetworkLoad = "The calculation could not be opened.";
        /// <summary>
        /// The {0} placeholder needs one string.Format argument.
        /// </summary>
        internal const string strConvertDBtestNWDesk = "Opening calculation {0} ...";
        internal const string strCloseNWStart = "Closing the calculation ...";
        internal const string strPlatformMissing = "Workload Modeller";
    }
}
